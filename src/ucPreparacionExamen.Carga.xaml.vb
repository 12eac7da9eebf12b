' Loads one exam-preparation record for editing, or creates a blank one when no key is given, and
' fills the teacher combo and the student, document, message, mail and study-centre history grids
' from it. ObtieneDataContext applies the teacher filter in Comun.TipoFiltrado before any grid is
' bound, and throws to deny access. It then calls EstableceDatosHistoricoCE with the same record.
' tvAlumnos_ShowingEditor locks the absence flag once its notice has been cancelled.
Imports System.Data.SqlClient
Imports DevExpress.Xpf.Grid
Imports tsWPF
Imports DevExpress.Xpf.Printing
Imports bdGarlaVan
Imports DevExpress.Office.Utils
Imports DevExpress.XtraPrinting
Imports DevExpress.Xpf.Grid.LookUp

Partial Public Class ucPreparacionExamen
    Inherits System.Windows.Controls.UserControl
    Implements tsWPF.IApCabLin



    ''' <summary>
    ''' A non-null key is cast to Integer and must match a stored record, because First throws when
    ''' none does.
    ''' </summary>
    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements tsWPF.IApCabLin.ObtieneDataContext
        Dim asc As Integer
        Dim asd As preparacionesexamenes

        If IsNothing(ValorCampoIndice) Then
            asd = New preparacionesexamenes
            ' New records list only teachers with no FechaBaja.
            Dim mt = (From p In bd.profesores Where p.FechaBaja = Nothing Select NombreCompleto = p.Nombre + " " + p.Apellidos, p.idProfesor).ToList
            cbProfesores.ItemsSource = mt
        Else
            asc = ValorCampoIndice
            asd = (From c In bd.preparacionesexamenes Where c.idPreparacionExamen = asc).First
            ' Any other filter type skips the access check.
            Select Case Comun.TipoFiltrado
                Case Enumeraciones.TipoFiltroProfesor.FILTRAR_POR_CENTRO_ACADEMICO
                    ' La clase no pertenece al centro academico del profesor ni es suya.
                    If Not (asd.idProfesor = Comun.idProfesor) AndAlso Not (Comun.idCentros.Contains(asd.idCentroAcademico)) Then
                        ' Throwing here stops the load before any grid is bound.
                        Throw New System.Exception("La clase no pertenece actualmente a su centro académico. Permiso Denegado")
                    End If
                Case Enumeraciones.TipoFiltroProfesor.FILTRAR_POR_SUS_CLASES
                    ' La clase no es del profesor.
                    If Not (asd.idProfesor = Comun.idProfesor) AndAlso Not (Comun.ObtienePermisos(bd, "PROFESOR-AV", apCL.dsc.idUsuario).Consultar) Then
                        Throw New System.Exception("La clase pertenece a otro profesor. Permiso Denegado")
                    End If

            End Select

            If asd.idProfesor Is Nothing OrElse asd.idProfesor = 0 Then
                Dim mt = (From p In bd.profesores Where p.FechaBaja = Nothing Select NombreCompleto = p.Nombre + " " + p.Apellidos, p.idProfesor).ToList
                cbProfesores.ItemsSource = mt
            Else
                ' The assigned teacher is kept in the list even after leaving, so the combo can
                ' still show the saved value.
                Dim t = (From p In bd.profesores Where p.FechaBaja = Nothing Or p.idProfesor = asd.idProfesor Select NombreCompleto = p.Nombre + " " + p.Apellidos, p.idProfesor).ToList
                cbProfesores.ItemsSource = t
            End If
        End If
        gcAlumnos.ItemsSource = asd.alumnospreparacionesexamenes
        gcDetalle.ItemsSource = asd.documentospreparacionesexamenes
        ' Messages and mails are linked by the application tag plus the record id, not by a
        ' navigation property.
        gcMensaje.ItemsSource = (From x In bd.mensajes Where x.Aplicacion = "PREPARACION_EXAMEN" AndAlso x.idAplicacion = asd.idPreparacionExamen).ToList
        gcCorreos.ItemsSource = (From x In bd.correos Where x.Aplicacion = "PREPARACION_EXAMEN" AndAlso x.idAplicacion = asd.idPreparacionExamen).ToList
        EstableceDatosHistoricoCE(asd)
        Return asd
    End Function

    Private Sub EstableceDatosHistoricoCE(ra As preparacionesexamenes)
        If ra.idCentroEstudios IsNot Nothing Then
            gcHistoricoCE.ItemsSource = (From x In bd.preparacionesexamenes Where x.idCentroEstudios = ra.idCentroEstudios Order By x.FechaExamen Descending).ToList
        Else
            ' Clearing the grid keeps the previous record's history from staying visible.
            gcHistoricoCE.ItemsSource = Nothing
        End If
    End Sub

    Private Sub tvAlumnos_ShowingEditor(sender As Object, e As ShowingEditorEventArgs) Handles tvAlumnos.ShowingEditor
        If e.Column.FieldName.ToLower() = "hafaltado" Then
            Dim r As alumnospreparacionesexamenes = gcAlumnos.GetRow(e.RowHandle)
            If r.FechaAnulacionAvisoFaltaAsistenciaM1.HasValue Then
                ' Setting both flags keeps the cell read-only once
                ' FechaAnulacionAvisoFaltaAsistenciaM1 has a value.
                e.Cancel = True
                e.Handled = True
            End If
        End If
    End Sub

End Class
