' Runs the class panel's numbered actions (adding students, exporting term grades to Excel,
' sending the online-class email) and, once the panel has loaded, hides tabs and a grid column the
' current user lacks permission for. Both handlers work from apCL: its DataContext supplies the
' current class, and dsc.idUsuario supplies the user whose permissions are checked.
Imports System.Data.Entity
Imports DevExpress.Xpf
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports bdGarlaVan
Imports DevExpress.Pdf.Native
Imports DevExpress.XtraPrinting.Native
Imports tsZIP
Imports tsWPF
Imports DevExpress.Data.Browsing
Imports Microsoft.Win32
Imports System.IO

Partial Public Class ucClase
    Inherits System.Windows.Controls.UserControl


    ''' <summary>
    ''' idAccion selects the action; any id outside 1 to 6 does nothing.
    ''' </summary>
    Private Sub apCL_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer) Handles apCL.EjecutarAccion
        Select Case idAccion
            Case 1
                AñadirAlumnos(False)
            ' Ids 2, 3 and 4 map to terms 1, 2 and 3 by subtracting one, so id 3 exports term 2.
            Case 2, 3, 4
                Dim q = CType(apCL.DataContext, clases)

                Dim dialog As New SaveFileDialog()
                dialog.FileName = "Calificaciones clase " & q.Descripcion & " Trimestre " & (idAccion - 1).ToString()
                dialog.Filter = "Fichero Excel | *.xlsx"
                dialog.DefaultExt = "xlsx"
                ' The extension is appended to the suggested name, giving for example "...
                ' Trimestre 2.xlsx".
                dialog.FileName &= ".xlsx"
                dialog.AddExtension = True
                ' ShowDialog returns a nullable Boolean, and cancelling skips the write.
                If dialog.ShowDialog Then
                    File.WriteAllBytes(dialog.FileName, Informes.GeneraExcelNotasTrimestre(idAccion - 1, q))
                    ' Opens the saved workbook with the application associated with .xlsx.
                    Process.Start(dialog.FileName)
                End If
            Case 5
                AñadirAlumnos(True)
            Case 6
#If (Not DEBUG) Then
                ' In release builds, any exception from the email step is shown as a message; in
                ' debug builds it propagates.
                Try
#End If
                    Dim clase = CType(apCL.DataContext, bdGarlaVan.clases)
                    If clase.profesores Is Nothing Then
                        DXMessageBox.Show("La clase no tiene asignado profesor", "Error")
                        Return
                    End If

                    ' The class qualifies if its description contains "ONLINE" (case-sensitive) or
                    ' it has an active online student, meaning one with Online set and no
                    ' FechaBaja.
                    If clase.Descripcion.Contains("ONLINE") = False And Not clase.alumnosclases.Any(Function(x) x.Online = True And x.FechaBaja Is Nothing) Then
                        DXMessageBox.Show("La clase no es online, ni tiene alumnos online", "Error")
                        Return
                    End If

                    ' GeneraCorreoClaseOnline takes a list, so the single class is wrapped in one.
                    Dim lce As New List(Of bdGarlaVan.clases)
                    lce.Add(clase)
                    clase.profesores.GeneraCorreoClaseOnline(Nothing, lce)
#If Not DEBUG Then
                Catch ex As Exception
                    DXMessageBox.Show(ex.Message, "Error")
                End Try
#End If
        End Select
    End Sub


    Private Sub apCL_Cargado() Handles apCL.Cargado
        ' Without the Otros right on ENVIOS.MENSAJES or ENVIOS.CORREOS, the matching tab is
        ' hidden.
        If Not Comun.ObtienePermisos(bd, "ENVIOS.MENSAJES", apCL.dsc.idUsuario).Otros Then
            tcPestañas.HideTabItem(tiEnviosMensaje, True)
        End If

        If Not Comun.ObtienePermisos(bd, "ENVIOS.CORREOS", apCL.dsc.idUsuario).Otros Then
            tcPestañas.HideTabItem(tiEnviosCorreos, True)
        End If

        ' Without the Consultar right on CONFIDENCIALIDAD, the confidential column is removed from
        ' the record grid.
        If Not Comun.ObtienePermisos(bd, "CONFIDENCIALIDAD", apCL.dsc.idUsuario).Consultar Then
            gcExpediente.Columns.Remove(gcConfidencial)
        End If


    End Sub


End Class
