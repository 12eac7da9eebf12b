' Lists students in a grid of extended student rows and runs bulk actions on them: invoices for
' the current class books, a birthday list, a vCard export, transport messages, mass e-mail and
' messages, and template printing. The host supplies the data context through ObtieneContexto and
' the ApLineas container through EstableceApLin. EstableceDataContext then switches loading on,
' and from that point every filter control reloads the grid through ObtieneAlumnos. Actions take
' their rows from ObtieneDataSource, which maps the ticked or visible grid rows back to alumnos
' entities in the shared bd context. Edits made in the grid's editable columns stay on the tracked
' view rows until the added Save button copies them onto alumnos and matriculas.
Imports tsWPF
Imports tsl5.Extensiones
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.LayoutControl
Imports System.Data.Objects
Imports System.Data.Objects.SqlClient
Imports System.Windows
Imports DevExpress.XtraReports.UI
Imports System.IO
Imports GarlaVan.CombinacionCorrespondencia
Imports tsWPF.Enumeraciones
Imports DevExpress.XtraPrinting
Imports System.Windows.Media.Imaging
Imports DevExpress.Mvvm.Native
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Scheduler
Imports System.Linq.Expressions
Imports bdGarlaVan

''' <summary>
''' Implements IApLineas, so the host grid container drives this control through the interface
''' members and raises the events handled below.
''' </summary>
Public Class ucAlumnos
    Implements tsWPF.IApLineas

    ''' <summary>
    ''' Gate for ObtieneAlumnos, which returns Nothing while this is False. Filter change handlers
    ''' that fire before EstableceDataContext has run therefore do not query.
    ''' </summary>
    Dim DatosEstablecidos As Boolean = False
    ''' <summary>
    ''' Context shared by every query, invoice, print and save in this control. It is created in
    ''' ObtieneContexto, and the grid rows loaded into it are the tracked entities that
    ''' Guardar_ItemClick later inspects.
    ''' </summary>
    Dim bd As calnoriaEntities

    ''' <summary>
    ''' Declared WithEvents, so the Handles clauses on Cargado, EjecutarAccion, Enlazar and
    ''' ImprimirPlantilla only take effect once EstableceApLin assigns it.
    ''' </summary>
    Private WithEvents ApLineas As tsWPF.ApLineas

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Caption reported to the host container.
    ''' </summary>
    Public ReadOnly Property Titulo As String Implements tsWPF.IApLineas.Titulo
        Get
            Return "Alumnos"
        End Get
    End Property

    ''' <summary>
    ''' Runs once the container has loaded. It hides the message and e-mail tabs when the user lacks
    ''' the "Otros" permission for them, adds a Save button, and opens the extended-row columns for
    ''' editing.
    ''' </summary>
    Private Sub ApLineas_Cargado() Handles ApLineas.Cargado

        ' Checked against bd and the user id held by ApLineas.dsc, so ObtieneContexto must already
        ' have created bd.
        If Not Comun.ObtienePermisos(bd, "ENVIOS.MENSAJES", ApLineas.dsc.idUsuario).Otros Then
            tcPestañas.HideTabItem(tiEnviosMensaje, True)
        End If

        If Not Comun.ObtienePermisos(bd, "ENVIOS.CORREOS", ApLineas.dsc.idUsuario).Otros Then
            tcPestañas.HideTabItem(tiEnviosCorreos, True)
        End If

        ' The button is created in code rather than in XAML because the bar it goes on belongs to
        ' the host container.
        Dim Guardar As New BarButtonItem With {
            .Name = "btGuardar",
            .Glyph = New BitmapImage(New Uri("pack://application:,,,/DevExpress.Images.v22.1;component/GrayScaleImages/Save/Save_16x16.png")),
            .Hint = "Guardar",
            .IsEnabled = True
        }
        ' The item must be registered in the bar manager's Items before a link can refer to it by
        ' BarItemName.
        ApLineas.ContenedorL.BarraBotones.Items.Add(Guardar)

        Dim ilGuardar = New BarButtonItemLink With {
            .Name = "ilGuardar",
            .BarItemName = Guardar.Name
        }
        ' Inserted at index 0 of the first bar, so Save appears ahead of the container's own
        ' buttons.
        ApLineas.ContenedorL.BarraBotones.Bars(0).ItemLinks.Insert(0, ilGuardar)
        ' Wired by AddHandler because the button does not exist at design time and cannot use a
        ' Handles clause.
        AddHandler Guardar.ItemClick, AddressOf Guardar_ItemClick

        '-VF_AlumnosExtendidos----------------------------
        'Clase
        gcCodigo.AllowEditing = DevExpress.Utils.DefaultBoolean.True
        ' AllowEditing and ReadOnly are both set for each column because either one alone leaves
        ' the cell locked. Only the columns listed here accept input, and they are exactly the
        ' fields that Guardar_ItemClick copies back to the base tables.
        gcCodigo.ReadOnly = False
        'Curso academico 
        gcCodigo2.AllowEditing = DevExpress.Utils.DefaultBoolean.True
        gcCodigo2.ReadOnly = False

        'Observaciones
        gcObservaciones.AllowEditing = DevExpress.Utils.DefaultBoolean.True
        gcObservaciones.ReadOnly = False

        'HorarioNoDisponible
        gcHorarioNoDisponible.AllowEditing = DevExpress.Utils.DefaultBoolean.True
        gcHorarioNoDisponible.ReadOnly = False

        'Parcial1
        gcCalColT1.AllowEditing = DevExpress.Utils.DefaultBoolean.True
        gcCalColT1.ReadOnly = False

        'Parcial2
        gcCalColT2.AllowEditing = DevExpress.Utils.DefaultBoolean.True
        gcCalColT2.ReadOnly = False

        'Parcial3
        gcCalColT3.AllowEditing = DevExpress.Utils.DefaultBoolean.True
        gcCalColT3.ReadOnly = False

        'Profesión Madre
        gcProfesionMadre.AllowEditing = DevExpress.Utils.DefaultBoolean.True
        gcProfesionMadre.ReadOnly = False

        'Profesión Padre
        gcProfesionPadre.AllowEditing = DevExpress.Utils.DefaultBoolean.True
        gcProfesionPadre.ReadOnly = False

    End Sub

    ''' <summary>
    ''' idAccion comes from the action combo filled in EstableceDataContext. The numbers 1 to 5 here
    ''' must match the ids given there. Any other id does nothing.
    ''' </summary>
    Private Sub ApLineas_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer) Handles ApLineas.EjecutarAccion
        Select Case idAccion
            Case 1 : GeneraFacturaUltimoLibroTexto()
            Case 2 : GeneraFacturaUltimoLibroLectura()
            Case 3 : GeneraListadoCumpleaños()
            Case 4 : GeneraFicheroVcard()
            Case 5 : GeneraSMSTransportes()
        End Select
    End Sub


    ''' <summary>
    ''' Builds one transport notice per selected student who has an active class with at least one
    ''' pickup or drop-off transport, then hands the whole batch to Comun.EnviaMensaje. Errors,
    ''' including those raised by ObtieneDataSource or by a missing transport row, end the run with
    ''' a message box.
    ''' </summary>
    Private Sub GeneraSMSTransportes()
        Try
            ' Students without a birth date are dropped before the transport check. Only each
            ' student's current enrolment is kept, because the class rows hang off it.
            Dim alumnos = ObtieneDataSource.
                             Where(Function(x) x.FechaNacimiento IsNot Nothing).ToList.
                             Where(Function(x) x.MatriculaActual.RequiereTransporte).
                             Select(Function(x) x.MatriculaActual).ToList

            ' Each entry pairs a student with its finished text.
            Dim alumnosMensaje As New List(Of AlumnosMensajes)
            For Each m In alumnos

                ' Not binds to the whole IsNot test, so this matches class rows with no FechaBaja
                ' (still active) that have any weekday transport id set. Students with no such row
                ' are skipped silently.
                If m.alumnosclases.Any(Function(x) Not x.FechaBaja IsNot Nothing AndAlso (x.idTransporteEntregaLunes IsNot Nothing Or
                                                x.idTransporteEntregaMartes IsNot Nothing Or
                                                x.idTransporteEntregaMiercoles IsNot Nothing Or
                                                x.idTransporteEntregaJueves IsNot Nothing Or
                                                x.idTransporteEntregaViernes IsNot Nothing Or
                                                x.idTransporteRecogidaLunes IsNot Nothing Or
                                                x.idTransporteRecogidaMartes IsNot Nothing Or
                                                x.idTransporteRecogidaMiercoles IsNot Nothing Or
                                                x.idTransporteRecogidaJueves IsNot Nothing Or
                                                x.idTransporteRecogidaViernes IsNot Nothing)) Then
                    ' Uses the first matching active class row. Any further transport classes of
                    ' the same student are ignored.
                    Dim ac = m.alumnosclases.First(Function(x) Not x.FechaBaja IsNot Nothing AndAlso (x.idTransporteEntregaLunes IsNot Nothing Or
                                        x.idTransporteEntregaMartes IsNot Nothing Or
                                        x.idTransporteEntregaMiercoles IsNot Nothing Or
                                        x.idTransporteEntregaJueves IsNot Nothing Or
                                        x.idTransporteEntregaViernes IsNot Nothing Or
                                        x.idTransporteRecogidaLunes IsNot Nothing Or
                                        x.idTransporteRecogidaMartes IsNot Nothing Or
                                        x.idTransporteRecogidaMiercoles IsNot Nothing Or
                                        x.idTransporteRecogidaJueves IsNot Nothing Or
                                        x.idTransporteRecogidaViernes IsNot Nothing))
                    ' Loads all transport rows so the hour for each id can be looked up in memory.
                    ' First throws if an id has no row, and the outer Catch then reports it.
                    Dim transportes = bd.transportes.ToList
                    ' Builds a compact weekday list that writes an hour only when the hour
                    ' changes. For example, Mon 08:00, Tue 08:00, Wed 09:00 and no Friday gives
                    ' "Recogida: Lun Mar 08:00 Mie 09:00". hRecogida always holds the hour of the
                    ' run still open.
                    Dim Recogida As String = ""
                    Dim hRecogida As TimeSpan
                    ' The nullable id in a Boolean test counts as set only when it has a non-zero
                    ' value.
                    If ac.idTransporteRecogidaLunes Then
                        Recogida = "Recogida: Lun"
                        hRecogida = transportes.First(Function(x) x.idTransporte = ac.idTransporteRecogidaLunes).Hora
                    End If

                    If ac.idTransporteRecogidaMartes Then
                        Dim t = transportes.First(Function(x) x.idTransporte = ac.idTransporteRecogidaMartes)
                        If Recogida = "" Then
                            If Recogida = "" Then
                                Recogida = "Recogida: Mar"
                            End If
                            hRecogida = t.Hora
                        Else
                            ' Same hour as the open run, so only the day name is appended and the
                            ' hour is written later.
                            If hRecogida = t.Hora Then
                                Recogida &= " Mar"
                            Else
                                ' The "HH" format is a 24-hour clock, so a 15:30 transport is
                                ' written as 15:30.
                                Recogida = Recogida & " " & Date.Today.AddTicks(hRecogida.Ticks).ToString("HH:mm") & " Mar"
                                ' Starts a new run with this day's hour. The previous run's hour
                                ' was just written.
                                hRecogida = t.Hora
                            End If
                        End If
                    End If

                    If ac.idTransporteRecogidaMiercoles Then
                        Dim t = transportes.First(Function(x) x.idTransporte = ac.idTransporteRecogidaMiercoles)
                        If Recogida = "" Then
                            If Recogida = "" Then
                                Recogida = "Recogida: Mie"
                            End If
                            hRecogida = t.Hora
                        Else
                            If hRecogida = t.Hora Then
                                Recogida &= " Mie"
                            Else

                                Recogida = Recogida & " " & Date.Today.AddTicks(hRecogida.Ticks).ToString("HH:mm") & " Mie"
                                hRecogida = t.Hora
                            End If
                        End If
                    End If

                    If ac.idTransporteRecogidaJueves Then
                        Dim t = transportes.First(Function(x) x.idTransporte = ac.idTransporteRecogidaJueves)
                        If Recogida = "" Then
                            If Recogida = "" Then
                                Recogida = "Recogida: Jue"
                            End If
                            hRecogida = t.Hora
                        Else
                            If hRecogida = t.Hora Then
                                Recogida &= " Jue"
                            Else
                                Recogida = Recogida & " " & Date.Today.AddTicks(hRecogida.Ticks).ToString("HH:mm") & " Jue"
                                hRecogida = t.Hora
                            End If
                        End If
                    End If

                    ' Friday closes the list. Every Friday branch writes the final hour itself,
                    ' and the Else below writes it when Friday has no transport, so the last run
                    ' is always followed by its hour.
                    If ac.idTransporteRecogidaViernes Then
                        Dim t = transportes.First(Function(x) x.idTransporte = ac.idTransporteRecogidaViernes)
                        If Recogida = "" Then
                            hRecogida = t.Hora
                            ' Friday only: gives "Recogida: Vie HH:mm".
                            If Recogida = "" Then Recogida = "Recogida: Vie " & Date.Today.AddTicks(hRecogida.Ticks).ToString("HH:mm")
                        Else
                            If hRecogida = t.Hora Then
                                Recogida = Recogida & " Vie " & Date.Today.AddTicks(hRecogida.Ticks).ToString("HH:mm")
                            Else
                                ' The hour changes on Friday: the hour of the open run is written,
                                ' then " Vie" and Friday's own hour.
                                Recogida = Recogida & " " & Date.Today.AddTicks(hRecogida.Ticks).ToString("HH:mm") & " Vie"
                                hRecogida = t.Hora
                                Recogida &= " " & Date.Today.AddTicks(hRecogida.Ticks).ToString("HH:mm")
                            End If
                        End If
                    Else
                        ' With no pickup days at all, Recogida stays empty and no hour is
                        ' appended.
                        If Recogida <> "" Then
                            Recogida &= " " & Date.Today.AddTicks(hRecogida.Ticks).ToString("HH:mm")
                        End If
                    End If

                    ' Same run-length scheme as the pickup text, applied to the drop-off transport
                    ' ids.
                    Dim Entrega As String = ""
                    Dim hEntrega As TimeSpan
                    If ac.idTransporteEntregaLunes Then
                        Entrega = "Entrega: Lun"
                        hEntrega = transportes.First(Function(x) x.idTransporte = ac.idTransporteEntregaLunes).Hora
                    End If

                    If ac.idTransporteEntregaMartes Then
                        Dim t = transportes.First(Function(x) x.idTransporte = ac.idTransporteEntregaMartes)
                        If Entrega = "" Then
                            If Entrega = "" Then
                                Entrega = "Entrega: Mar"
                            End If
                            hEntrega = t.Hora
                        Else
                            If hEntrega = t.Hora Then
                                Entrega &= " Mar"
                            Else
                                Entrega = Entrega & " " & Date.Today.AddTicks(hEntrega.Ticks).ToString("HH:mm") & " Mar"
                                hEntrega = t.Hora
                            End If
                        End If
                    End If

                    If ac.idTransporteEntregaMiercoles Then
                        Dim t = transportes.First(Function(x) x.idTransporte = ac.idTransporteEntregaMiercoles)
                        If Entrega = "" Then
                            If Entrega = "" Then
                                Entrega = "Entrega: Mie"
                            End If
                            hEntrega = t.Hora
                        Else
                            If hEntrega = t.Hora Then
                                Entrega &= " Mie"
                            Else
                                Entrega = Entrega & " " & Date.Today.AddTicks(hEntrega.Ticks).ToString("HH:mm") & " Mie"
                                hEntrega = t.Hora
                            End If
                        End If
                    End If

                    If ac.idTransporteEntregaJueves Then
                        Dim t = transportes.First(Function(x) x.idTransporte = ac.idTransporteEntregaJueves)
                        If Entrega = "" Then
                            If Entrega = "" Then
                                Entrega = "Entrega: Jue"
                            End If
                            hEntrega = t.Hora
                        Else
                            If hEntrega = t.Hora Then
                                Entrega &= " Jue"
                            Else
                                Entrega = Entrega & " " & Date.Today.AddTicks(hEntrega.Ticks).ToString("HH:mm") & " Jue"
                                hEntrega = t.Hora
                            End If
                        End If
                    End If

                    If ac.idTransporteEntregaViernes Then
                        Dim t = transportes.First(Function(x) x.idTransporte = ac.idTransporteEntregaViernes)
                        If Entrega = "" Then
                            hEntrega = t.Hora
                            If Entrega = "" Then Entrega = "Entrega: Vie " & Date.Today.AddTicks(hEntrega.Ticks).ToString("HH:mm")
                        Else
                            If hEntrega = t.Hora Then
                                Entrega = Entrega & " Vie " & Date.Today.AddTicks(hEntrega.Ticks).ToString("HH:mm")
                            Else
                                Entrega = Entrega & " " & Date.Today.AddTicks(hEntrega.Ticks).ToString("HH:mm") & " Vie"
                                hEntrega = t.Hora
                                Entrega &= " " & Date.Today.AddTicks(hEntrega.Ticks).ToString("HH:mm")
                            End If
                        End If
                    Else
                        ' Closes the last drop-off run with its hour, as on the pickup side.
                        If Entrega <> "" Then
                            Entrega &= " " & Date.Today.AddTicks(hEntrega.Ticks).ToString("HH:mm")
                        End If
                    End If

                    Dim mensaje As String = ""

                    ' A space separates the two parts only when both exist. With only one, the
                    ' prefix is followed directly by that part.
                    If Recogida <> "" And Entrega <> "" Then
                        ' The $Nombre$ token is kept literally in the text given to
                        ' Comun.EnviaMensaje.
                        mensaje = "Inf. Transportes Academia Ejemplo para $Nombre$ :" & Recogida & " " & Entrega
                    Else
                        mensaje = "Inf. Transportes Academia Ejemplo para $Nombre$ :" & Recogida & Entrega
                    End If

                    alumnosMensaje.Add(New AlumnosMensajes With {
                               .alumno = m.alumnos,
                               .Mensaje = mensaje
                               })
                End If
            Next
            ' An empty batch is never sent. The user is told instead.
            If alumnosMensaje.Count > 0 Then
                Comun.EnviaMensaje(bd, alumnosMensaje, "ALUMNOS", Nothing, True)
            Else
                DXMessageBox.Show("No hay alumnos con transportes asignados en los seleccionados", "Atención")
            End If
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' With Defecto set, the clicked row's student opens. Otherwise the clicked column
    ''' decides what opens.
    ''' </summary>
    Private Sub ApLineas_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
        ' Defecto opens the row's student. Otherwise the lower-cased field name of the clicked
        ' column picks the link.
        If Defecto Then
            Dim idAlumno As Integer = Celda.RowData.Row.idAlumno
            Comun.AbrirUcCL(New ucAlumno,
                            CType(Window.GetWindow(Me), dxwInicio).grupodoc,
                            Nothing,
                            ApLineas.dcfg,
                            ApLineas.dcn,
                            0,
                            ApLineas.dsc,
                            ApLineas.OtrosParametros,
                            idAlumno, True)

        Else
            Select Case Celda.Column.FieldName.ToLower
                Case "email1", "email2", "emailalumno"
                    ' Opens the default mail handler with the cell value. Any failure to start it
                    ' is ignored, so a click on an empty or bad address does nothing visible.
                    Dim mailAddr = "mailto:" & Convert.ToString(Celda.Value)
                    Try
                        System.Diagnostics.Process.Start(mailAddr)
                    Catch
                    End Try

                Case "nombrecompleto"

                    ' Opens the same student form as the default link, inside the main window's
                    ' document group.
                    Dim ri = Celda.RowData.Row
                    Comun.AbrirUcCL(New ucAlumno,
                            CType(Window.GetWindow(Me), dxwInicio).grupodoc,
                             Nothing,
                            ApLineas.dcfg,
                            ApLineas.dcn,
                            0,
                            ApLineas.dsc,
                            ApLineas.OtrosParametros,
                             ri.idAlumno, True)

                Case "descripcionclase"

                    Dim ri As vf_alumnosextendidos = Celda.RowData.Row

                    ' Opens the current class only when the row has one. Clicks on rows without a
                    ' class do nothing.
                    If ri.idClaseActual IsNot Nothing Then
                        Comun.AbrirUcCL(New ucClase,
                               CType(Window.GetWindow(Me), dxwInicio).grupodoc,
                                Nothing,
                               ApLineas.dcfg,
                               ApLineas.dcn,
                               0,
                               ApLineas.dsc,
                               ApLineas.OtrosParametros,
                                ri.idClaseActual.Value, True)

                    End If
                Case "claseanterior"
                    Dim ri As vf_alumnosextendidos = Celda.RowData.Row
                    ' The nullable id in a Boolean test is True only for a non-zero value, so rows
                    ' without a previous class open nothing.
                    If ri.idClaseAnterior Then

                        Comun.AbrirUcCL(New ucClase,
                               CType(Window.GetWindow(Me), dxwInicio).grupodoc,
                                Nothing,
                               ApLineas.dcfg,
                               ApLineas.dcn,
                               0,
                               ApLineas.dsc,
                               ApLineas.OtrosParametros,
                                ri.idClaseAnterior.Value, True)
                    End If

            End Select
        End If

    End Sub

    ''' <summary>
    ''' Called by the host to bind data. The flag must be set before ObtieneAlumnos, which returns
    ''' Nothing while it is False.
    ''' </summary>
    Sub EstableceDataContext(ByRef DataContext As Object, Optional ByVal BackGround As Boolean = False) Implements tsWPF.IApLineas.EstableceDataContext
        DatosEstablecidos = True
        DataContext = ObtieneAlumnos()
        ' A background refresh reloads the data only and leaves the action combo and its current
        ' choice alone.
        If Not BackGround Then
            Dim lista As New List(Of Accion)
            ' The ids here are the keys that ApLineas_EjecutarAccion switches on. Changing one
            ' means changing both.
            lista.Add(New Accion With {.idAccion = 1, .Descripcion = "GENERAR FACTURA LIBRO DE TEXTO ACTUAL"})
            lista.Add(New Accion With {.idAccion = 2, .Descripcion = "GENERAR FACTURA LIBRO DE LECTURA ACTUAL"})
            lista.Add(New Accion With {.idAccion = 3, .Descripcion = "LISTADO DE CUMPLEAÑOS"})
            lista.Add(New Accion With {.idAccion = 4, .Descripcion = "EXPORTAR A FORMATO VCF"})
            lista.Add(New Accion With {.idAccion = 5, .Descripcion = "ENVIO DE MENSAJES DE TRANSPORTE"})

            ApLineas.ContenedorL.cbAcciones.ItemsSource = lista

            ' Preselects the first action, invoicing the current textbook.
            ApLineas.ContenedorL.beAcciones.EditValue = lista.First.idAccion

        End If

    End Sub

    ''' <summary>
    ''' Builds the grid query from the filter controls, runs it, and shows the result in gc, which
    ''' ObtieneDataSource later reads. It also reloads the print templates. It returns Nothing
    ''' before loading is enabled or after any error, which is shown in a message box.
    ''' </summary>
    Private Function ObtieneAlumnos() As List(Of vf_alumnosextendidos)
        Try
            If DatosEstablecidos Then
                ' Read once at the start, so every filter below uses one consistent set of bounds.
                ' An empty editor gives Nothing and skips its filter.
                Dim fechaAltaInicial As Date? = teFechaAltaInicial.EditValue
                Dim fechaAltaFinal As Date? = teFechaAltaFinal.EditValue
                Dim fechaBajaInicial As Date? = teFechaBajaInicial.EditValue
                Dim fechaBajaFinal As Date? = teFechaBajaFinal.EditValue

                Dim ListaAlumnos As IQueryable(Of vf_alumnosextendidos)

                ' SIN_FILTRO sees every student and sorts by name. FILTRAR_POR_CENTRO_ACADEMICO
                ' restricts rows to the centres listed in Comun.idCentros and adds no ordering.
                ' Any other mode throws, and the message is shown by the Catch.
                Select Case Comun.TipoFiltrado
                    Case Enumeraciones.TipoFiltroProfesor.SIN_FILTRO
                        If cbIncluirBajas.IsChecked Then
                            ListaAlumnos = bd.vf_alumnosextendidos.OrderBy(Function(a) a.NombreCompleto)
                        Else
                            ListaAlumnos = bd.vf_alumnosextendidos.Where(Function(a) a.FechaBaja Is Nothing).OrderBy(Function(a) a.NombreCompleto)
                        End If

                    Case Enumeraciones.TipoFiltroProfesor.FILTRAR_POR_CENTRO_ACADEMICO

                        If cbIncluirBajas.IsChecked Then
                            ListaAlumnos =
                            bd.vf_alumnosextendidos.
                            Where(Function(a) Comun.idCentros.Contains(a.idCentroAcademico))
                        Else
                            ListaAlumnos =
                            bd.vf_alumnosextendidos.
                            Where(Function(a) a.FechaBaja Is Nothing).
                            Where(Function(a) Comun.idCentros.Contains(a.idCentroAcademico))
                        End If

                    Case Else
                        Throw New Exception("Filtro no permitido")
                End Select

                ' Without withdrawals, only recent or still running enrolments are kept: enrolled
                ' after the same day one month ago, or with a course end after it. On the 15th of
                ' a month, for example, the reference is the 15th of the previous month.
                If Not cbIncluirBajas.IsChecked Then
                    Dim fechaReferenciaAlta = Now.Date.AddMonths(-1)
                    ListaAlumnos = ListaAlumnos.
                            Where(Function(x) ((x.FechaMatricula > fechaReferenciaAlta) _
                                      OrElse (x.FechaFinCurso IsNot Nothing _
                                               AndAlso x.FechaFinCurso > fechaReferenciaAlta)))
                End If


                ' The date filters compose with AND. Bounds are inclusive, and rows whose date is
                ' null drop out once a bound on that date is set.
                If fechaAltaInicial IsNot Nothing Then
                    ListaAlumnos = ListaAlumnos.
                                   Where(Function(x) x.FechaAlta >= fechaAltaInicial)
                End If

                If fechaAltaFinal IsNot Nothing Then
                    ListaAlumnos = ListaAlumnos.
                                   Where(Function(x) x.FechaAlta <= fechaAltaFinal)
                End If

                If fechaBajaInicial IsNot Nothing Then
                    ListaAlumnos = ListaAlumnos.
                                   Where(Function(x) x.FechaBaja >= fechaBajaInicial)
                End If

                If fechaBajaFinal IsNot Nothing Then
                    ListaAlumnos = ListaAlumnos.
                                   Where(Function(x) x.FechaBaja <= fechaBajaFinal)
                End If


                ' The query runs here. Before this line nothing has been sent to the database.
                Dim lar = ListaAlumnos.ToList

                ' DataContext and ItemsSource get the same list. ObtieneDataSource reads
                ' DataContext when it resolves ticked rows, so both must stay in step.
                gc.DataContext = lar
                gc.ItemsSource = lar
                tiAlumnos.Header = "Alumnos (Total nº de Alumnos: " & lar.Count.ToString & ")"

                ' Template groups offered for this grid. ApLineas_ImprimirPlantilla branches on
                ' these same two codes.
                Dim codigos = {"GRUPLA.ALUMNOS",
                               "GRUPLA.AV-ALUMNOS"}

                Dim lp As List(Of Plantilla) = Comun.ObtienePlantillas(bd, codigos, True)

                ' With no templates, the combos keep whatever they held before.
                If lp.Count > 0 Then
                    cbPlantilla.ItemsSource = lp
                    ApLineas.ContenedorL.cbPlantillaAImprimir.ItemsSource = lp
                    ApLineas.ContenedorL.bePlantilla.EditValue = lp.First.idPlantilla
                End If
                Return lar
            End If
            Return Nothing
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Base table name reported to the host container.
    ''' </summary>
    Public ReadOnly Property NombreTablaBase As String Implements tsWPF.IApLineas.NombreTablaBase
        Get
            Return "alumnos"
        End Get

    End Property


    ''' <summary>
    ''' Opens an empty student form. A Nothing id is passed where the other links pass a student id.
    ''' </summary>
    Sub Nuevo() Implements tsWPF.IApLineas.Nuevo
        Comun.AbrirUcCL(New ucAlumno,
                        CType(Window.GetWindow(Me), dxwInicio).grupodoc,
                        Nothing,
                        ApLineas.dcfg,
                        ApLineas.dcn,
                        0,
                        ApLineas.dsc,
                        ApLineas.OtrosParametros,
                        Nothing, True)

    End Sub

    ''' <summary>
    ''' Gives the host the grid it manages.
    ''' </summary>
    Public Function ObtieneRejilla() As tsWPF.tsGridControl Implements tsWPF.IApLineas.ObtieneRejilla
        Return gc
    End Function


    Public Sub EstableceApLin(ApLin As tsWPF.ApLineas) Implements tsWPF.IApLineas.EstableceApLin
        ApLineas = ApLin
    End Sub

    ''' <summary>
    ''' Creates a fresh context on the first database of the connection data and keeps it in bd.
    ''' Every other member that queries bd depends on this having run.
    ''' </summary>
    Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements tsWPF.IApLineas.ObtieneContexto
        bd = bdGarlaVan.Utilidades.NuevaConexion(dcn.BasesDatos(0), True, False)
        Return bd
    End Function

    ''' <summary>
    ''' Permissions for this list screen, read through the same bd context.
    ''' </summary>
    Function ObtienePermisos() As Permisos Implements tsWPF.IApLineas.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.ALUMNOS", ApLineas.dsc.idUsuario)
    End Function

    ''' <summary>
    ''' Unlocks the withdrawal date range and reloads with withdrawn students included.
    ''' </summary>
    Private Sub cbIncluirBajas_Checked(sender As Object, e As RoutedEventArgs)
        teFechaBajaInicial.IsReadOnly = False
        teFechaBajaFinal.IsReadOnly = False
        ObtieneAlumnos()
    End Sub

    Private Sub cbIncluirBajas_Unchecked(sender As Object, e As RoutedEventArgs)
        ' Clearing the editors fires their EditValueChanged handlers, and each of those reloads
        ' too, so unchecking can query several times. The final reload sees empty bounds.
        teFechaBajaInicial.EditValue = Nothing
        teFechaBajaFinal.EditValue = Nothing
        teFechaBajaInicial.IsReadOnly = True
        teFechaBajaFinal.IsReadOnly = True

        ObtieneAlumnos()
    End Sub

    ''' <summary>
    ''' Key field the host uses to identify rows, for example in the selection set that
    ''' ObtieneDataSource queries.
    ''' </summary>
    Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return "idAlumno"
    End Function

    ''' <summary>
    ''' Lists students with a birth date, ordered by month and day so the list runs through the
    ''' calendar year regardless of birth year.
    ''' </summary>
    Private Sub GeneraListadoCumpleaños()
        Dim alumnos As List(Of alumnos) = ObtieneDataSource()

        Dim ln As List(Of alumnos) = alumnos.
                Where(Function(x) x.FechaNacimiento IsNot Nothing).ToList

        ' Birthday is a sortable MMDD key. A birth on 3 July, for example, gives "0703". Clase is
        ' empty for students without a current class.
        Dim ln2 = ln.Select(Function(a) New With {.NombreCompleto = a.NombreCompleto,
                                                  .Clase = If(a.ClaseActual Is Nothing, "", a.ClaseActual.Descripcion),
                                                  .FechaNacimiento = a.FechaNacimiento,
                                                  .Birthday = a.FechaNacimiento.Value.Month.ToString.PadLeft(2, "0"c) & a.FechaNacimiento.Value.Day.ToString.PadLeft(2, "0"c)
                                                 })

        Dim ln3 = ln2.OrderBy(Function(a) a.Birthday).ToList

        Informes.ListadoGenerico(Me, "Cumpleaños", ln3)
    End Sub

    ''' <summary>
    ''' Writes one vCard 3.0 entry for each selected student with a usable mobile number into a file
    ''' chosen by the user. Cancelling the dialog writes nothing.
    ''' </summary>
    Private Sub GeneraFicheroVcard()
        Dim alumnos As List(Of alumnos) = ObtieneDataSource()

        Dim dlg = New Microsoft.Win32.SaveFileDialog() With {
            .FileName = "Alumnos " & Now.Date.ToString("yyyy-MM-dd") & ".vcf"
        }
        Dim res = dlg.ShowDialog()
        Dim L As StreamWriter

        If res Then
            L = Nothing
            L = File.CreateText(dlg.FileName)

            For Each alumno As alumnos In alumnos
                Dim tlf As String = ""
                ' A number qualifies when it has exactly 9 characters and starts with 6 or 7.
                ' Tlf1, Tlf2 and Tlf3 are tried in that order, and the first that qualifies wins.
                If (alumno.Tlf1.NothingAVacio.StartsWith("6") Or
                                 alumno.Tlf1.NothingAVacio.StartsWith("7")) AndAlso alumno.Tlf1.Length = 9 Then
                    tlf = alumno.Tlf1
                End If

                If tlf = "" And (alumno.Tlf2.NothingAVacio.StartsWith("6") Or
                                 alumno.Tlf2.NothingAVacio.StartsWith("7")) AndAlso alumno.Tlf2.Length = 9 Then
                    tlf = alumno.Tlf2
                End If

                If tlf = "" And (alumno.Tlf3.NothingAVacio.StartsWith("6") Or
                                 alumno.Tlf3.NothingAVacio.StartsWith("7")) AndAlso alumno.Tlf3.Length = 9 Then
                    tlf = alumno.Tlf3
                End If

                ' Students with no qualifying number get no card at all, even if they have an
                ' e-mail.
                If tlf <> "" Then

                    L.WriteLine("BEGIN:VCARD")
                    L.WriteLine("VERSION:3.0")
                    ' N holds surname then given name, separated by semicolons. FN holds the
                    ' display name in natural order.
                    L.WriteLine("N:" & alumno.Apellidos & ";" & alumno.Nombre & ";;;")
                    L.WriteLine("FN:" & alumno.Nombre & " " & alumno.Apellidos)

                    L.WriteLine("TEL;TYPE=CELL:" & tlf)
                    ' EMAIL is written only for a non-empty email1. Other addresses are not
                    ' exported.
                    If alumno.email1.NothingAVacio <> "" Then
                        L.WriteLine("EMAIL;TYPE=INTERNET:" & alumno.email1)
                    End If
                    L.WriteLine("END:VCARD")

                End If
            Next

            L.Close()
        End If

    End Sub

    ''' <summary>
    ''' Sends one mail batch to the selected students, using the subject, body, chosen template and
    ''' optional attachment path from the e-mail tab. Any failure, including ObtieneDataSource's
    ''' selection checks, is shown in a message box.
    ''' </summary>
    Private Sub btEnviarCorreos_Click(sender As Object, e As RoutedEventArgs)
        Try
        Dim alumnos As List(Of alumnos) = ObtieneDataSource()

        Comun.EnviaCorreos2(bd,
              tbAsuntoCorreo.Text.NothingAVacio,
              tbCuerpo.Text.NothingAVacio,
              cbPlantilla.EditValue,
              RutaDocumentoAdjunto.Text.NothingAVacio,
              alumnos,
              ApLineas.dsc.idUsuario,
              Nothing,
              "ALUMNOS",
              Nothing,
              True)
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Creates one invoice per selected student whose current class is in the current academic year
    ''' and has a textbook, after the user confirms the count.
    ''' </summary>
    Private Sub GeneraFacturaUltimoLibroTexto()
        Dim cursoAcademico As String

        Try
            cursoAcademico = Comun.CursoAcademicoActual()

            Dim alumnos As List(Of alumnos) = ObtieneDataSource().
                Where(Function(a) a.ClaseActual IsNot Nothing AndAlso a.ClaseActual.cursos.CursoAcademico = cursoAcademico AndAlso a.ClaseActual.idLibroTexto IsNot Nothing).ToList

            If alumnos.Count > 0 Then


                If DXMessageBox.Show("Se van a generar " & alumnos.Count & " facturas. ¿Desea Continuar?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                    For Each l In alumnos
                        ' The product is found by the class's textbook id. First throws when no
                        ' product matches, and that ends the loop at this student.
                        Dim libro = bd.productos.First(Function(x) x.idLibro = l.ClaseActual.idLibroTexto)

                        Dim f As facturas = Comun.GenerarFactura1Producto(bd,
                                                                 l,
                                                               libro.idProducto,
                                                                libro.Precio.Value,
                                                                "")
                        ' Each invoice is saved on its own, so invoices already made remain saved
                        ' if a later student fails. The product update runs after the save.
                        bd.facturas.AddObject(f)
                        bd.SaveChanges()

                        libro.ActualizaProducto(bd)
                    Next
                End If

            End If

        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")

        End Try

    End Sub

    ''' <summary>
    ''' Same flow as the textbook invoices, keyed on the class's first reading book
    ''' (idLibroLectura1) instead.
    ''' </summary>
    Private Sub GeneraFacturaUltimoLibroLectura()
        Dim cursoAcademico As String

        Try
            cursoAcademico = Comun.CursoAcademicoActual()

            Dim alumnos As List(Of alumnos) = ObtieneDataSource().
                Where(Function(a) a.ClaseActual IsNot Nothing AndAlso a.ClaseActual.cursos.CursoAcademico = cursoAcademico AndAlso a.ClaseActual.idLibroLectura1 IsNot Nothing).ToList

            If alumnos.Count > 0 Then


                If DXMessageBox.Show("Se van a generar " & alumnos.Count & " facturas. ¿Desea Continuar?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                    For Each l In alumnos
                        Dim libro = bd.productos.First(Function(x) x.idLibro = l.ClaseActual.idLibroLectura1)

                        Dim f As facturas = Comun.GenerarFactura1Producto(bd,
                                                                 l,
                                                               libro.idProducto,
                                                                libro.Precio.Value,
                                                                "")
                        ' Saved per student, as in GeneraFacturaUltimoLibroTexto.
                        bd.facturas.AddObject(f)
                        bd.SaveChanges()

                        libro.ActualizaProducto(bd)
                    Next
                End If

            End If

        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")

        End Try

    End Sub


    ''' <summary>
    ''' Resolves the rows an action applies to and reloads them as alumnos entities from bd. In
    ''' selection mode these are the ticked rows, otherwise the rows currently visible in the grid.
    ''' It throws with a user-facing message when there is nothing to use.
    ''' </summary>
    Private Function ObtieneDataSource() As List(Of alumnos)
        If ApLineas.ContenedorL.btSeleccionar.IsChecked Then
            ' In selection mode, the ticked rows are looked up over the whole loaded list, not
            ' just the visible rows. The check requires at least one ticked row in the loaded
            ' list.
            Dim dlg As List(Of vf_alumnosextendidos) = gc.DataContext
            If dlg.Count = 0 OrElse Not dlg.Any(Function(x) ApLineas.ElementosSeleccionados.GetIsSelected(x.idAlumno)) Then
                Throw New Exception("Marque primero los alumnos que quiere imprimir (Columna Seleccionar)")
            End If

            ' The ids are matched against bd.alumnos with Contains. The returned list follows
            ' database order, not grid order.
            Dim a = dlg.ToList.Where(Function(x) ApLineas.ElementosSeleccionados.GetIsSelected(x.idAlumno)).Select(Function(y) y.idAlumno).ToList
            Return bd.alumnos.Where(Function(x) a.Contains(x.idAlumno)).ToList
        Else
            Dim a As New List(Of Integer)
            Dim fr As vf_alumnosextendidos
            ' Walks visible indices, so filtering and sorting in the grid are respected. Group
            ' header rows have no data and are skipped.
            For i = 0 To gc.VisibleRowCount - 1
                Dim rowHandle = gc.GetRowHandleByVisibleIndex(i)
                If Not gc.IsGroupRowHandle(rowHandle) Then
                    fr = gc.GetRow(rowHandle)
                    a.Add(fr.idAlumno)
                End If
            Next i


            If a.Count = 0 Then
                Throw New Exception("No hay nada que imprimir. Si el listado está agrupado, debe expandir los grupos que desee imprimir")
            End If


            Return bd.alumnos.Where(Function(x) a.Contains(x.idAlumno)).ToList
        End If

    End Function

    ''' <summary>
    ''' The chosen path is read by btEnviarCorreos_Click as the attachment.
    ''' </summary>
    Private Sub RutaDocumentoAdjunto_DefaultButtonClick(sender As Object, e As RoutedEventArgs) Handles RutaDocumentoAdjunto.DefaultButtonClick
        Dim dlg As New Microsoft.Win32.OpenFileDialog()
        dlg.CheckPathExists = True
        dlg.Filter = "Todos los archivos|*.*"

        If dlg.ShowDialog Then
            RutaDocumentoAdjunto.EditValue = dlg.FileName
        End If

    End Sub

    ''' <summary>
    ''' Sends the text of tbAsunto as a message to the selected students. Errors are shown in a
    ''' message box.
    ''' </summary>
    Private Sub btEnviarMensaje_Click(sender As Object, e As RoutedEventArgs)
        Try

        Dim alumnos As List(Of alumnos) = ObtieneDataSource()

        Comun.EnviaMensaje(bd,
              tbAsunto.Text.NothingAVacio,
              alumnos,
              "ALUMNOS",
              Nothing, True)

        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub


    Private Sub ApLineas_ImprimirPlantilla(sender As Object, e As ItemClickEventArgs, idPlantilla As Integer) Handles ApLineas.ImprimirPlantilla

        ' OverwriteChanges makes the query refresh the template from the database even if bd
        ' already holds a cached copy, so edits made elsewhere are used.
        Dim consulta As ObjectQuery(Of plantillas) = bd.plantillas
        consulta.MergeOption = MergeOption.OverwriteChanges

        ' First throws if the id no longer exists.
        Dim plantilla = consulta.Where(Function(x) x.idPlantilla = idPlantilla).First
        Dim codigo = plantilla.enumeraciones.Codigo

        Dim datasource As List(Of alumnos) = ObtieneDataSource()

        ' The template group code chooses the printing path. Templates outside these two codes
        ' print nothing.
        Select Case codigo
            Case "GRUPLA.AV-ALUMNOS"
                Informes.ImprimeInforme(plantilla, datasource)

            Case "GRUPLA.ALUMNOS"
                ' The AVIFRAPEN template only goes to students with a pending amount above zero.
                ' All other templates use the full selection.
                If plantilla.Codigo = "AVIFRAPEN" Then
                    datasource = datasource.Where(Function(x) x.ImportePendiente IsNot Nothing AndAlso x.ImportePendiente > 0).ToList
                End If

                GarlaVan.CombinacionCorrespondencia.Utilidades.ImprimePlantillaFusionada(
                    plantilla,
                    GarlaVan.CombinacionCorrespondencia.Utilidades.ObtieneCCAlumnnos(datasource),
                    False
            )

        End Select

    End Sub

    ''' <summary>
    ''' Returns an empty List(Of T) whose type is inferred from the prototype argument, which allows
    ''' a list of an anonymous type. The prototype's value is never used.
    ''' </summary>
    Public Overloads Function CreateTypedList(Of T)(Prototype As T) As List(Of T)
        Return New List(Of T)
    End Function

    ''' <summary>
    ''' Turning the filter on unlocks the range and defaults it to the last seven days up to today.
    ''' Each EditValue assignment also fires a reload through the change handlers.
    ''' </summary>
    Private Sub cbFiltrarAltas_Checked(sender As Object, e As RoutedEventArgs)
        teFechaAltaInicial.IsReadOnly = False
        teFechaAltaFinal.IsReadOnly = False
        Dim tInicialAlta = Now.Date.AddDays(-7)
        teFechaAltaInicial.EditValue = tInicialAlta
        teFechaAltaFinal.EditValue = Now.Date

        ObtieneAlumnos()
    End Sub

    Private Sub cbFiltrarAltas_Unchecked(sender As Object, e As RoutedEventArgs)
        ' Locks and clears the admission range. Clearing it fires the change handlers as well.
        teFechaAltaInicial.IsReadOnly = True
        teFechaAltaFinal.IsReadOnly = True
        teFechaAltaInicial.EditValue = Nothing
        teFechaAltaFinal.EditValue = Nothing

        ObtieneAlumnos()

    End Sub

    ''' <summary>
    ''' Every bound change reloads at once. This does nothing until DatosEstablecidos is set.
    ''' </summary>
    Private Sub teFechaAltaFinal_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles teFechaAltaFinal.EditValueChanged
        ObtieneAlumnos()
    End Sub

    Private Sub teFechaAltaInicial_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles teFechaAltaInicial.EditValueChanged
        ObtieneAlumnos()
    End Sub

    Private Sub teFechaBajaInicial_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles teFechaBajaInicial.EditValueChanged
        ObtieneAlumnos()
    End Sub

    Private Sub teFechaBajaFinal_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles teFechaBajaFinal.EditValueChanged
        ObtieneAlumnos()
    End Sub

    ''' <summary>
    ''' Saves grid edits. Edited view rows are marked Unchanged so SaveChanges does not try to write
    ''' the view, and their editable values are copied onto the alumnos and matriculas rows, which
    ''' are then saved together in one SaveChanges.
    ''' </summary>
    Private Sub Guardar_ItemClick(sender As Object, e As ItemClickEventArgs)
        Try
            ' Only modified entries of the view's entity set are handled. Other pending changes in
            ' bd are saved by the SaveChanges below as well.
            For Each entrada In bd.ObjectStateManager.
                               GetObjectStateEntries(EntityState.Modified).
                               Where(Function(x) x.EntitySet.Name.ToLower = "vf_alumnosextendidos")

                Dim ve As vf_alumnosextendidos = entrada.Entity
                ' This must happen before SaveChanges. Left Modified, the view row would be sent
                ' to the database as an update of its own.
                bd.ObjectStateManager.ChangeObjectState(ve, EntityState.Unchanged)

                ' First throws if the student row has gone. The Catch then reports the error, and
                ' nothing from this click is saved.
                Dim a = bd.alumnos.First(Function(x) x.idAlumno = ve.idAlumno)
                a.Codigo = ve.Codigo
                a.Codigo2 = ve.Codigo2
                a.Observaciones = ve.Observaciones

                ' The matricula fields are copied only when the row has an enrolment. Without
                ' one, only Codigo, Codigo2 and Observaciones are stored.
                If ve.idMatricula IsNot Nothing Then
                    Dim m = bd.matriculas.First(Function(x) x.idmatricula = ve.idMatricula)
                    m.ProfesionPadre = ve.ProfesionPadre
                    m.ProfesionMadre = ve.ProfesionMadre

                    m.CalificacionColegioTrimestre1 = ve.CalificacionColegioTrimestre1
                    m.CalificacionColegioTrimestre2 = ve.CalificacionColegioTrimestre2
                    m.CalificacionColegioTrimestre3 = ve.CalificacionColegioTrimestre3
                    m.HorarioNoDisponible = ve.HorarioNoDisponible
                End If

            Next
            bd.SaveChanges()

        Catch ex As Exception
            ' The error is passed to the container's handler first, then shown to the user.
            Comun.ErrorNoControladoApL(ApLineas, ex)
            DXMessageBox.Show(ex.Message, "Error Guardando Cambios")
        End Try
    End Sub

End Class
