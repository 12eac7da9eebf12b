' Backs an editing screen for one exam convocation record (convocatoriastrinity) that runs inside
' the ApCabLin host. The host calls the IApCabLin members to open the data context, load the
' lookup lists, fetch the record and report the title and permissions, and it raises the events
' handled here for delete, state change, actions, load and cell links. The context bd is created
' in ObtieneContexto, and every later query depends on it. The action handler filters the selected
' enrolments, warns about unpaid invoices and class-level mismatches, then writes an xlsx
' registration sheet. File records of the convocation can be attached, opened in an editor and
' saved back through Guardar, which uses the exp field set by the grid handlers.
Imports System.IO
Imports DevExpress.Spreadsheet
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid
Imports tsWPF
Imports tsl5.Extensiones
Imports bdGarlaVan


Partial Public Class ucConvocatoriaTrinity
    Implements tsWPF.IApCabLin

    '#Region "Miembros"


    Private bd As calnoriaEntities
    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Convocatoria Trinity"
        End Get
    End Property

    ''' <summary>
    ''' Name of the key column; ObtieneDataContext receives its value and converts it with CInt.
    ''' </summary>
    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "idConvocatoria"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "convocatoriastrinity"
        End Get
    End Property

    ''' <summary>
    ''' Host instance supplied through EstableceApCabLin. WithEvents lets the Handles clauses below
    ''' receive its events, and its DataContext holds the convocatoriastrinity being edited.
    ''' </summary>
    Private WithEvents apCL As ApCabLin
    ''' <summary>
    ''' File record the user last worked on in gcExpediente. The Enlazar, VerDocumentoexpediente and
    ''' Examinarexpediente handlers set it, and Guardar reads it when the editor saves.
    ''' </summary>
    Private exp As bdGarlaVan.expedientesconvocatorias

    ''' <summary>
    ''' Runs before deletion; setting Cancelar to True stops the delete.
    ''' </summary>
    Private Sub apCL_AntesEliminar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable) Handles apCL.AntesEliminar
        Dim cnv As convocatoriastrinity = CType(apCL.DataContext, convocatoriastrinity)

        ' Deletion is refused if any enrolment already has a fee invoice (idFacturaTasasTrinity
        ' set). Otherwise the user confirms, and answering No cancels.
        If cnv.matriculas.Any(Function(x) x.idFacturaTasasTrinity.HasValue) Then
            DevExpress.Xpf.Core.DXMessageBox.Show("No se puede eliminar una convocatoria que ya tiene facturada alguna tasa")
            Cancelar = True
        Else
            Cancelar = DevExpress.Xpf.Core.DXMessageBox.Show("Está seguro de eliminar esta convocatoria?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.No
        End If
    End Sub

    ''' <summary>
    ''' Ids 1 to 6 all export the selected enrolments to xlsx. Only id 1 loads the official
    ''' template. Ids 2, 4 and 6 write a header-less sheet starting at row 1. Ids 3 and 5 use a
    ''' blank workbook but still start at the template's data row. Ids 3/4 and 5/6 only change the
    ''' file-name suffix.
    ''' </summary>
    Private Sub apCL_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles apCL.EjecutarAccion
        Select Case idAccion
            Case 1 To 6
                Dim Continuar As Boolean = True
                Dim cnv As convocatoriastrinity = CType(apCL.DataContext, convocatoriastrinity)
                Dim lista As New List(Of matriculas)

                ' Copies the grid selection into a list so it can be filtered with LINQ; rows that
                ' are not selected are never exported.
                For Each p As matriculas In gc.SelectedItems
                    lista.Add(p)
                Next

                ' Keeps enrolments that sit at least one exam part and have no leave date. It
                ' sorts them by surname, then first name, so the sheet rows come out in
                ' alphabetical order.
                lista = lista.Where(Function(mt) (mt.RealizaExamenEscrito Or mt.RealizaExamenOral) And Not mt.FechaBaja.HasValue).
                    OrderBy(Function(x) x.alumnos.Apellidos).ThenBy(Function(x) x.alumnos.Nombre).ToList

                If idAccion = 3 Or idAccion = 5 Then
                    lista = lista.Where(Function(mt) mt.RealizaExamenEscrito Or mt.RealizaExamenOral).ToList
                End If
                If idAccion = 4 Or idAccion = 6 Then
                    lista = lista.Where(Function(mt) mt.RealizaExamenEscrito Or mt.RealizaExamenOral).ToList
                End If

                ' Collects the unpaid invoices (no FechaPago) of the listed pupils. A pupil with
                ' two listed enrolments would bring their invoices twice.
                Dim FacturasPendientes As List(Of facturas) = lista.Select(Function(x) x.alumnos).
                    SelectMany(Function(x) x.facturas).Where(Function(x) Not x.FechaPago.HasValue).ToList
                ' Grouping by idFactura and keeping the first item of each group lists every
                ' invoice only once in the warning.
                Dim FacturasAgrupadas As List(Of facturas) = (From f In FacturasPendientes
                                                              Group By f.idFactura Into g = Group).Select(Function(x) x.g.First).ToList

                ' Answering No only clears Continuar. The level check below still runs and may
                ' show its own prompt before the export is skipped.
                If FacturasAgrupadas.Count > 0 Then
                    Dim Mensaje As String = "Atención. Las siguientes facturas de los alumnos estan sin pagar: " & vbCrLf
                    For Each z As facturas In FacturasAgrupadas
                        Mensaje = Mensaje & "Fra. Nº Orden: " & z.idFactura.ToString & " Alumno:" & z.alumnos.NombreCompleto & " Importe Pendiente: " & z.ImportePendiente.ToString("c2") & vbCrLf
                    Next
                    If DevExpress.Xpf.Core.DXMessageBox.Show(Mensaje & " ¿Desea Continuar?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.No Then
                        Continuar = False
                    End If
                End If

                Dim MensajeNivel As String = ""
                For Each mt As matriculas In lista
                    ' Among the pupil's active classes (no leave date, not a reinforcement class),
                    ' the one with the latest FechaInscripcion counts as the current class. If its
                    ' level differs from the level the enrolment sits, the pupil is added to the
                    ' warning with both level descriptions. Pupils with no active class are not
                    ' checked.
                    If mt.alumnosclases.Where(Function(x) Not x.FechaBaja.HasValue And Not x.ComoRefuerzo).Any Then
                        If mt.alumnosclases.ToList.Where(Function(x) Not x.FechaBaja.HasValue And Not x.ComoRefuerzo).OrderByDescending(Function(x) x.FechaInscripcion).First.clases.idNivelTrinity <> mt.idNivelTrinity Then
                            Dim NivelClase As String = mt.alumnosclases.ToList.Where(Function(x) Not x.FechaBaja.HasValue And Not x.ComoRefuerzo).OrderByDescending(Function(x) x.FechaInscripcion).First.clases.nivelestrinity.Descripcion
                            If MensajeNivel = "" Then
                                MensajeNivel = "Atención el nivel de la clase actual de los alumnos no coinciden con el nivel al que se presentan: " & vbCrLf
                            End If
                            MensajeNivel = MensajeNivel & mt.alumnos.NombreCompleto & " Nivel Presentado: " & mt.nivelestrinity.Descripcion & " Nivel Clase: " & NivelClase & vbCrLf
                        End If
                    End If
                Next

                ' AndAlso means this dialog only appears when at least one mismatch was found.
                If MensajeNivel <> "" AndAlso DevExpress.Xpf.Core.DXMessageBox.Show(MensajeNivel & " ¿Desea Continuar?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.No Then
                    Continuar = False
                End If

                If Continuar Then
                    Dim sfd As New Microsoft.Win32.SaveFileDialog
                    ' The suggested name joins the centre description, the month name, the year
                    ' and the convocation type, then adds variant suffixes. Example: action 4
                    ' appends " (NO REPETIDORES) (sin cabeceras)" and then ".xlsx".
                    sfd.FileName = "Convocatoria Trinity " & cnv.centrosacademicos.Descripcion & " " & tsl5.Utilidades.MesCastellano(cnv.Mes) & " " & cnv.Anno.ToString & " " & CType(cnv.Tipo, TipoConvocatoriaEnum).ToString
                    If idAccion = 1 Or idAccion = 2 Then
                        sfd.FileName &= " (TODOS)"
                    End If
                    If idAccion = 3 Or idAccion = 4 Then
                        sfd.FileName &= " (NO REPETIDORES)"
                    End If
                    If idAccion = 5 Or idAccion = 6 Then
                        sfd.FileName &= " (REPETIDORES)"
                    End If
                    If idAccion = 2 Or idAccion = 4 Or idAccion = 6 Then
                        sfd.FileName &= " (sin cabeceras)"
                    End If
                    sfd.Filter = "Fichero Excel | *.xlsx"
                    sfd.DefaultExt = "xlsx"
                    sfd.FileName &= ".xlsx"
                    sfd.AddExtension = True

                    ' Nothing is written unless the user confirms the save dialog.
                    If sfd.ShowDialog() Then
                        Dim wb As New Workbook
                        Dim fila As Integer

                        ' Only action 1 starts from an embedded template, chosen by convocation
                        ' type; every other action writes into a blank workbook.
                        If idAccion = 1 Then
                            Dim plantilla As Byte()
                            If cnv.Tipo = TipoConvocatoriaEnum.GESE_ISE Then
                                plantilla = My.Resources.trinity
                            Else
                                plantilla = My.Resources.trinity_stars
                            End If
                            Dim ms As New MemoryStream(plantilla)
                            wb.LoadDocument(ms, DevExpress.Spreadsheet.DocumentFormat.Xlsx)
                        Else
                            wb.CreateNewDocument()
                        End If

                        ' First data row is 39 for GESE_ISE and 25 for other types; header-less
                        ' actions override it to row 1.
                        If cnv.Tipo = TipoConvocatoriaEnum.GESE_ISE Then
                            fila = 39
                        Else
                            fila = 25
                        End If
                        If idAccion = 2 Or idAccion = 4 Or idAccion = 6 Then
                            fila = 1
                        End If

                        For Each mt As matriculas In lista
                            wb.Worksheets(0).Cells("B" & fila.ToString.Trim).Value = mt.alumnos.Nombre
                            wb.Worksheets(0).Cells("D" & fila.ToString.Trim).Value = mt.alumnos.Apellidos
                            If mt.alumnos.FechaNacimiento.HasValue Then
                                wb.Worksheets(0).Cells("E" & fila.ToString.Trim).Value = mt.alumnos.FechaNacimiento.Value.ToString("dd/MM/yyyy")
                            End If
                            wb.Worksheets(0).Cells("I" & fila.ToString.Trim).Value = If(mt.alumnos.Sexo = "MUJER", "F", "M")

                            ' For GESE_ISE the labels come from the level description. Enrolments
                            ' without a level get no M or N value. "ISE IV" writes plain "ISE" in
                            ' M. Any other description starting with "ISE" writes a Revised label
                            ' chosen by which parts are sat: both, oral only, or written only.
                            If cnv.Tipo = TipoConvocatoriaEnum.GESE_ISE Then
                                If mt.idNivelTrinity.HasValue Then
                                    If mt.nivelestrinity.Descripcion.StartsWith("ISE") Then
                                        If mt.nivelestrinity.Descripcion = "ISE IV" Then
                                            wb.Worksheets(0).Cells("M" & fila.ToString.Trim).Value = "ISE"
                                        Else
                                            If mt.RealizaExamenOral And mt.RealizaExamenEscrito Then
                                                wb.Worksheets(0).Cells("M" & fila.ToString.Trim).Value = "Revised ISE"
                                            ElseIf mt.RealizaExamenOral Then
                                                wb.Worksheets(0).Cells("M" & fila.ToString.Trim).Value = "Revised SL"
                                            Else
                                                wb.Worksheets(0).Cells("M" & fila.ToString.Trim).Value = "Revised ISE RW"
                                            End If
                                        End If
                                    End If

                                    ' In column N, "ISE 0" maps to the Foundation names. Other ISE
                                    ' levels reuse the second word of the description: "ISE II"
                                    ' with only the written part gives "ISE Level II Reading and
                                    ' Writing". Descriptions not starting with "ISE" become "GESE
                                    ' Grade" plus their second word.
                                    If mt.nivelestrinity.Descripcion = "ISE 0" Then
                                        If mt.RealizaExamenOral And mt.RealizaExamenEscrito Then
                                            wb.Worksheets(0).Cells("N" & fila.ToString.Trim).Value = "ISE Foundation"
                                        ElseIf mt.RealizaExamenEscrito Then
                                            wb.Worksheets(0).Cells("N" & fila.ToString.Trim).Value = "ISE Foundation Reading and Writing"
                                        Else
                                            wb.Worksheets(0).Cells("N" & fila.ToString.Trim).Value = "ISE Foundation Speaking and Listening"
                                        End If
                                    Else
                                        If mt.nivelestrinity.Descripcion.StartsWith("ISE") Then
                                            If mt.RealizaExamenOral And mt.RealizaExamenEscrito Then
                                                ' Split(" "c)(1) expects the description to contain
                                                ' a second space-separated word.
                                                wb.Worksheets(0).Cells("N" & fila.ToString.Trim).Value = "ISE Level " & mt.nivelestrinity.Descripcion.Split(" "c)(1)
                                            ElseIf mt.RealizaExamenEscrito Then
                                                wb.Worksheets(0).Cells("N" & fila.ToString.Trim).Value = "ISE Level " & mt.nivelestrinity.Descripcion.Split(" "c)(1) & " Reading and Writing"
                                            Else
                                                wb.Worksheets(0).Cells("N" & fila.ToString.Trim).Value = "ISE Level " & mt.nivelestrinity.Descripcion.Split(" "c)(1) & " Speaking and Listening"
                                            End If
                                        Else
                                            wb.Worksheets(0).Cells("N" & fila.ToString.Trim).Value = "GESE Grade " & mt.nivelestrinity.Descripcion.Split(" "c)(1)
                                        End If
                                    End If
                                End If
                            Else
                                wb.Worksheets(0).Cells("M" & fila.ToString.Trim).Value = "Trinity Stars"
                                ' Stars convocations always write "Trinity Stars" in M. N is
                                ' filled only for STARS 1 to 3; a missing level becomes an empty
                                ' string, so no case matches.
                                Select Case If(mt.idNivelTrinity.HasValue, mt.nivelestrinity.Descripcion, "")
                                    Case "STARS 1"
                                        wb.Worksheets(0).Cells("N" & fila.ToString.Trim).Value = "Trinity Stars Stage 1"
                                    Case "STARS 2"
                                        wb.Worksheets(0).Cells("N" & fila.ToString.Trim).Value = "Trinity Stars Stage 2"
                                    Case "STARS 3"
                                        wb.Worksheets(0).Cells("N" & fila.ToString.Trim).Value = "Trinity Stars Stage 3"
                                End Select
                            End If

                            If cnv.Tipo = TipoConvocatoriaEnum.GESE_ISE Then
                                wb.Worksheets(0).Cells("W" & fila.ToString.Trim).Value = "ENGLISH SKILLS"
                                wb.Worksheets(0).Cells("X" & fila.ToString.Trim).Value = "Y"
                            Else
                                wb.Worksheets(0).Cells("W" & fila.ToString.Trim).Value = "ENGLISH SKILLS"
                                wb.Worksheets(0).Cells("X" & fila.ToString.Trim).Value = "Y"
                            End If

                            If cnv.Tipo = TipoConvocatoriaEnum.GESE_ISE Then
                                wb.Worksheets(0).Cells("G" & fila.ToString.Trim).Value = mt.ReferenciaTrinity
                            End If

                            fila += 1
                        Next

                        ' Written once after the loop; NothingAVacio turns a missing centre number
                        ' into an empty string.
                        wb.Worksheets(0).Cells("V1").Value = cnv.centrosacademicos.TrinityCenterNumber.NothingAVacio
                        wb.SaveDocument(sfd.FileName, DevExpress.Spreadsheet.DocumentFormat.Xlsx)
                        ' Opens the saved file with the program Windows associates with .xlsx.
                        Process.Start(sfd.FileName)
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' A new record takes its year and month from AhoraMysql(bd), the database-side time, not the
    ''' local clock. Entering edit mode refreshes the totals boxes.
    ''' </summary>
    Private Sub apCL_EstadoCambiado(EstadoAnterior As EstadosCablin, EstadoNuevo As EstadosCablin) Handles apCL.EstadoCambiado
        Dim cnv As convocatoriastrinity = CType(apCL.DataContext, convocatoriastrinity)

        Select Case EstadoNuevo
            Case EstadosCablin.Nuevo
                Dim Ahora As DateTime = AhoraMysql(bd)
                cnv.Anno = Ahora.Year
                cnv.Mes = Ahora.Month
            Case EstadosCablin.Edicion
                CalculaTotales()
        End Select
    End Sub

    ''' <summary>
    ''' Every event handler reads apCL, so they depend on the host calling this first.
    ''' </summary>
    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin

    End Sub

    ''' <summary>
    ''' Builds the context from the first database in the connection data and keeps it in bd, which
    ''' all queries in this control use.
    ''' </summary>
    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        bd = bdGarlaVan.Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return (bd)
    End Function

    ''' <summary>
    ''' Permissions come from the key "AP.CONVOCATORIASTRINITY" for the current user.
    ''' </summary>
    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.CONVOCATORIASTRINITY", apCL.dsc.idUsuario)
    End Function

    ''' <summary>
    ''' Tab caption is the year, the month number and the centre description, separated by spaces.
    ''' </summary>
    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña

        With CType(apCL.DataContext, convocatoriastrinity)
            Return .Anno.ToString + " " + .Mes.ToString + " " + .centrosacademicos.Descripcion
        End With
    End Function


    ''' <summary>
    ''' Mails the pupils of the selected enrolments with the subject, body, chosen template and
    ''' optional attachment path. It tags the send with "CONVOCATORIA_TRINITY" and this
    ''' convocation's key.
    ''' </summary>
    Private Sub btEnviarCorreos_Click(sender As Object, e As RoutedEventArgs)

        Dim cnv As convocatoriastrinity = CType(Me.DataContext, convocatoriastrinity)

        ' No de-duplication: a pupil with two selected enrolments appears twice in the list.
        Dim ListaAlumnos As List(Of alumnos) = (From xMT In gc.ElementosSeleccionados.Cast(Of matriculas)
                                                Select xMT.alumnos).ToList()

        EnviaCorreos2(bd,
                     tbAsuntoCorreo.Text.NothingAVacio,
                     tbCuerpo.Text.NothingAVacio,
                     cbPlantilla.EditValue,
                     RutaDocumentoAdjunto.Text.NothingAVacio,
                     ListaAlumnos,
                     apCL.dsc.idUsuario,
                     Nothing,
                     "CONVOCATORIA_TRINITY",
                      cnv.idConvocatoria,
                      True
                     )

    End Sub

    ''' <summary>
    ''' Same selection as the mail send, but passes only the subject text as the message, under the
    ''' same tag and convocation key.
    ''' </summary>
    Private Sub btEnviarMensaje_Click(sender As Object, e As RoutedEventArgs)
        Dim cnv As convocatoriastrinity = CType(Me.DataContext, convocatoriastrinity)

        Dim ListaAlumnos As List(Of alumnos) = (From xMT In gc.ElementosSeleccionados.Cast(Of matriculas)
                                                Select xMT.alumnos).ToList()

        EnviaMensaje(bd,
                    tbAsunto.Text.NothingAVacio,
                    ListaAlumnos,
                    "CONVOCATORIA_TRINITY",
                    cnv.idConvocatoria,
                    True
                    )
    End Sub

    ''' <summary>
    ''' Hides the message and mail tabs when the user lacks the Otros right on "ENVIOS.MENSAJES" or
    ''' "ENVIOS.CORREOS" respectively.
    ''' </summary>
    Private Sub apCL_Cargado() Handles apCL.Cargado
        If Not Comun.ObtienePermisos(bd, "ENVIOS.MENSAJES", apCL.dsc.idUsuario).Otros Then
            tcPestañas.HideTabItem(tiEnviosMensaje, True)
        End If
        If Not Comun.ObtienePermisos(bd, "ENVIOS.CORREOS", apCL.dsc.idUsuario).Otros Then
            tcPestañas.HideTabItem(tiEnviosCorreos, True)
        End If

    End Sub

    ''' <summary>
    ''' Fills every lookup combo from bd. The six result combos share one list: the enumerations
    ''' whose group is "RESTRI".
    ''' </summary>
    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares

        cbMes.ItemsSource = tsl5.Utilidades.Meses

        Dim List = bd.centrosacademicos.Select(Function(c) c).ToList
        cbCentro.ItemsSource = List

        Dim ListNiv = bd.nivelestrinity.OrderBy(Function(n) n.Descripcion).ToList
        cbNivel.ItemsSource = ListNiv
        Dim ListResult = bd.enumeraciones.Select(Function(e) e).
           Where(Function(e) e.gruposenumeraciones.Grupo = "RESTRI").ToList

        cbResultadoListening.ItemsSource = ListResult
        cbResultadoSpeaking.ItemsSource = ListResult
        cbResultadoWriting.ItemsSource = ListResult
        cbResultadoReading.ItemsSource = ListResult
        cbResultadoEscrito.ItemsSource = ListResult
        cbResultadoOral.ItemsSource = ListResult


        cbTipo.ItemsSource = tsl5.DescripcionValor.EnumADescripcionValor(GetType(TipoConvocatoriaEnum))
        ' Plantillas que el envío de correos (EnviaCorreos2) adjunta por alumno.
        cbPlantilla.ItemsSource = Comun.ObtienePlantillas(bd, {"GRUPLA.ALUMNOS", "GRUPLA.AV-ALUMNOS"}, False)

        ' Only actions 1 and 2 are offered in the selector, and the first one is preselected.
        Dim listAcciones As New List(Of tsWPF.Accion)
        listAcciones.Add(New tsWPF.Accion With {.idAccion = 1, .Descripcion = "GENERAR EXCEL OFICIAL (TODOS)"})
        listAcciones.Add(New tsWPF.Accion With {.idAccion = 2, .Descripcion = "GENERAR EXCEL SIN CABECERAS (TODOS)"})


        apCL.ContenedorCL.cbAcciones.ItemsSource = listAcciones
        apCL.ContenedorCL.beAcciones.EditValue = listAcciones.First.idAccion


    End Sub

    ''' <summary>
    ''' A Nothing key yields a new unsaved record; otherwise First throws if no convocation has that
    ''' key.
    ''' </summary>
    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext

        Dim idConvocatoria As Integer

        Dim li As convocatoriastrinity


        If ValorCampoIndice Is Nothing Then
            li = New convocatoriastrinity

        Else
            idConvocatoria = CInt(ValorCampoIndice)
            li = (From c In bd.convocatoriastrinity Select c).Where(Function(c) c.idConvocatoria = idConvocatoria).First
        End If

        ' The grid binds to a list snapshot of the enrolments. All rows are selected, then rows
        ' with a leave date are deselected, so exports and sends cover active enrolments by
        ' default.
        gc.ItemsSource = li.matriculas.ToList
        gcEstadisticas.ItemsSource = li.Resultados(bd)
        gc.SelectAll()

        For I = 0 To li.matriculas.Count - 1
            If li.matriculas(I).FechaBaja.HasValue Then
                gc.UnselectItem(gc.GetRowHandleByListIndex(I))
            End If
        Next

        gcExpediente.ItemsSource = li.expedientesconvocatorias

        Return li

    End Function

    ''' <summary>
    ''' Callback the document editor calls with the edited content. It first saves the main record
    ''' through the host and exits if that call returns True. A record with no file name keeps
    ''' prompting, because cancelling InputBox returns an empty string. Names without .docx get it
    ''' appended. The bytes and the current time are then stored on exp, and the context is saved.
    ''' </summary>
    Private Sub Guardar(ms As MemoryStream)


        If apCL.Guardar(Nothing, Nothing, True, False) Then Exit Sub

        If exp.NombreFichero.NothingAVacio = "" Then
            Do
                exp.NombreFichero = InputBox(Prompt:="Introduzca Nombre del fichero", Title:="Nombre Fichero")
            Loop Until exp.NombreFichero <> ""
            If exp.NombreFichero.EndsWith(".docx") = False Then
                exp.NombreFichero += ".docx"
            End If
        End If

        exp.Fichero = ms.ToArray
        exp.Fecha = Now

        bd.SaveChanges()

    End Sub

    ''' <summary>
    ''' Fills the unbound column ClaseAnnoSiguiente with the pupil's class for the following course.
    ''' If Mes is after 8, the course string is (Anno+1)-(Anno+2); otherwise it is Anno-(Anno+1). A
    ''' course stored as the single year Anno+1 also matches. Example: Mes 10 with Anno Y looks for
    ''' "Y+1-Y+2" or "Y+1".
    ''' </summary>
    Private Sub gc_CustomUnboundColumnData(sender As Object, e As GridColumnDataEventArgs)
        If e.IsGetData Then
            Dim fieldname = e.Column.FieldName
            Select Case fieldname.ToLower
                Case "claseannosiguiente"
                    Dim idAlumno = CInt(e.GetListSourceFieldValue("idAlumno"))
                    ' The pupil is queried from bd again for every cell request, so each row costs
                    ' one query.
                    Dim a = (From al In bd.alumnos Where al.idAlumno = idAlumno).First
                    Dim cnv As convocatoriastrinity = CType(apCL.DataContext, convocatoriastrinity)
                    Dim cAnnoActual = (cnv.Anno + 1).ToString
                    Dim cursoActual As String
                    If cnv.Mes > 8 Then
                        cursoActual = (cnv.Anno + 1).ToString + "-" + (cnv.Anno + 2).ToString
                    Else
                        cursoActual = (cnv.Anno).ToString + "-" + (cnv.Anno + 1).ToString
                    End If

                    If a.alumnosclases.Any(Function(X) X.FechaBaja Is Nothing And X.ComoRefuerzo = False And (X.clases.cursos.CursoAcademico = cursoActual Or X.clases.cursos.CursoAcademico = cAnnoActual)) Then
                        ' Among matching active, non-reinforcement classes, the one whose course
                        ' has the latest FechaFin supplies the description; no match gives an
                        ' empty cell.
                        e.Value = (From X In a.alumnosclases Where X.FechaBaja Is Nothing And X.ComoRefuerzo = False And (X.clases.cursos.CursoAcademico = cursoActual Or X.clases.cursos.CursoAcademico = cAnnoActual)).OrderBy(Function(aa) aa.clases.cursos.FechaFin).Last.clases.Descripcion
                    Else
                        e.Value = ""
                    End If

            End Select
        End If

    End Sub

    ''' <summary>
    ''' Handles link clicks in grid cells. The pupil name opens the pupil screen, the last-class
    ''' column opens that class, and "editar" opens the focused file record.
    ''' </summary>
    Private Sub ApCablin_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles apCL.Enlazar
        Dim fieldname = Celda.Column.FieldName

        Select Case fieldname.ToLower

            Case "alumnos.nombrecompletomayusculas"

                Dim M = CType(Celda.RowData.Row, matriculas)
                Dim ucA = New ucAlumno
                ' The cast assumes the hosting window is a dxwInicio, whose grupodoc receives the
                ' new tab.
                Dim w = CType(Window.GetWindow(Me), dxwInicio)
                AbrirUcCL(ucA, w.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, M.idAlumno, True)

            Case "ultimaclase.descripciondetallada"

                Dim M = CType(Celda.RowData.Row, matriculas)
                If M.UltimaClase IsNot Nothing Then
                    Dim ucC = New ucClase
                    Dim w = CType(Window.GetWindow(Me), dxwInicio)
                    AbrirUcCL(ucC, w.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, M.UltimaClase.idClase, True)
                End If
            Case "editar"
                ' On the new-item row the object is fetched by its special handle before
                ' committing. On other rows the commit runs first and the focused row is read
                ' afterwards.
                If gcExpediente.View.FocusedRowHandle = DataControlBase.NewItemRowHandle Then
                    exp = CType(gcExpediente.GetRow(DataControlBase.NewItemRowHandle), expedientesconvocatorias)
                    gcExpediente.View.CommitEditing(True, False)
                Else
                    gcExpediente.View.CommitEditing(True, False)
                    exp = CType(gcExpediente.GetFocusedRow, expedientesconvocatorias)
                End If
                ' The built-in editor opens when the name is empty or ends in .docx, .odt or .doc.
                ' Any other extension asks whether to open the file externally instead.
                If Not (exp.NombreFichero.NothingAVacio <> "" AndAlso Not exp.NombreFichero.NothingAVacio.ToLower.EndsWith(".docx")) OrElse
                             exp.NombreFichero.NothingAVacio.ToLower.EndsWith(".odt") Or
                             exp.NombreFichero.NothingAVacio.ToLower.EndsWith(".doc") Then

                    Dim Us As DevExpress.XtraRichEdit.DocumentFormat
                    Dim form As dxwEditor
                    ' Without stored bytes the editor starts empty, and Guardar receives the new
                    ' document.
                    If exp.Fichero Is Nothing Then
                        form = New dxwEditor(Nothing, AddressOf Guardar, Nothing, False)
                    Else
                        ' The same format is used for loading and saving and comes from the
                        ' extension. An extension matching no case leaves Us at its default value.
                        Select Case IO.Path.GetExtension(exp.NombreFichero.ToLower)
                            Case ".docx"
                                Us = DevExpress.XtraRichEdit.DocumentFormat.OpenXml
                            Case ".doc"
                                Us = DevExpress.XtraRichEdit.DocumentFormat.Doc
                            Case ".odt"
                                Us = DevExpress.XtraRichEdit.DocumentFormat.OpenDocument
                        End Select

                        form = New dxwEditor(New IO.MemoryStream(exp.Fichero), Us, Us, AddressOf Guardar, Nothing, False)
                    End If

                    form.ShowDialog()
                Else
                    Dim r = DevExpress.Xpf.Core.DXMessageBox.Show("El fichero no es un documento word. ¿Desea intentar abrirlo en un editor externo? (Los cambios realizados en él no se guardarán en la B.D.)", "Atención", MessageBoxButton.YesNo)
                    If r = MessageBoxResult.Yes Then
                        ' Reuses the viewer handler, which reads the focused row again by itself.
                        VerDocumentoexpediente(Nothing, Nothing)
                    End If

                End If
        End Select

    End Sub
    ''' <summary>
    ''' Hands the stored bytes and name to IniciaFichero only when the record, its name and its
    ''' bytes all exist. Changes made outside are not written back, and any exception is shown as a
    ''' message.
    ''' </summary>
    Private Sub VerDocumentoexpediente(sender As Object, e As RoutedEventArgs)

        Try

            If gcExpediente.View.FocusedRowHandle = DataControlBase.NewItemRowHandle Then
                exp = CType(gcExpediente.GetRow(DataControlBase.NewItemRowHandle), expedientesconvocatorias)
                gcExpediente.View.CommitEditing(True, False)
            Else
                gcExpediente.View.CommitEditing(True, False)
                exp = CType(gcExpediente.GetFocusedRow, expedientesconvocatorias)
            End If

            If exp IsNot Nothing AndAlso exp.NombreFichero IsNot Nothing AndAlso exp.Fichero IsNot Nothing Then
                IniciaFichero(exp.Fichero, exp.NombreFichero)
            End If

        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub

    ''' <summary>
    ''' Replaces the focused file record's content with a file picked from disk. Only the file name,
    ''' not the full path, is stored. The row is then refreshed so the grid shows it.
    ''' </summary>
    Private Sub Examinarexpediente(sender As Object, e As RoutedEventArgs) Handles btFicheroExpediente.DefaultButtonClick
        Try
            If gcExpediente.View.FocusedRowHandle = DataControlBase.NewItemRowHandle Then
                exp = CType(gcExpediente.GetRow(DataControlBase.NewItemRowHandle), expedientesconvocatorias)
                gcExpediente.View.CommitEditing(True, False)
            Else
                gcExpediente.View.CommitEditing(True, False)
                exp = CType(gcExpediente.GetFocusedRow, expedientesconvocatorias)
            End If
            Dim openFileDialog1 = New Microsoft.Win32.OpenFileDialog()

            If exp IsNot Nothing AndAlso openFileDialog1.ShowDialog() Then

                Dim ms As Byte() = File.ReadAllBytes(openFileDialog1.FileName)

                exp.NombreFichero = Path.GetFileName(openFileDialog1.FileName)
                exp.Fichero = ms
                gcExpediente.View.CommitEditing()
                gcExpediente.RefreshRow(gcExpediente.View.FocusedRowHandle)
            End If
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención")

        End Try
    End Sub


    ''' <summary>
    ''' Stores the chosen path in the attachment box, which btEnviarCorreos_Click passes to the mail
    ''' send.
    ''' </summary>
    Private Sub RutaDocumentoAdjunto_DefaultButtonClick(sender As Object, e As RoutedEventArgs) Handles RutaDocumentoAdjunto.DefaultButtonClick
        Dim openFileDialog1 As New Microsoft.Win32.OpenFileDialog
        openFileDialog1.CheckPathExists = True
        openFileDialog1.Filter = "Todos los archivos|*.*"
        If openFileDialog1.ShowDialog() Then
            RutaDocumentoAdjunto.EditValue = openFileDialog1.FileName
        End If
    End Sub

    ''' <summary>
    ''' Changing the level copies that level's PrecioTrinity into the enrolment; clearing it keeps
    ''' the old price. Level and exam-part changes refresh the totals, and any cell edit rebuilds
    ''' the statistics grid.
    ''' </summary>
    Private Sub tvAlumnos_CellValueChanged(sender As Object, e As DevExpress.Xpf.Grid.CellValueChangedEventArgs)

        Dim M As matriculas = CType(e.Row, matriculas)
        Select Case CType(e.Column, GridColumnBase).FieldName.ToLower
            Case "idniveltrinity"
                If M.idNivelTrinity.HasValue Then
                    M.PrecioTrinity = (From x In bd.nivelestrinity
                                                              Where x.idNivel = M.idNivelTrinity).First.PrecioTrinity
                End If
                CalculaTotales()
            Case "realizaexamenescrito", "realizaexamenoral"
                CalculaTotales()

        End Select

        gcEstadisticas.ItemsSource = CType(apCL.DataContext, convocatoriastrinity).Resultados(bd)

    End Sub

    ''' <summary>
    ''' The pupil count excludes enrolments with a leave date. The three amount totals include every
    ''' enrolment that sits at least one part, whether or not it has a leave date.
    ''' </summary>
    Private Sub CalculaTotales()
        Dim cnv As convocatoriastrinity = CType(Me.apCL.DataContext, convocatoriastrinity)
        '#ZONA totales
        '=======================================================================
        teTotalAlumnos.EditValue = cnv.matriculas.Where(Function(x) Not x.FechaBaja.HasValue And (x.RealizaExamenEscrito Or x.RealizaExamenOral)).Count
        teTotalTrinity.EditValue = cnv.matriculas.Where(Function(x) (x.RealizaExamenEscrito Or x.RealizaExamenOral)).Sum(Function(m) m.PrecioTrinity)
        teTotalFacturado.EditValue = cnv.matriculas.Where(Function(x) (x.RealizaExamenEscrito Or x.RealizaExamenOral)).Sum(Function(m) m.ImporteFacturado)
        teTotalPendiente.EditValue = cnv.matriculas.Where(Function(x) (x.RealizaExamenEscrito Or x.RealizaExamenOral)).Sum(Function(m) m.ImportePendiente)
        '========================================================================
    End Sub

    ''' <summary>
    ''' New file records start dated now; Guardar overwrites Fecha whenever content is saved from
    ''' the editor.
    ''' </summary>
    Private Sub tvExpediente_InitNewRow(sender As Object, e As InitNewRowEventArgs) Handles tvExpediente.InitNewRow
        gcExpediente.SetCellValue(e.RowHandle, "Fecha", Now)
    End Sub


End Class
