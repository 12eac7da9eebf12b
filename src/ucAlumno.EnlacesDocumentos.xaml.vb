' The student control's grids open a related record when a linked cell is clicked: the record goes
' to AbrirUcCL as a new document in the hosting dxwInicio window's document group, along with the
' configuration and connection values held by apCL. In the expediente grid, the "editar" column
' shows the stored file in a modal dxwEditor. Its save callback Guardar writes the edited bytes
' back through bd. Enlazar sets the shared field expActual, and Guardar reads it, so Guardar
' depends on an edit having been started first. Template printing chooses its path from the
' template's enumeration code, and Examinar loads a file from disk into the focused expediente
' row.
Imports System.Windows
Imports System.Windows.Controls
Imports bdGarlaVan
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports tsl5.Extensiones
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Docking
Imports tsWPF


Partial Public Class ucAlumno
    Inherits UserControl
    Implements IApCabLin

    ''' <summary>
    ''' Chooses first by the lower-cased name of the grid and then by the lower-cased FieldName of
    ''' the clicked column; a name or column not listed does nothing. Every branch casts
    ''' Window.GetWindow(Me) to dxwInicio, so the control must sit inside that window type to open a
    ''' link.
    ''' </summary>
    Private Sub ApCablin_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles apCL.Enlazar
        Dim View As Control = Celda.View.DataControl
        Select Case View.Name.ToLower
            Case "gcclasesrefuerzos"
                Dim fila As alumnosrefuerzos = Celda.RowData.Row
                Dim ucCR As New ucClaseRefuerzo
                Dim w As dxwInicio = Window.GetWindow(Me)

                ' The row's idClaseRefuerzo is the key of the record opened; the other branches
                ' pass their own id fields in the same argument position.
                AbrirUcCL(ucCR, w.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, fila.idClaseRefuerzo, True)
            Case "gcgruposrefuerzos"
                Dim fila As alumnosgruporefuerzo = Celda.RowData.Row
                Dim ucGR As New ucGrupoRefuerzo
                Dim w As dxwInicio = Window.GetWindow(Me)

                AbrirUcCL(ucGR, w.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, fila.idGrupo, True)
            Case "gcfaltasasistencia"
                Select Case Celda.Column.FieldName.ToLower
                    Case "alumnosclases.clases.descripciondetallada"
                        Dim fila As faltasasistencias = Celda.RowData.Row
                        Dim ucC As New ucClase
                        Dim w As dxwInicio = Window.GetWindow(Me)

                        AbrirUcCL(ucC, w.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, fila.alumnosclases.idClase, True)
                End Select
            Case "gcclases"
                Select Case Celda.Column.FieldName.ToLower
                    Case "clases.descripcion"
                        Dim fila As alumnosclases = Celda.RowData.Row
                        Dim ucC As New ucClase
                        Dim w As dxwInicio = Window.GetWindow(Me)

                        AbrirUcCL(ucC, w.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, fila.idClase, True)
                    Case "clases.profesor"
                        Dim fila As alumnosclases = Celda.RowData.Row
                        ' The teacher link opens only when the class has a teacher; a Nothing
                        ' idProfesor makes the click do nothing.
                        If fila.clases.idProfesor IsNot Nothing Then
                            Dim ucP As New ucProfesor
                            Dim w As dxwInicio = Window.GetWindow(Me)

                            AbrirUcCL(ucP, w.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, fila.clases.idProfesor, True)
                        End If
                End Select
            Case "gcfacturas"
                Select Case Celda.Column.FieldName.ToLower
                    Case "idfactura", "numerofactura"
                        Dim fila As facturas = Celda.RowData.Row
                        Dim ucF As New ucFactura
                        Dim w As dxwInicio = Window.GetWindow(Me)

                        AbrirUcCL(ucF, w.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, fila.idFactura, True)
                End Select
            Case "gcmatriculas"
                Dim fila As matriculas = Celda.RowData.Row
                Select Case Celda.Column.FieldName.ToLower
                    Case "facturas1.numerofactura", "facturas1.idfactura"
                        ' The invoice link is skipped when the enrolment has no invoice yet.
                        If fila IsNot Nothing AndAlso fila.idFacturaMatricula IsNot Nothing Then
                            Dim ucF As New ucFactura
                            Dim w As dxwInicio = Window.GetWindow(Me)

                            AbrirUcCL(ucF, w.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, fila.idFacturaMatricula, True)
                        End If
                    Case "idmatricula"
                        Dim ucM As New ucMatricula
                        Dim w As dxwInicio = Window.GetWindow(Me)

                        AbrirUcCL(ucM, w.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, fila.idmatricula, True)
                End Select
            Case "gccalificaciones"
                Dim fila As calificaciones = Celda.RowData.Row
                Dim ucE As New ucEvaluacion
                Dim w As dxwInicio = Window.GetWindow(Me)

                AbrirUcCL(ucE, w.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, fila.idEvaluacion, True)
            Case "gcobjetivosporalumno"
                ' In this grid the row object itself is not the key; its alumnosrefuerzos
                ' navigation supplies idAlumno for the opened control.
                Dim fila As alumnosrefuerzos = Celda.RowData.Row.alumnosrefuerzos
                Dim ucOP As New ucRefuerzoAlumno
                Dim w As dxwInicio = Window.GetWindow(Me)

                AbrirUcCL(ucOP, w.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, fila.idAlumno, True)
            ' The literal keeps the accented "á" because it is compared with the lower-cased grid
            ' name exactly as written.
            Case "gcpreparacionesexámenes"
                Dim fila As preparacionesexamenes = Celda.RowData.Row
                Select Case Celda.Column.FieldName.ToLower
                    Case "idpreparacionexamen"
                        Dim ucPE As New ucPreparacionExamen
                        Dim w As dxwInicio = Window.GetWindow(Me)

                        AbrirUcCL(ucPE, w.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, fila.idPreparacionExamen, True)
                    Case "profesor.nombrecompleto"
                        If fila.idProfesor IsNot Nothing Then
                            Dim ucP As New ucProfesor
                            Dim w As dxwInicio = Window.GetWindow(Me)

                            AbrirUcCL(ucP, w.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, fila.idProfesor, True)
                        End If
                End Select
            Case "gcexpediente"
                Select Case Celda.Column.FieldName.ToLower
                    Case "editar"
                        ' A row still in the new-item position is read by its special handle
                        ' before committing, while an existing row is committed first and then
                        ' read from the focus, so in both cases expActual points to the edited
                        ' entity.
                        If gcExpediente.View.FocusedRowHandle = DevExpress.Xpf.Grid.GridControl.NewItemRowHandle Then
                            expActual = gcExpediente.GetRow(DevExpress.Xpf.Grid.GridControl.NewItemRowHandle)
                            gcExpediente.View.CommitEditing(True, False)
                        Else
                            gcExpediente.View.CommitEditing(True, False)
                            expActual = gcExpediente.GetFocusedRow()
                        End If
                        If expActual IsNot Nothing Then
                            ' The built-in editor is used when the name is empty, ends in ".docx",
                            ' ".odt" or ".doc" (case-insensitive). For example, "Notas.PDF" lowers
                            ' to "notas.pdf", so the inner test is true and its negation false,
                            ' and neither later test matches, so the user is asked about an
                            ' external editor instead.
                            If Not (expActual.NombreFichero.NothingAVacio <> "" AndAlso Not expActual.NombreFichero.NothingAVacio.ToLower.EndsWith(".docx")) OrElse expActual.NombreFichero.NothingAVacio.ToLower.EndsWith(".odt") _
                            Or expActual.NombreFichero.NothingAVacio.ToLower.EndsWith(".doc") Then
                                Dim ms As dxwEditor

                                ' With no stored bytes the editor starts with an empty document,
                                ' and Guardar later gives it a name.
                                If expActual.Fichero Is Nothing Then
                                    ms = New dxwEditor(Nothing, AddressOf Guardar, Nothing, False)

                                Else
                                    ' The extension picks one format, which is used both to load
                                    ' the stream and to save it again, so a ".doc" is written back
                                    ' as ".doc".
                                    Dim exten As String = IO.Path.GetExtension(expActual.NombreFichero.ToLower)
                                    Dim formato As DevExpress.XtraRichEdit.DocumentFormat

                                    Select Case exten
                                        Case ".docx"
                                            formato = DevExpress.XtraRichEdit.DocumentFormat.OpenXml
                                        Case ".doc"
                                            formato = DevExpress.XtraRichEdit.DocumentFormat.Doc
                                        Case ".odt"
                                            formato = DevExpress.XtraRichEdit.DocumentFormat.OpenDocument
                                    End Select
                                    ms = New dxwEditor(New System.IO.MemoryStream(expActual.Fichero), formato, formato, AddressOf Guardar, Nothing, False)
                                End If
                                ' Modal: Guardar runs inside this call whenever the editor saves,
                                ' and it receives the edited content as a MemoryStream.
                                ms.ShowDialog()
                            Else
                                If DXMessageBox.Show("El fichero no es un documento word. ¿Desea intentar abrirlo en un editor externo? " _
                                                      & "(Los cambios realizados en él no se guardarán en la B.D.)",
                                                 "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                                    VerDocumento(Nothing, Nothing)
                                End If
                            End If
                        End If
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Saves through apCL first, then copies the stream's bytes and the current time into expActual
    ''' and persists them with bd.SaveChanges.
    ''' </summary>
    Private Sub Guardar(ByVal ms As System.IO.MemoryStream)

        apCL.Guardar(Nothing, Nothing, True, False)

        If expActual.NombreFichero.NothingAVacio = "" Then
            ' InputBox returns an empty string on Cancel, so the loop keeps asking until a
            ' non-empty name is typed.
            Do : expActual.NombreFichero = InputBox("Introduzca Nombre del fichero", "Nombre Fichero")
            Loop While expActual.NombreFichero = ""
            ' The check is case-sensitive: "informe" becomes "informe.docx", and "Informe.DOCX"
            ' also gets ".docx" appended.
            If Not expActual.NombreFichero.EndsWith(".docx") Then expActual.NombreFichero += ".docx"
        End If

        expActual.Fichero = ms.ToArray
        expActual.Fecha = Now
        bd.SaveChanges()
    End Sub

    Private Sub apCL_ImprimirPlantilla(sender As Object, e As ItemClickEventArgs, idPlantilla As Integer) Handles apCL.ImprimirPlantilla


        ' First throws when no template has this id; the enumeration's Codigo then decides how it
        ' is printed.
        Dim plantilla As plantillas = (From p In bd.plantillas Where p.idPlantilla = idPlantilla).First
        Dim Codigo As String = plantilla.enumeraciones.Codigo
        ' The bound record is the student shown, and it is wrapped in a one-item list because both
        ' printing paths take a list.
        Dim alu As alumnos = CType(apCL.DataContext, alumnos)
        Dim lista As New List(Of alumnos) From {alu}

        ' A code other than the two handled prints nothing.
        Select Case Codigo
            Case "GRUPLA.AV-ALUMNOS"
                Informes.MuestraImpresos(bd, idPlantilla, lista, apCL.GrupoDocumentos, dm.DockController)
            Case "GRUPLA.ALUMNOS"
                CombinacionCorrespondencia.Utilidades.ImprimePlantillaFusionada(plantilla, CombinacionCorrespondencia.Utilidades.ObtieneCCAlumnnos(lista), False)
        End Select
    End Sub

    ''' <summary>
    ''' Also called from the editor prompt with Nothing arguments, so it reads the grid's current
    ''' item rather than the sender. Any error is shown as a message.
    ''' </summary>
    Private Sub VerDocumento(sender As Object, e As RoutedEventArgs)
        Dim doc As expedientes

        Try
            ' CurrentItem is used because this can run with no sender; with no current row nothing
            ' opens.
            doc = gcExpediente.CurrentItem
            If doc Is Nothing Then Exit Sub
            IniciaFichero(doc.Fichero, doc.NombreFichero)
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the focused expediente's file with one chosen on disk; any read error is shown as a
    ''' message and leaves the row unchanged.
    ''' </summary>
    Private Sub Examinar(sender As Object, e As RoutedEventArgs) Handles btFichero.DefaultButtonClick
        Dim doc As expedientes

        Try
            doc = gcExpediente.GetFocusedRow
            Dim dialog = New Microsoft.Win32.OpenFileDialog
            ' GetValueOrDefault treats a Nothing dialog result as False, so a cancelled dialog,
            ' like a missing focused row, exits before anything changes.
            If doc Is Nothing OrElse Not dialog.ShowDialog.GetValueOrDefault Then Exit Sub
            Dim fich = IO.File.ReadAllBytes(dialog.FileName)
            ' Only the file name is kept, not its folder, and its extension later decides whether
            ' the built-in editor can open it.
            doc.NombreFichero = IO.Path.GetFileName(dialog.FileName)
            doc.Fichero = fich
            ' Committing and then refreshing the focused row makes the grid show the new name
            ' straight away.
            gcExpediente.View.CommitEditing()
            gcExpediente.RefreshRow(gcExpediente.View.FocusedRowHandle)
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub
End Class
