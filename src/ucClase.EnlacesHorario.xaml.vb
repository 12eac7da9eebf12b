' Handles the apCL Enlazar event for grid cells, opening the record behind the clicked cell
' through Comun.AbrirUcCL. Each opened control goes into the grupodoc of the dxwInicio window
' hosting this control, with apCL's dcfg, dcn, dsc and OtrosParametros plus the record id. The
' "editar" column loads the focused gcExpediente row's file into a dxwEditor whose save callback,
' Guardar, writes the bytes back into exp and calls bd.SaveChanges. The "añadirquitar" column
' brings an agenda row's daily objectives in line with the choice made in
' dxwAñadirObjetivosLibros. CompruebaHorario validates one weekday's start and end times and
' records problems in apCL.ErroresValidacion.
Imports System.Windows
Imports bdGarlaVan
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports tsl5.Extensiones
Imports tsWPF

Partial Public Class ucClase
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin


    ''' <summary>
    ''' The lower-cased FieldName picks the branch and Defecto is never read. Each branch casts
    ''' Celda.RowData.Row to the entity its column belongs to, so the grid row must be of that type.
    ''' </summary>
    Private Sub ApLineas_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles apCL.Enlazar
        Select Case Celda.Column.FieldName.ToLower
            Case "alumnos.nombrecompletomayusculas"
                ' Al hacer doble clic en el alumno, se abre su ficha
                If Not (Celda.View.DataControl.Name.ToLower <> "gcalumnos" AndAlso
                    Celda.View.DataControl.Name.ToLower <> "gctransportes") OrElse
                    Celda.View.DataControl.Name.ToLower = "gchistorialalumnos" Then
                    ' Reaching this line means the grid is gcAlumnos, gcTransportes or
                    ' gcHistorialAlumnos, because the negated AND is true exactly when the name
                    ' equals one of the first two. Those grids hold alumnosclases rows.
                    Dim fila As bdGarlaVan.alumnosclases = Celda.RowData.Row
                    Dim U As New ucAlumno
                    Dim ventana As dxwInicio = Window.GetWindow(Me)
                    Comun.AbrirUcCL(U, ventana.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, fila.idAlumno, True)
                    ' Leaving here stops the branches below from casting the same row to
                    ' matriculas or facturas.
                    Exit Sub
                End If
                ' gcConvocatorias is read as matriculas and every other grid as facturas. A row
                ' whose idAlumno is Nothing opens nothing.
                If Celda.View.DataControl.Name.ToLower = "gcconvocatorias" Then
                    Dim fila As bdGarlaVan.matriculas = Celda.RowData.Row
                    If fila.idAlumno IsNot Nothing Then
                        Dim U As New ucAlumno
                        Dim ventana As dxwInicio = Window.GetWindow(Me)
                        Comun.AbrirUcCL(U, ventana.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, fila.idAlumno, True)
                    End If
                Else
                    Dim fila As bdGarlaVan.facturas = Celda.RowData.Row
                    If fila.idAlumno IsNot Nothing Then
                        Dim u As New ucAlumno
                        Dim ventana As dxwInicio = Window.GetWindow(Me)
                        Comun.AbrirUcCL(u, ventana.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, fila.idAlumno, True)
                    End If
                End If
            Case "idevaluacion"
                ' Al hacer click en idEvaluación, se abre la evaluación
                If TypeOf Celda.Row Is evaluacionespersonalizadas Then
                    ' Rows of the personalised evaluation type open ucEvaluacionPersonalizada, and
                    ' any other row is read as evaluaciones.
                    Dim fila As evaluacionespersonalizadas = Celda.RowData.Row
                    Dim U As New ucEvaluacionPersonalizada
                    Dim ventana As dxwInicio = Window.GetWindow(Me)
                    Comun.AbrirUcCL(U, ventana.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, fila.idEvaluacion, True)
                Else
                    Dim fila As evaluaciones = Celda.RowData.Row
                    Dim U As New ucEvaluacion
                    Dim ventana As dxwInicio = Window.GetWindow(Me)
                    Comun.AbrirUcCL(U, ventana.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, fila.idEvaluacion, True)
                End If
            Case "idcalificacion"
                Dim fila As calificacionesporunidad = Celda.RowData.Row
                ' ucCalificacionUnidad also receives the row's idClase through its constructor,
                ' besides idCalificacion as the record to open.
                Dim U As New ucCalificacionUnidad(fila.idClase)
                Dim ventana As dxwInicio = Window.GetWindow(Me)
                Comun.AbrirUcCL(U, ventana.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, fila.idCalificacion, True)
            Case "idpreevaluacion"
                Dim fila As preevaluaciones = Celda.RowData.Row
                Dim u As New ucPreEvaluacion
                Dim ventana As dxwInicio = Window.GetWindow(Me)
                Comun.AbrirUcCL(u, ventana.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, fila.idPreEvaluacion, True)
            Case "idfactura", "numerofactura"
                ' Both column names open the same invoice by idFactura.
                Dim fila As facturas = Celda.RowData.Row
                Dim u As New ucFactura
                Dim ventana As dxwInicio = Window.GetWindow(Me)
                Comun.AbrirUcCL(u, ventana.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, fila.idFactura, True)
            Case "alumno"
                ' Unlike the compound student column above, this one always reads the row as
                ' facturas, whatever grid it is in.
                Dim fila As facturas = Celda.RowData.Row
                Dim u As New ucAlumno
                Dim ventana As dxwInicio = Window.GetWindow(Me)
                Comun.AbrirUcCL(u, ventana.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, fila.idAlumno, True)
            Case "profesor"
                Dim id As Integer = CType(Celda.RowData.Row, clases).idProfesor
                Dim u As New ucProfesor
                Dim ventana As dxwInicio = Window.GetWindow(Me)
                Comun.AbrirUcCL(u, ventana.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, id, True)
            Case "descripcion"
                ' The Object cast makes idClase a late-bound lookup, so any row type exposing
                ' idClase opens another ucClase for that class. This needs Option Strict Off.
                Dim g_fila As Integer = CType(Celda.RowData.Row, Object).idClase
                Dim U As New ucClase
                Dim ventana As dxwInicio = Window.GetWindow(Me)
                Comun.AbrirUcCL(U, ventana.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, g_fila, True)
            Case "editar"
                ' The auto-filter row has no data, so nothing is opened. On the new-item row the
                ' row is read before committing. Otherwise pending edits are committed first, so
                ' exp reflects them.
                If gcExpediente.View.FocusedRowHandle = DevExpress.Xpf.Grid.GridControl.AutoFilterRowHandle Then Exit Sub
                If gcExpediente.View.FocusedRowHandle = DevExpress.Xpf.Grid.GridControl.NewItemRowHandle Then
                    exp = gcExpediente.GetRow(GridControl.NewItemRowHandle)
                    gcExpediente.View.CommitEditing(True)
                Else
                    gcExpediente.View.CommitEditing(True)
                    exp = gcExpediente.GetFocusedRow()
                End If


                ' The document goes to the internal editor when the name is empty, or ends in
                ' .docx, .odt or .doc. For example, "informe.pdf" fails the first test because it
                ' is neither empty nor .docx, and it matches neither .odt nor .doc, so the prompt
                ' below is shown instead.
                If Not (exp.NombreFichero.NothingAVacio() <> "" AndAlso Not exp.NombreFichero.NothingAVacio.ToLower.EndsWith(".docx")) _
                OrElse exp.NombreFichero.NothingAVacio.ToLower.EndsWith(".odt") Or exp.NombreFichero.NothingAVacio.ToLower.EndsWith(".doc") Then

                    Dim formatos As DevExpress.XtraRichEdit.DocumentFormat

                    ' With no stored bytes the editor opens blank. In both cases Guardar receives
                    ' the edited stream.
                    If exp.Fichero Is Nothing Then
                        Dim editor As New tsWPF.dxwEditor(Nothing, AddressOf Guardar, Nothing, False)
                        editor.ShowDialog()
                    Else
                        ' The lower-cased extension picks one format, which is passed twice to
                        ' dxwEditor, so a .doc file is handed back in the same format it was
                        ' loaded in.
                        Select Case IO.Path.GetExtension(exp.NombreFichero.ToLower)
                            Case ".docx"
                                formatos = DevExpress.XtraRichEdit.DocumentFormat.OpenXml
                            Case ".doc"
                                formatos = DevExpress.XtraRichEdit.DocumentFormat.Doc
                            Case ".odt"
                                formatos = DevExpress.XtraRichEdit.DocumentFormat.OpenDocument
                        End Select
                        Dim editor As New tsWPF.dxwEditor(New IO.MemoryStream(exp.Fichero), formatos, formatos, AddressOf Guardar, Nothing, False)
                        editor.ShowDialog()
                    End If
                Else
                    ' Answering No leaves the row and its file untouched.
                    If DXMessageBox.Show("El fichero no es un documento word. ¿Desea intentar abrirlo en un editor externo? (Los cambios realizados en él no se guardarán en la B.D.)", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                        VerDocumentoexpediente(Nothing, Nothing)
                    End If
                End If
            Case "añadirquitar"
                ' apCL.DataContext is the class being shown. Each of its up to four book ids must
                ' exist in bd.libros, because First throws when nothing matches.
                Dim cal As clases = apCL.DataContext

                Dim libros As New List(Of libros)
                If cal.idLibroTexto IsNot Nothing Then libros.Add(bd.libros.First(Function(x) x.idLibro = cal.idLibroTexto))
                If cal.idLibroLectura1 IsNot Nothing Then libros.Add(bd.libros.First(Function(x) x.idLibro = cal.idLibroLectura1))
                If cal.idLibroLectura2 IsNot Nothing Then libros.Add(bd.libros.First(Function(x) x.idLibro = cal.idLibroLectura2))
                If cal.idLibroLectura3 IsNot Nothing Then libros.Add(bd.libros.First(Function(x) x.idLibro = cal.idLibroLectura3))

                Dim fila As agenda = Celda.RowData.Row
                ' Every existing daily objective must have an idObjetivoUnidad, since Value is
                ' read unconditionally. These ids preselect the dialog's list.
                Dim objSeleccionados As List(Of Integer) = fila.objetivosdiarios.Select(Function(x) x.idObjetivoUnidad.Value).ToList
                Dim DialogObjetivos As New dxwAñadirObjetivosLibros(bd, objSeleccionados, libros, cal.idNivelTrinity)
                If DialogObjetivos.ShowDialog = True Then
                    ' Borra los objetivos existentes que no están en la lista final
                    For objExistente = fila.objetivosdiarios.Count - 1 To 0 Step -1
                        ' Walking from the last index down keeps the unvisited indexes valid if
                        ' deleting the entity also drops it from fila.objetivosdiarios.
                        Dim objdiarios As objetivosdiarios = fila.objetivosdiarios(objExistente)
                        If Not DialogObjetivos.lous.Any(Function(x) x.idObjetivoUnidad = objdiarios.idObjetivoUnidad) Then
                            bd.objetivosdiarios.DeleteObject(objdiarios)
                        End If
                    Next

                    ' Añade los objetivos de la lista que no estén ya añadidos
                    For Each obj In DialogObjetivos.lous
                        ' Only ids not already present are added, so an objective kept in the
                        ' dialog is not duplicated. Descripcion and Actividades are copied from
                        ' the unit objective into the new daily one.
                        If Not fila.objetivosdiarios.Any(Function(x) x.idObjetivoUnidad = obj.idObjetivoUnidad) Then
                            Dim odiarios As New objetivosdiarios
                            odiarios.objetivosunidades = DialogObjetivos.lous.First(Function(x) x.idObjetivoUnidad = obj.idObjetivoUnidad)
                            odiarios.Descripcion = odiarios.objetivosunidades.Descripcion
                            odiarios.Actividades = odiarios.objetivosunidades.Actividades
                            fila.objetivosdiarios.Add(odiarios)
                        End If
                    Next
                End If
        End Select
    End Sub

    Private Sub Guardar(ms As IO.MemoryStream)
        ' A True result from apCL.Guardar ends the method without storing the document.
        If apCL.Guardar(Nothing, Nothing, True) Then Exit Sub
        If exp.NombreFichero.NothingAVacio = "" Then
            ' VB's InputBox returns an empty string on Cancel, so cancelling asks again until a
            ' non-empty name is typed.
            Do
                exp.NombreFichero = InputBox("Introduzca Nombre del fichero", "Nombre Fichero")
            Loop Until exp.NombreFichero <> ""

            'Si el nombre no acaba con .docx se añade la extensión
            If Not exp.NombreFichero.EndsWith(".docx") Then
                ' EndsWith is case-sensitive, so "acta" becomes "acta.docx", and "ACTA.DOCX" also
                ' becomes "ACTA.DOCX.docx".
                exp.NombreFichero += ".docx"
            End If
        End If
        ' ToArray copies the whole stream whatever its Position. The file, the local-time Fecha
        ' and any other pending changes are then saved together.
        exp.Fichero = ms.ToArray()
        exp.Fecha = Now
        bd.SaveChanges()
    End Sub

    ''' <summary>
    ''' Returns True when the day is invalid and False otherwise. The argument is appended to
    ''' "HoraInicio" and "HoraFin", so an argument of "Lunes" reads HoraInicioLunes and
    ''' HoraFinLunes. A name with no matching property makes GetProperty return Nothing and GetValue
    ''' then throws.
    ''' </summary>
    Private Function CompruebaHorario(ByVal DiaDeLaSemana As String) As Boolean
        Dim fila As clases = apCL.DataContext
        Dim HoraInicio As TimeSpan? = GetType(clases).GetProperty("HoraInicio" & DiaDeLaSemana).GetValue(fila, Nothing)
        Dim HoraFin As TimeSpan? = GetType(clases).GetProperty("HoraFin" & DiaDeLaSemana).GetValue(fila, Nothing)
        Dim Resultado As Boolean
        ' Exactly one of the two times being set is an error, for example a start of 09:00 with no
        ' end time. The error key is "almacenar-" plus the day, attached to the control of the
        ' same name in contenido.
        If (Not HoraInicio.HasValue And HoraFin.HasValue) Or (HoraInicio.HasValue And Not HoraFin.HasValue) Then
            Dim err As New tsWPF.ErrorValidacion("almacenar-" & DiaDeLaSemana, contenido.FindName("HoraInicio" & DiaDeLaSemana), "Se deben especificar hora de inicio y hora de fin o ninguna de las dos (" & DiaDeLaSemana & ")", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
            Resultado = True
            apCL.ErroresValidacion.AgregaError(err)
        Else
            ' With both times set, a start at or after the end is rejected, so 10:00 to 10:00
            ' fails while 10:00 to 10:30 passes.
            If HoraInicio IsNot Nothing AndAlso (HoraInicio.HasValue And HoraFin.HasValue) AndAlso HoraInicio >= HoraFin Then
                Dim err As New tsWPF.ErrorValidacion("almacenar-" & DiaDeLaSemana, contenido.FindName("HoraInicio" & DiaDeLaSemana), "La hora de inicio no puede ser posterior o igual a la hora de fin (" & DiaDeLaSemana & ")", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
                Resultado = True
                apCL.ErroresValidacion.AgregaError(err)
            End If
        End If
        ' Stays False when both times are empty or form a valid range.
        Return Resultado
    End Function
End Class
