' Grid and button handlers for the student editing control: they check edits to the leave date and
' report template, build and edit report documents, capture and rotate the student photo, and keep
' enrolment and Trinity exam data in step. Most handlers read the current student from
' apCL.DataContext and query the bd context. btEditar_Click stores the chosen report in the inf
' field before it opens the editor. The editor later calls GuardarDocx, which writes into that
' same inf, so the two must run in that order. Actions that open other documents or the editor
' call apCL.Guardar first and go on only when it returns False.
Imports bdGarlaVan
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.RichEdit
Imports DevExpress.XtraRichEdit.API.Native
Imports System.Linq.Expressions
Imports tsl5
Imports tsWPF
Imports System.Drawing.Imaging
Imports System.Drawing
Imports System.IO
Imports System.Windows
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Docking

Partial Public Class ucAlumno
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin


    ''' <summary>
    ''' Blocks clearing the leave date only when the bound student already has one. Any other edit
    ''' passes, including changing an existing date to another date.
    ''' </summary>
    Private Sub FechaBaja_Validate(sender As Object, e As GridCellValidationEventArgs)
        Dim Alumn As alumnos = apCL.DataContext
        If Alumn.FechaBaja.HasValue AndAlso e.Value Is Nothing Then
            e.IsValid = False
            e.SetError("No se puede quitar la fecha de baja, si el alumno ya está dado de baja")
            e.Handled = True
        Else
            e.IsValid = True
        End If
    End Sub

    ''' <summary>
    ''' Asks for confirmation only when a template that is already set is replaced by a different
    ''' one. A first selection, where CellValue is Nothing, passes without a prompt. Answering No
    ''' marks the cell invalid, so the old template stays.
    ''' </summary>
    Private Sub gcPlantilla_Validate(sender As Object, e As GridCellValidationEventArgs)
        If e.CellValue IsNot Nothing Then
            If e.Value <> e.CellValue Then
                'Cambiando plantilla
                If DXMessageBox.Show("Si cambia la plantilla se perderán los posibles cambios que haya realizado. ¿Desea realmente Cambiarla?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.No Then
                    e.IsValid = False
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Callback given to the editor window. It copies the edited bytes into the report held in inf
    ''' and then saves through apCL.
    ''' </summary>
    Private Sub GuardarDocx(ms As MemoryStream)
        inf.Fichero = ms.ToArray
        apCL.Guardar(Nothing, Nothing, True, False)
    End Sub

    ''' <summary>
    ''' Opens the document of the focused report in one of three ways. If the report has no file
    ''' yet, the template is mail-merged with the current student. If the template query returns
    ''' Nothing, an empty editor opens. Otherwise the stored bytes are loaded. In every case the
    ''' edits come back through GuardarDocx.
    ''' </summary>
    Private Sub btEditar_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim rtc As RichEditControl
            ' For the new-item row, the row object is read before editing is committed. For an
            ' existing row, the commit happens first and the focused row is read afterwards.
            If gcInformes.View.FocusedRowHandle = DataControlBase.NewItemRowHandle Then
                inf = gcInformes.GetRow(DataControlBase.NewItemRowHandle)
                gcInformes.View.CommitEditing(True)
            Else
                gcInformes.View.CommitEditing(True)
                inf = gcInformes.GetFocusedRow()
            End If
            ' A report needs a template before anything is saved or opened.
            If inf Is Nothing OrElse Not inf.idPlantilla.HasValue Then Throw New Exception("Primero debe escoger la plantilla")
            If Not apCL.Guardar(Nothing, Nothing, True) Then
                If inf.Fichero Is Nothing Then
                    'Al estar vacío el informe rellenamos con Mail merge con la plantilla
                    Dim pla As plantillas = bd.plantillas.Where(Function(p) p.idPlantilla = inf.idPlantilla).First()
                    If pla IsNot Nothing Then
                        rtc = New RichEditControl
                        ' A template with no linked file, or a file with no bytes, stops here with
                        ' an error message instead of opening an editor.
                        If Not pla.idFichero.HasValue OrElse pla.ficheros.Fichero Is Nothing Then
                            Throw New Exception("La plantilla está vacía.")
                        Else
                            rtc.LoadDocument(New System.IO.MemoryStream(pla.ficheros.Fichero), DevExpress.XtraRichEdit.DocumentFormat.OpenXml)
                            'Hay que crear una ficha por cada alumnos, así que crearemos un Mail merge por cada uno
                            Dim options As MailMergeOptions = rtc.CreateMailMergeOptions()
                            Dim Alumn As alumnos = apCL.DataContext
                            Dim lst As New List(Of alumnos) ' Creamos una lista de objetos 
                            lst.Add(Alumn)
                            options.DataSource = CombinacionCorrespondencia.Utilidades.ObtieneCCAlumnnos(lst) ' Convertimos la lista
                            Dim msDes As New MemoryStream
                            rtc.MailMerge(options, msDes, DevExpress.XtraRichEdit.DocumentFormat.OpenXml)
                            ' MailMerge leaves the stream at its end, so it is rewound before the
                            ' editor reads it.
                            msDes.Seek(0, SeekOrigin.Begin)
                            Dim docx As New dxwEditor(msDes, AddressOf GuardarDocx, Nothing, False)
                            docx.ShowDialog()
                        End If
                    Else
                        Dim docx As New dxwEditor(Nothing, AddressOf GuardarDocx, Nothing, False)
                        docx.ShowDialog()
                    End If
                Else
                    Dim docx As New dxwEditor(New System.IO.MemoryStream(inf.Fichero), AddressOf GuardarDocx, Nothing, False)
                    docx.ShowDialog()
                End If
            End If
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' New report rows get one server-side timestamp from AhoraMysql(bd) for both Fecha and
    ''' FechaCreacion, plus the user id of the session.
    ''' </summary>
    Private Sub tvInformes_InitNewRow(sender As Object, e As InitNewRowEventArgs) Handles tvInformes.InitNewRow
        Dim Ahora As Date = AhoraMysql(bd)
        gcInformes.SetCellValue(e.RowHandle, "Fecha", Ahora)
        gcInformes.SetCellValue(e.RowHandle, "FechaCreacion", Ahora)
        gcInformes.SetCellValue(e.RowHandle, "idUsuario", apCL.dsc.idUsuario)
    End Sub

    ''' <summary>
    ''' A whitespace-only identity document is set to Nothing before the photo is touched.
    ''' </summary>
    Private Sub btRotar_Click(sender As Object, e As RoutedEventArgs)
        Dim Alumn As alumnos = apCL.DataContext
        If Alumn.DocumentoIdentidad IsNot Nothing AndAlso Alumn.DocumentoIdentidad.Trim = "" Then
            Alumn.DocumentoIdentidad = Nothing
        End If
        If Alumn.ficheros IsNot Nothing AndAlso Alumn.ficheros.Fichero IsNot Nothing Then
            Try
                Dim bm = Image.FromStream(New MemoryStream(Alumn.ficheros.Fichero))
                ' A 640x480 photo exceeds 300, so it is fitted into 300x300 and saved as JPEG. It
                ' is then reloaded from those bytes so the rotation works on the smaller image.
                If bm.Width > 300 Or bm.Height > 300 Then
                    'Si es grande, lo encajamos en 300x300, que lo tiene el formulario, para qu eno se vea pixelado
                    Dim nBmp As Image
                    nBmp = Imagen.ResizeImage(bm, New System.Drawing.Size(300, 300), True)
                    Dim ms As New MemoryStream
                    nBmp.Save(ms, ImageFormat.Jpeg)
                    Alumn.ficheros.Fichero = ms.ToArray
                    nBmp.Dispose()
                    bm.Dispose()
                    bm = Image.FromStream(New MemoryStream(Alumn.ficheros.Fichero))
                End If
                ' Rotates 90 degrees clockwise and re-encodes as JPEG, so each click stores a new
                ' JPEG of the previous result.
                bm.RotateFlip(RotateFlipType.Rotate90FlipNone)
                Dim nwms As New MemoryStream
                bm.Save(nwms, ImageFormat.Jpeg)
                Alumn.ficheros.Fichero = nwms.ToArray
                bm.Dispose()
            Catch ex As Exception
                DXMessageBox.Show(ex.Message, "Error")
            End Try
        End If
    End Sub

    Private Sub btCapturar_Click(sender As Object, e As RoutedEventArgs)
        Dim Alumn As alumnos = apCL.DataContext
        If Alumn.DocumentoIdentidad IsNot Nothing AndAlso Alumn.DocumentoIdentidad.Trim = "" Then
            Alumn.DocumentoIdentidad = Nothing
        End If
        Try
            ' Uses the last camera in the device list and waits 500 ms after starting before it
            ' grabs a frame.
            Dim FoundDevices = wcc.GetVideoCaptureDevices().ToList
            If FoundDevices.Count = 0 Then Throw New Exception("No existe ninguna cámara conectada al ordenador")
            wcc.StartCapture(FoundDevices(FoundDevices.Count - 1))
            System.Threading.Thread.Sleep(500)
            Dim ms As New MemoryStream()
            Dim bitmap As Bitmap = Nothing
            bitmap = wcc.GetCurrentImage()
            bitmap.Save(ms, ImageFormat.Jpeg)
            bitmap.Dispose()
            Dim bytes() As Byte
            bytes = ms.ToArray()
            ' A JPEG smaller than 6144 bytes causes one stop, restart and second grab. The second
            ' result is kept whatever its size.
            If bytes.Length < 6144 Then
                wcc.StopCapture()
                System.Threading.Thread.Sleep(500)
                wcc.StartCapture(FoundDevices(FoundDevices.Count - 1))
                System.Threading.Thread.Sleep(200)
                bitmap = wcc.GetCurrentImage()
                ms.SetLength(0)
                bitmap.Save(ms, ImageFormat.Jpeg)
                bitmap.Dispose()
                bytes = ms.ToArray()
            End If
            ' The captured bytes replace the photo only after every step above succeeded. Any
            ' exception shows its message and leaves the photo unchanged.
            Alumn.ficheros.Fichero = bytes
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' Capture is stopped on every path. Errors from stopping are ignored so they cannot
            ' hide the earlier message.
            Try
                wcc.StopCapture()
            Catch

            End Try
        End Try

    End Sub

    ''' <summary>
    ''' The column name is lowercased, so the match ignores case. Only the Trinity level column
    ''' triggers any action.
    ''' </summary>
    Private Sub tvExamenes_CellValueChanged(sender As Object, e As CellValueChangedEventArgs)
        Dim Mat As matriculas = e.Row
        Dim cColumn As String = e.Column.FieldName.ToLower
        Select Case cColumn
            Case "idniveltrinity"
                ' Changing the Trinity level copies that level's price into the enrolment. A cleared
                ' level keeps the price.
                If Mat.idNivelTrinity.HasValue Then Mat.PrecioTrinity = bd.nivelestrinity.First(Function(x) x.idNivel = Mat.idNivelTrinity).PrecioTrinity
        End Select
    End Sub

    ''' <summary>
    ''' After any enrolment row update, the Trinity exam grid is rebuilt from the student's
    ''' enrolments whose course includes a Trinity exam, newest id first.
    ''' </summary>
    Private Sub tvMatriculas_RowUpdated(sender As Object, e As RowEventArgs) Handles tvMatriculas.RowUpdated
        Dim Alumn As alumnos = apCL.DataContext
        gcExamenesTrinity.ItemsSource = (From m In Alumn.matriculas Where m.cursos.IncluyeExamenTrinity Order By m.idmatricula Descending)
    End Sub

    ''' <summary>
    ''' Saves first. Only when Guardar returns False does it open a new enrolment document for this
    ''' student in the main window's document group.
    ''' </summary>
    Private Sub btNuevaMatricula_ItemClick(sender As Object, e As ItemClickEventArgs)
        If Not apCL.Guardar(Nothing, Nothing, True, True) Then
            Dim alumn As alumnos = Me.DataContext
            Dim uc As New ucMatricula
            uc.idAlumno = alumn.idAlumno
            Dim W As dxwInicio = Window.GetWindow(Me)
            AbrirUcCL(uc, W.grupodoc, Nothing, apCL.dcfg, apCL.dcn, Nothing, apCL.dsc, apCL.OtrosParametros, Nothing, True)
        End If
    End Sub

    ''' <summary>
    ''' Cancels deletion when the enrolment has either invoice id or any class rows. The invoice
    ''' check comes first, so its message wins when both apply.
    ''' </summary>
    Private Sub gcMatriculas_AntesEliminar(gc As tsGridControl, ByRef Cancelar As Boolean) Handles gcMatriculas.AntesEliminar
        Dim Mat As matriculas = gc.CurrentItem
        If Mat.idFacturaMatricula.HasValue Or Mat.idFacturaTasasTrinity.HasValue Then
            Cancelar = True
            DXMessageBox.Show("No se pueden eliminar la matrícula si ya se generó una factura de ella.", "Atención", MessageBoxButton.OK, MessageBoxImage.Warning)
        ElseIf Mat.alumnosclases.Count > 0 Then
            Cancelar = True
            DXMessageBox.Show("No se pueden eliminar la matrícula si ya pertenece a una clase. Elimine antes el alumno de la clase.", "Atención", MessageBoxButton.OK, MessageBoxImage.Warning)
        End If
    End Sub

    Private Sub apCL_CampoActualizado(sender As Object, e As System.Windows.Data.DataTransferEventArgs) Handles apCL.CampoActualizado
        ' The field properties are read late-bound from the sender's parent. When none are found,
        ' the handler does nothing.
        Dim Prop As PropiedadesTS = CType(sender.parent, Object).propiedadests
        If Prop IsNot Nothing Then
            Dim alumn As alumnos = apCL.DataContext
            Select Case Prop.NombreCampo.ToLower
                Case "nombre", "apellidos"
                    'Debe ser alta nueva
                    If apCL.Estado = EstadosCablin.Nuevo Then
                        If alumn.Apellidos IsNot Nothing AndAlso alumn.Nombre IsNot Nothing Then
                            'See si existe el alumno con ese nombre
                            If bd.alumnos.Any(Function(x) x.Nombre = alumn.Nombre And x.Apellidos = alumn.Apellidos) Then
                                Dim AlumnExistente As alumnos = bd.alumnos.First(Function(x) x.Nombre = alumn.Nombre And x.Apellidos = alumn.Apellidos)
                                Dim W As New dxwAlumnoDuplicado(apCL.dcn, AlumnExistente)
                                ' If the dialog returns True, the existing student opens in a new
                                ' document and this document's panel is closed, which drops the
                                ' new record.
                                If W.ShowDialog Then
                                    Dim ucAlumn As New ucAlumno
                                    Dim Wmain As dxwInicio = Window.GetWindow(Me)
                                    AbrirUcCL(ucAlumn, Wmain.grupodoc, Nothing, apCL.dcfg, apCL.dcn, Nothing, apCL.dsc, apCL.OtrosParametros, AlumnExistente.idAlumno, True)
                                    dm.DockController.Close(apCL.DocPanel)
                                End If
                            End If
                        End If
                    End If
                ' Clearing the leave date also clears the leave reason. The stored "fechabaja"
                ' validation error is removed after any change to this field.
                Case "fechabaja"
                    If Not alumn.FechaBaja.HasValue Then
                        alumn.idCausaBaja = Nothing
                    End If
                    apCL.ErroresValidacion.EliminaError("fechabaja")
            End Select
        End If
    End Sub

    Private Sub btNuevaFactura_ItemClick(sender As Object, e As ItemClickEventArgs)
        ' Same save-then-open pattern as the new enrolment button, opening a new invoice for this
        ' student.
        If Not apCL.Guardar(Nothing, Nothing, True, True) Then
            Dim alumn As alumnos = Me.DataContext
            Dim uc As New ucFactura
            uc.idAlumno = alumn.idAlumno
            Dim W As dxwInicio = Window.GetWindow(Me)
            AbrirUcCL(uc, W.grupodoc, Nothing, apCL.dcfg, apCL.dcn, Nothing, apCL.dsc, apCL.OtrosParametros, Nothing, True)
        End If
    End Sub

    ''' <summary>
    ''' After each save, the new enrolment button is disabled while the student has a leave date and
    ''' enabled otherwise.
    ''' </summary>
    Private Sub apCL_DespuesGuardar(sender As Object, e As ItemClickEventArgs, Cancelar As Boolean) Handles apCL.DespuesGuardar
        Dim alumn As alumnos = Me.DataContext
        If alumn.FechaBaja.HasValue Then
            btNuevaMatricula.IsEnabled = False
        Else
            btNuevaMatricula.IsEnabled = True
        End If
    End Sub

    ''' <summary>
    ''' Fills the unbound "clase" column with the class description followed by the teacher's name
    ''' and surname. The pre-evaluation is looked up by id each time the grid asks for the value.
    ''' Any exception is swallowed and leaves the cell value unset.
    ''' </summary>
    Private Sub gcPreevaluaciones_CustomUnboundColumnData(sender As Object, e As GridColumnDataEventArgs) Handles gcPreevaluaciones.CustomUnboundColumnData
        If e.IsGetData Then
            Try
                Select Case e.Column.FieldName.ToLower
                    Case "clase"
                        Dim idPre As Integer = e.GetListSourceFieldValue("idPreEvaluacion")
                        Dim Pre As preevaluaciones = bd.preevaluaciones.First(Function(x) x.idPreEvaluacion = idPre)
                        e.Value = Pre.clases.Descripcion & " " & Pre.profesores.Nombre & " " & Pre.profesores.Apellidos
                End Select
            Catch ex As Exception
            End Try
        End If
    End Sub

End Class
