Imports System.Data.Objects
Imports System.Data.Objects.SqlClient
Imports System.Data.Entity
Imports bd = bdGarlaVan.Utilidades

Imports System.Windows
Imports System.Windows.Controls
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Docking
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraReports
Imports DevExpress.Office.Utils
Imports DevExpress.XtraSpreadsheet.Model
Imports DevExpress.Spreadsheet
Imports DevExpress.Xpf.PrintingRoot
Imports tsl5.Extensiones

Public Class ucFacturas
    Implements tsWPF.IApLineas
    ''' <summary>
    ''' Set when OtrosParametros contains "pendientes". It limits the query to invoices with no
    ''' FechaPago and stops the date editors from being given defaults.
    ''' </summary>
    Private Pendientes As Boolean
    ''' <summary>
    ''' Set when OtrosParametros contains "oficiales". It keeps only invoices that have a
    ''' NumeroFactura and makes the date range apply to FechaFactura instead of FechaEmision.
    ''' </summary>
    Private Oficiales As Boolean


    ''' <summary>
    ''' Stays False until EstableceDataContext has finished its UI setup. Until then ObtieneFacturas
    ''' returns an empty list, so the EditValueChanged events raised while the date and course
    ''' editors get their first values do not query the database.
    ''' </summary>
    Private datacontextestablecido As Boolean

    ''' <summary>
    ''' Created in ObtieneContexto and shared by the list query, permission checks, template lookup
    ''' and receipt generation.
    ''' </summary>
    Private bd As bdGarlaVan.calnoriaEntities
    ''' <summary>
    ''' Supplies OtrosParametros, the user data in dsc, the ContenedorL toolbar controls and the row
    ''' marks. It raises the Enlazar, ImprimirPlantilla and EjecutarAccion events handled below.
    ''' </summary>
    Private WithEvents ApLineas As tsWPF.ApLineas
    ''' <summary>
    ''' Gives one caption for each of the four combinations of Pendientes and Oficiales;
    ''' EstableceDataContext puts it on the dock panel.
    ''' </summary>
    ReadOnly Property Titulo As String Implements tsWPF.IApLineas.Titulo
        Get
            If Pendientes Then
                If Oficiales Then
                    Return "Facturas Oficiales Pendientes"
                Else
                    Return "Prefacturas y facturas Pendientes"
                End If
            Else
                If Oficiales Then
                    Return "Facturas (Todas)"
                Else
                    Return "Prefacturas y Facturas (Todas)"
                End If
            End If


        End Get
    End Property

    ''' <summary>
    ''' With Defecto, opens the clicked invoice. Otherwise the clicked column decides what
    ''' opens. Any exception is discarded without a message.
    ''' </summary>
    Private Sub ApLineas_Enlazar(ByVal Celda As EditGridCellData, ByVal Defecto As Boolean) Handles ApLineas.Enlazar
        Try
            If Defecto Then
                Dim idFactura As Integer = Celda.RowData.Row.idFactura
                ' The cast needs the hosting window to be a dxwInicio, because its grupodoc is
                ' where the new document opens.
                Comun.AbrirUcCL(New GarlaVan.ucFactura(), CType(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, idFactura, True)

            Else
                ' Field names are compared in lower case, so a column named "NumeroFactura"
                ' matches "numerofactura". Clicks on columns not listed here do nothing.
                Select Case Celda.Column.FieldName.ToLower
                    Case "idfactura", "numerofactura"
                        Dim rw As GarlaVan.FacturaConDetalle = Celda.RowData.Row
                        Comun.AbrirUcCL(New GarlaVan.ucFactura(), CType(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, rw.idFactura, True)
                    Case "razonsocial", "nombrealumno"
                        Dim rw As GarlaVan.FacturaConDetalle = Celda.RowData.Row
                        ' A linked student takes precedence; the invoice's customer is used only
                        ' when there is no student. When there is neither, a message is shown.
                        If rw.idAlumno.HasValue Then
                            Comun.AbrirUcCL(New GarlaVan.ucAlumno(), CType(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, rw.idAlumno, True)
                        Else
                            If rw.Factura.idCliente.HasValue Then
                                Comun.AbrirUcCL(New GarlaVan.ucCliente(), CType(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, rw.Factura.idCliente, True)
                            Else
                                DXMessageBox.Show("La factura no pertenece a ningún alumno", "Atención")
                            End If

                        End If
                End Select

            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' When BackGround is True, all UI setup is skipped and only the list is reloaded, without a
    ''' splash screen. DataContext is ByRef, so the caller's variable receives the new list.
    ''' </summary>
    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements tsWPF.IApLineas.EstableceDataContext
        Try
            If Not BackGround Then
                ' The OPAR tag is lower-cased and matched as a substring, so a value such as
                ' "Oficiales Pendientes" sets both flags.
                Dim otrosparametros As String = tsWPF.Rutinas.Ttagi(ApLineas.OtrosParametros, "OPAR").ToLower
                Pendientes = otrosparametros.Contains("pendientes")
                Oficiales = otrosparametros.Contains("oficiales")
                If Oficiales Then
                    liFechaInicial.Label = "Fecha Factura Inicial"
                    liFechaFinal.Label = "Fecha Factura Final"
                End If
                Me.ApLineas.DocPanel.Caption = Titulo

                ' Only the all-invoices mode defaults empty dates to the current time. In pending
                ' mode the editors stay empty unless the user fills them, so every unpaid invoice
                ' is shown.
                If Not Pendientes Then
                    Dim HoraLocal As Date = Comun.AhoraMysql(bd)
                    If teFechaInicial.EditValue Is Nothing Then teFechaInicial.EditValue = HoraLocal
                    If teFechaFinal.EditValue Is Nothing Then teFechaFinal.EditValue = HoraLocal
                End If
                ' Courses are listed newest end date first. A synthetic entry with id 0 is placed
                ' at the top, and ObtieneFacturas treats id 0 as no course filter.
                Dim lcursos As List(Of bdGarlaVan.cursos) = (From c In bd.cursos Order By c.FechaFin Descending).ToList
                lcursos.Insert(0, New bdGarlaVan.cursos With {.idCurso = 0, .Descripcion = "** TODOS **"})
                cbCurso.ItemsSource = lcursos
                cbCurso.EditValue = 0
                Dim codigos() As String = {"GRUPLA.ALUMNOS", "GRUPLA.AV-ALUMNOS"}
                ' These templates feed cbPlantilla, which btEnviarCorreos_Click passes when
                ' sending mail. When none are found, the combo's source is left unchanged.
                Dim plantillas As List(Of tsWPF.Plantilla) = Comun.ObtienePlantillas(bd, codigos, True)
                If plantillas.Count > 0 Then cbPlantilla.ItemsSource = plantillas
                'Panel de botones Generar Recibos
                Dim cajas As List(Of bdGarlaVan.cajas) = (From c In bd.cajas Where c.FechaBaja Is Nothing And c.enumeraciones.Codigo <> "TIPCAJ.DIRECTIVOS" Order By c.enumeraciones.ValorNumerico1, c.Descripcion Select c).ToList
                ' Iterating from the end keeps the remaining indexes valid while boxes are
                ' removed. A box stays only if the user's permission on its idPermiso grants
                ' Otros.
                For n As Integer = cajas.Count - 1 To 0 Step -1
                    Dim permisos As tsWPF.Permisos = Comun.ObtienePermisos(bd, cajas(n).idPermiso, ApLineas.dsc.idUsuario)
                    If Not permisos.Otros Then
                        cajas.Remove(cajas(n))
                    End If
                Next

                ' With no permitted box, the action list is not set at all, so the cash-invoice
                ' action (999) is not offered either.
                If cajas.Count > 0 Then
                    Dim colAcciones As New List(Of tsWPF.Accion)
                    For Each caja As bdGarlaVan.cajas In cajas
                        colAcciones.Add(New tsWPF.Accion With {.idAccion = caja.idCaja, .Descripcion = "COBRAR FACTURA(S). CAJA: " & caja.Descripcion})
                    Next
                    ' apCL_EjecutarAccion sends id 999 to GeneraFacturasContado and treats every
                    ' other id as an idCaja.
                    colAcciones.Add(New tsWPF.Accion With {.idAccion = 999, .Descripcion = "GENERAR FACTURAS DE CONTADO"})

                    ApLineas.ContenedorL.cbAcciones.ItemsSource = colAcciones
                    ' The preselected action is Comun.idCajaPredeterminada when it is among the
                    ' actions; otherwise it is the first action, which is the first permitted box
                    ' in the sort order.
                    If Comun.idCajaPredeterminada Is Nothing OrElse Not colAcciones.Any(Function(x) x.idAccion = Comun.idCajaPredeterminada) Then
                        ApLineas.ContenedorL.beAcciones.EditValue = colAcciones.First.idAccion
                    Else
                        ApLineas.ContenedorL.beAcciones.EditValue = Comun.idCajaPredeterminada
                    End If
                End If


            End If

            ' Must be set before loading, or ObtieneFacturas would return an empty list.
            datacontextestablecido = True
            Dim listafacturas As List(Of facturaConDetalle) = ObtieneFacturas(BackGround)

            ' The same list becomes the grid source and the context. ObtienefacturasSeleccionadas
            ' and ObtieneDataSource later read it back as a List(Of facturaConDetalle).
            DataContext = listafacturas
            gc.ItemsSource = listafacturas

            ' This inner Try discards the exception cp.First throws when no invoice template
            ' exists, so the list still loads.
            Try
                Dim cp As List(Of tsWPF.Plantilla) = Comun.ObtienePlantillas(bd, {"GRUPLA.FACTURAS", "GRUPLA.AV-FACTURAS"}, True)
                ApLineas.ContenedorL.cbPlantillaAImprimir.ItemsSource = cp
                ApLineas.ContenedorL.bePlantilla.EditValue = cp.First.idPlantilla
            Catch ex As Exception

            End Try

        Catch ex As Exception
            ' Any other failure is only reported, and the grid keeps its previous source.
            MsgBox(ex.Message)
        End Try
    End Sub
    ReadOnly Property NombreTablaBase As String Implements tsWPF.IApLineas.NombreTablaBase
        Get
            Return "facturas"
        End Get
    End Property

    Public Sub Nuevo() Implements tsWPF.IApLineas.Nuevo
        ' Passing Nothing as the record id opens ucFactura for a new invoice.
        Comun.AbrirUcCL(New GarlaVan.ucFactura(), CType(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)
    End Sub

    Public Function ObtieneRejilla() As tsWPF.tsGridControl Implements tsWPF.IApLineas.ObtieneRejilla
        Return Me.gc
    End Function

    Public Sub EstableceApLin(ApLin As tsWPF.ApLineas) Implements tsWPF.IApLineas.EstableceApLin
        Me.ApLineas = ApLin
    End Sub
    Public Function ObtieneContexto(ByVal dcn As tsl5.Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements tsWPF.IApLineas.ObtieneContexto
        ' The context is built on the first database in the connection data, and the field is
        ' replaced each time this runs.
        Me.bd = bdGarlaVan.Utilidades.NuevaConexion(dcn.BasesDatos(0), True, False)
        Return Me.bd
    End Function

    Public Function ObtienePermisos() As tsWPF.Permisos Implements tsWPF.IApLineas.ObtienePermisos
        'Para facturas no se permite el borrado de ningún tipo
        Dim Permisos As tsWPF.Permisos = Comun.ObtienePermisos(bd, "AP.FACTURAS", ApLineas.dsc.idUsuario)
        ' The remaining flags come from the user's AP.FACTURAS permission.
        Permisos.Eliminar = False
        Return Permisos
    End Function
    Private Sub cbIncluirPagadasSINO(sender As Object, e As RoutedEventArgs)
        ' Runs the full foreground setup again. This reloads the combos and resets cbCurso to 0,
        ' which clears any course filter.
        EstableceDataContext(Me.DataContext)
    End Sub

    Public Function ObtieneCampoIndice() As String Implements tsWPF.IApLineas.ObtieneCampoIndice
        'Devuelve el nombre del campo índice, que debe ser único y NO debe repetirse en ninguna otra tabla enlazada
        Return "idFactura"
    End Function
    ''' <summary>
    ''' With the Seleccionar toggle on, the marks are checked against every row of the loaded list,
    ''' including rows the grid filter hides. With the toggle off and UsarAgrupamiento set, every
    ''' visible data row is taken. Otherwise only the current row is taken.
    ''' </summary>
    Private Function ObtienefacturasSeleccionadas(Optional ByVal UsarAgrupamiento As Boolean = False) As List(Of bdGarlaVan.facturas)
        'Devuelve las facturas seleccionadas.
        'Pueden estar utilizandose en ese momento como:
        '.- Marcadas con el check de la consulta
        '.- Simplemente como filas activas
        '.- Con el agrupamiento activo

        If ApLineas.ContenedorL.btSeleccionar.IsChecked Then
            Dim ldata As List(Of facturaConDetalle) = Me.gc.DataContext
            Dim qfacturas As List(Of bdGarlaVan.facturas) = (From f In (From x In ldata Select x.Factura).ToList Where ApLineas.ElementosSeleccionados.GetIsSelected(f.idFactura)).ToList
            If qfacturas.Count = 0 Then
                ' Callers catch this and show the text, so the action stops with nothing
                ' processed.
                Throw New Exception("Marque primero las Facturas (Columna Seleccionar)")
            Else
                Return qfacturas
            End If
        Else
            Dim listaFacturasConDetalle As New List(Of facturaConDetalle)
            Dim fcd As facturaConDetalle

            If UsarAgrupamiento Then
                Dim rowhandle As Integer
                ' Rows inside collapsed groups have no visible index, so they are not included;
                ' group header handles are skipped.
                For n As Integer = 0 To gc.VisibleRowCount - 1
                    rowhandle = gc.GetRowHandleByVisibleIndex(n)
                    If Not gc.IsGroupRowHandle(rowhandle) Then fcd = gc.GetRow(rowhandle) : listaFacturasConDetalle.Add(fcd)
                Next
                If listaFacturasConDetalle.Count = 0 Then Throw New Exception("No hay ninguna factura seleccionada. Si el listado está agrupado, debe expandir los grupos.")

            Else
                fcd = gc.CurrentItem
                listaFacturasConDetalle.Add(fcd)
            End If
            Dim qfacturas As List(Of bdGarlaVan.facturas) = (From x In (From y In listaFacturasConDetalle Select y.Factura).ToList).ToList

            Return qfacturas
        End If
    End Function
    Private Sub ApLineas_ImprimirPlantilla(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idPlantilla As Integer) Handles ApLineas.ImprimirPlantilla

        Try
            Dim qfacturas As List(Of bdGarlaVan.facturas) = ObtienefacturasSeleccionadas(True)

            Dim plantilla As bdGarlaVan.plantillas
            ' OverwriteChanges makes the query refresh the cached template entity with the stored
            ' values, rather than reuse an earlier copy in bd.
            bd.plantillas.MergeOption = MergeOption.OverwriteChanges
            plantilla = (From x In bd.plantillas Where x.idPlantilla = idPlantilla).First
            ' The template's group code chooses the output: a report for GRUPLA.AV-FACTURAS, a
            ' mail merge of invoice data for GRUPLA.FACTURAS. Any other code prints nothing.
            Select Case plantilla.enumeraciones.Codigo
                Case "GRUPLA.AV-FACTURAS"
                    Informes.ImprimeInforme(plantilla, qfacturas)
                Case "GRUPLA.FACTURAS"
                    GarlaVan.CombinacionCorrespondencia.Utilidades.ImprimePlantillaFusionada(plantilla, CombinacionCorrespondencia.Utilidades.ObtieneCCfacturas(qfacturas), False)
            End Select


        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub

    Private Sub apCL_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles ApLineas.EjecutarAccion

        Try

            ' idAccion is the value chosen in cbAcciones, as built in EstableceDataContext.
            Select Case idAccion
                Case 999
                    GeneraFacturasContado()


                Case Else
                    ' Without UsarAgrupamiento, this means either the marked rows or only the
                    ' current row.
                    Dim qfacturas As List(Of bdGarlaVan.facturas) = ObtienefacturasSeleccionadas()
                    If qfacturas.Count > 4 Then Throw New Exception("Por seguridad no se pueden generar recibos de más de 4 Facturas a la vez")

                    Dim caja As bdGarlaVan.cajas = (From x In bd.cajas Where x.idCaja = idAccion).First
                    Dim deboseguir As Boolean = True
                    ' The centre check runs only for boxes tied to an academic centre, and
                    ' invoices without a student are never checked.
                    If caja.idCentroAcademico IsNot Nothing Then
                        For Each factura As bdGarlaVan.facturas In qfacturas
                            Dim CentroAcademicoEnCaja As Boolean = True
                            If factura.idAlumno IsNot Nothing Then
                                ' A warning is needed when the student has no centre or the
                                ' centre's boxes do not include this one. The exception is when
                                ' the student's centre description contains one of the listed
                                ' names and the box's centre description contains "PALACIOS". For
                                ' example, a student's centre whose description contains "TROBAL",
                                ' paid into a box of a centre whose description contains
                                ' "PALACIOS", gives no prompt.
                                If (factura.alumnos.centrosacademicos Is Nothing OrElse Not factura.alumnos.centrosacademicos.cajas.Any(Function(c) c.idCaja = idAccion)) _
                                        AndAlso Not (factura.alumnos.centrosacademicos IsNot Nothing AndAlso (factura.alumnos.centrosacademicos.Descripcion.Contains("MARIBAÑEZ") Or
                                            factura.alumnos.centrosacademicos.Descripcion.Contains("TROBAL") Or
                                            factura.alumnos.centrosacademicos.Descripcion.Contains("MARISMILLAS") Or
                                            factura.alumnos.centrosacademicos.Descripcion.Contains("LA NANA") Or
                                            factura.alumnos.centrosacademicos.Descripcion.Contains("MARISMILLAS") Or
                                            factura.alumnos.centrosacademicos.Descripcion.Contains("ISIDRO")) And
                                            caja.centrosacademicos.Descripcion.Contains("PALACIOS") _
                                            ) Then
                                    ' The question is asked once, at the first mismatch. "No"
                                    ' cancels every invoice; "Yes" proceeds without checking the
                                    ' rest.
                                    If DXMessageBox.Show("Atención, existen facturas de alumnos que pertenecen a otro centro académico. ¿Desea continuar de todos modos?", "Atención", MessageBoxButton.YesNo) = Windows.MessageBoxResult.No Then
                                        deboseguir = False
                                    End If
                                    Exit For
                                End If

                            End If
                        Next
                    End If

                    If deboseguir Then
                        For Each f As bdGarlaVan.facturas In qfacturas
                            ' The series is the student's specific series when one is set;
                            ' otherwise it is the box's series.
                            Dim idSerieFactura As Integer?
                            If f.alumnos IsNot Nothing AndAlso f.alumnos.idSerieFacturaEspecifica.HasValue Then
                                idSerieFactura = f.alumnos.idSerieFacturaEspecifica
                            Else
                                idSerieFactura = caja.idSerieFactura
                            End If
                            ' One receipt is generated per invoice, each timestamped with a fresh
                            ' Comun.AhoraMysql(bd) value.
                            Comun.GenerarReciboPago(bd, f, idAccion, idSerieFactura, Comun.AhoraMysql(bd), True)
                        Next

                        ' Refreshes the list so that paid invoices show their new state.
                        ApLineas.RefrescaUC(False, True)
                    End If


            End Select
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Atención")
        End Try

    End Sub

    ''' <summary>
    ''' Asks for a limit date and an amount. It then gives "CO" series numbers to paid invoices that
    ''' have no series, up to that date, until their summed Importe reaches the amount. The local bd
    ''' is a separate new context that hides the field. The invoices are read and saved through it,
    ''' while the series row comes from Me.bd.
    ''' </summary>
    Private Sub GeneraFacturasContado()
        Try
            Dim dlg As New dxwGeneraFacturasContado
            Dim res As Boolean? = dlg.ShowDialog
            If res Then
                Dim bd As bdGarlaVan.calnoriaEntities = bdGarlaVan.Utilidades.NuevaConexion()
                Dim FechaInicial As Date = CDate(dlg.deFechaLimite.EditValue)
                ' Gives the first day of the next year, so the check below covers the rest of the
                ' limit date's year.
                Dim FechafinalTECBD As Date = New Date(FechaInicial.Year + 1, 1, 1)
                Dim ImporteEmitido As Double = CDbl(dlg.teImporte.EditValue)
                Dim serie As bdGarlaVan.seriesfacturas = (From x In Me.bd.seriesfacturas Where x.Serie = "CO").First
                Dim lfacturas As List(Of bdGarlaVan.facturas) = New List(Of bdGarlaVan.facturas)
                ' Refuses when any "CO" invoice is already dated after the limit within that year.
                ' For a limit of June 30 of year Y, it looks for FechaFactura after June 30 and
                ' before January 1 of Y+1.
                If (From x In bd.facturas Where x.idSerieFactura = serie.idSerieFactura And x.FechaFactura > FechaInicial And x.FechaFactura < FechafinalTECBD).Any Then
                    DXMessageBox.Show("No se pueden generar facturas hasta esa fecha limite porque ya existe una factura con fecha posterior a la indicada", "Error")
                    Exit Sub
                End If

                ' First, only candidates emitted in the limit date's own year are tried.
                Dim FechaMenor As Date = New Date(FechaInicial.Year, 1, 1)
                DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
                DXSplashScreen.SetState("Obteniendo facturas, por favor espere ...")
                lfacturas = (From x In bd.facturas Where (x.idSerieFactura Is Nothing) And (x.FechaPago.HasValue) And x.FechaEmision <= FechaInicial And x.FechaEmision >= FechaMenor Order By x.FechaEmision Descending).ToList

                ' When the same-year invoices do not add up to the amount, the search widens to
                ' every earlier emission date.
                If (lfacturas.Sum(Function(x) x.Importe)) < ImporteEmitido Then
                    lfacturas = (From x In bd.facturas Where (x.idSerieFactura Is Nothing) And (x.FechaPago.HasValue) And x.FechaEmision <= FechaInicial Order By x.FechaEmision Descending).ToList
                End If
                Dim ImporteAcumulado As Double = 0
                Dim contador As Integer = 0
                Dim lista As New List(Of bdGarlaVan.facturas)
                ' Candidates are taken newest first until the total reaches the amount, and the
                ' last one may overshoot. For an amount of 100 with imports 60, 30 and 50, all
                ' three are taken, for a total of 140.
                Do Until (ImporteAcumulado >= ImporteEmitido Or contador > lfacturas.Count - 1)
                    lista.Add(lfacturas(contador))
                    ImporteAcumulado = ImporteAcumulado + lfacturas(contador).Importe
                    contador = contador + 1
                Loop
                ' When the candidates run out below the amount, no invoice is numbered.
                If ImporteAcumulado < ImporteEmitido Then
                    DXSplashScreen.Close()
                    DXMessageBox.Show("No se pueden generar facturas hasta esa fecha limite porque no llegan al importe emitido", "Error")
                    Exit Sub
                Else
                    DXSplashScreen.SetState("Generando facturas, por favor espere ...")
                    ' Candidates are re-sorted oldest first, so numbers are assigned in emission
                    ' order. Each invoice is saved before the next number is requested, and its
                    ' FechaFactura is set to its emission date.
                    lista = (From x In lista Order By x.FechaEmision).ToList
                    For Each factura In lista
                        Dim fechaEmision As Date? = factura.FechaEmision
                        factura.NumeroFactura = Comun.ObtieneNumeroFactura(serie.idSerieFactura, fechaEmision, True)
                        factura.FechaFactura = fechaEmision
                        factura.idSerieFactura = serie.idSerieFactura
                        bd.SaveChanges()
                    Next
                    DXSplashScreen.Close()
                    DXMessageBox.Show("Se han generado " & lista.Count.ToString & " facturas de contado correctamente.", "Atención")
                End If
            End If
        Catch ex As Exception
            ' The splash may still be open from above, so it is closed before the error is logged
            ' through the host and shown.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            Comun.ErrorNoControladoApL(ApLineas, ex)
            DXMessageBox.Show(ex.Message, "Error GenerandoFacturasContado")
        End Try

    End Sub

    ''' <summary>
    ''' Returns an empty list until datacontextestablecido is set. The Finally block closes any
    ''' active splash screen, including one opened by the caller, and errors are rethrown to the
    ''' caller.
    ''' </summary>
    Private Function ObtieneFacturas(Background As Boolean) As List(Of FacturaConDetalle)
        Try

            If Not Background Then
                If Not DXSplashScreen.IsActive Then

                    DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
                End If
                DXSplashScreen.SetState("Obteniendo facturas, por favor espere ...")
            End If

            Dim lista As New List(Of facturaConDetalle)
            Dim fcd As facturaConDetalle

            If datacontextestablecido Then
                'Declaramos estas dos variables auxiliares para no repetir código, pues la consulta se repite
                Dim qfacturas As IQueryable(Of bdGarlaVan.facturas)
                Dim lfacturas As List(Of bdGarlaVan.facturas)

                Dim idCurso As Integer = CType(cbCurso.EditValue, Integer)

                'Establecemos la consulta en la que no se filtra por fecha en caso de que estuviéramos filtrando solo 
                Select Case Comun.TipoFiltrado
                    ' SIN_FILTRO sees every invoice. The centre filter accepts the invoice's
                    ' centre or the student's centre from Comun.idCentros, or an enrolment course
                    ' taught in a class by Comun.idProfesor. Any other filter type keeps only that
                    ' teacher's courses. Pendientes adds FechaPago Is Nothing to each case.
                    Case Enumeraciones.TipoFiltroProfesor.SIN_FILTRO
                        If Not Pendientes Then
                            qfacturas = From f In bd.facturas Select f
                        Else
                            qfacturas = From f In bd.facturas Where f.FechaPago Is Nothing Select f
                        End If
                    Case Enumeraciones.TipoFiltroProfesor.FILTRAR_POR_CENTRO_ACADEMICO
                        If Not Pendientes Then
                            qfacturas = From f In bd.facturas Where Comun.idCentros.Contains(f.idCentroAcademico) Or Comun.idCentros.Contains(f.alumnos.idCentroAcademico) Or
                                (From x In f.matriculas.cursos.clases Where x.idProfesor = Comun.idProfesor).Any Select f

                        Else
                            qfacturas = From f In bd.facturas Where (Comun.idCentros.Contains(f.idCentroAcademico) Or Comun.idCentros.Contains(f.alumnos.idCentroAcademico) Or
                                (From x In f.matriculas.cursos.clases Where x.idProfesor = Comun.idProfesor).Any) And f.FechaPago Is Nothing Select f


                        End If

                    Case Else
                        If Not Pendientes Then
                            qfacturas = From f In bd.facturas Where (From x In f.matriculas.cursos.clases Where x.idProfesor = Comun.idProfesor).Any Select f
                        Else
                            qfacturas = From f In bd.facturas Where (From x In f.matriculas.cursos.clases Where x.idProfesor = Comun.idProfesor).Any And f.FechaPago Is Nothing Select f
                        End If
                End Select
                ' Both bounds use only the date part of the editor values. An empty editor leaves
                ' that side open.
                If Oficiales Then
                    qfacturas = (From f In qfacturas Where f.NumeroFactura IsNot Nothing).AsQueryable

                    If teFechaFinal.EditValue IsNot Nothing Then
                        Dim fdf As Date = DirectCast(teFechaFinal.EditValue, Date).Date
                        qfacturas = (From x In qfacturas Where x.FechaFactura <= fdf).AsQueryable
                    End If
                    If teFechaInicial.EditValue IsNot Nothing Then
                        Dim fdi As Date = DirectCast(teFechaInicial.EditValue, Date).Date
                        qfacturas = (From x In qfacturas Where x.FechaFactura >= fdi).AsQueryable
                    End If
                Else
                    If teFechaFinal.EditValue IsNot Nothing Then
                        Dim fdf As Date = DirectCast(teFechaFinal.EditValue, Date).Date
                        qfacturas = (From x In qfacturas Where x.FechaEmision <= fdf).AsQueryable
                    End If
                    If teFechaInicial.EditValue IsNot Nothing Then
                        Dim fdi As Date = DirectCast(teFechaInicial.EditValue, Date).Date
                        qfacturas = (From x In qfacturas Where x.FechaEmision >= fdi).AsQueryable
                    End If

                End If

                '******************* Cursos ************************
                If idCurso <> 0 Then
                    Dim finalcurso As Integer? = idCurso
                    ' The course matches when the invoice's own enrolment is in it or any
                    ' enrolment in matriculas1 is in it. finalcurso is nullable so that it
                    ' compares against nullable idCurso columns.
                    qfacturas = (From X In qfacturas Where (X.idMatricula IsNot Nothing AndAlso X.matriculas.idCurso = finalcurso) Or (From m In X.matriculas1 Where m.idCurso = finalcurso).Any)


                End If

                ' Include loads, in the same query, the navigation paths the loop below reads for
                ' each invoice.
                lfacturas = qfacturas.Include("alumnos.centrosacademicos.cajas").Include("alumnos.enumeraciones1").Include("matriculas").Include("detallesfacturas").Include("recibos").Include("alumnos.alumnosclases.matriculas").ToList

                For Each f As bdGarlaVan.facturas In lfacturas
                    fcd = New facturaConDetalle
                    fcd.Factura = f
                    fcd.RazonSocial = f.RazonSocial

                    If f.idAlumno IsNot Nothing Then

                        If f.alumnos.idCentroAcademico IsNot Nothing Then
                            fcd.CentroAcademico = f.alumnos.centrosacademicos.Descripcion
                            fcd.Cajas = f.alumnos.centrosacademicos.cajas.ToList
                        End If
                        fcd.NombreAlumno = f.alumnos.NombreCompletoMayusculas
                    End If

                    ' This default remains for invoices without a student or when the student has
                    ' no payment method.
                    fcd.FormaPago = "NO ACORDADA"
                    If f.idAlumno IsNot Nothing Then
                        If f.alumnos.idFormaPago IsNot Nothing Then fcd.FormaPago = f.alumnos.enumeraciones1.Descripcion
                        fcd.idAlumno = f.idAlumno
                        fcd.idSerieFacturaEspecifica = f.alumnos.idSerieFacturaEspecifica
                    End If
                    fcd.Detalle = f.Detalle
                    fcd.FechaEmision = f.FechaEmision
                    fcd.FechaFactura = f.FechaFactura
                    fcd.FechaPago = f.FechaPago
                    fcd.idFactura = f.idFactura

                    fcd.Importe = f.Importe
                    fcd.ImportePendiente = f.ImportePendiente
                    fcd.Mes = f.Mes
                    fcd.NumeroFactura = f.NumeroFactura


                    ' An invoice counts as returned only while something is still outstanding and
                    ' at least one of its receipts has a FechaDevolucion.
                    If Not fcd.ImportePendiente = 0 Then
                        fcd.Devuelta = f.recibos.Any(Function(x) x.FechaDevolucion IsNot Nothing)
                    Else
                        fcd.Devuelta = False
                    End If

                    If f.idSerieFactura IsNot Nothing Then fcd.SerieFactura = f.seriesfacturas.Serie
                    ' Left empty when there is no student or the student has no current class.
                    fcd.Clase = If(f.idAlumno IsNot Nothing AndAlso f.alumnos.ClaseActual IsNot Nothing, f.alumnos.ClaseActual.DescripcionDetallada, "")
                    lista.Add(fcd)
                Next

            End If

            Return lista

        Catch ex As Exception

            Throw
        Finally
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()

        End Try


    End Function
    Private Sub teFechaInicial_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles teFechaInicial.EditValueChanged

        ' The result replaces both the grid source and the context. During the first setup this
        ' returns an empty list, because the flag is not yet set.
        gc.ItemsSource = ObtieneFacturas(False)
        DataContext = gc.ItemsSource

    End Sub

    Private Sub teFechaFinal_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles teFechaFinal.EditValueChanged
        gc.ItemsSource = ObtieneFacturas(False)
        DataContext = gc.ItemsSource

    End Sub

    Private Sub cbCurso_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles cbCurso.EditValueChanged
        ' Reloads with the newly chosen course. A value of 0 removes the course filter.
        gc.ItemsSource = ObtieneFacturas(False)
        DataContext = gc.ItemsSource

    End Sub

    Private Sub btEnviarCorreos_Click(sender As Object, e As RoutedEventArgs)
        Try
        Dim defuentesdatos As List(Of bdGarlaVan.alumnos) = ObtieneDataSource()
        ' Sends to the students returned by ObtieneDataSource. The chosen mail template is
        ' optional and is passed as a nullable id.
        GarlaVan.Comun.EnviaCorreos2(bd _
        , tbAsuntoCorreo.Text.NothingAVacio _
        , tbCuerpo.Text.NothingAVacio _
        , DirectCast(cbPlantilla.EditValue, Integer?) _
        , RutaDocumentoAdjunto.Text.NothingAVacio _
        , defuentesdatos _
        , ApLineas.dsc.idUsuario _
        , Nothing _
        , "FACTURAS" _
        , Nothing _
        , True _
        )
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub btEnviarMensaje_Click(sender As Object, e As RoutedEventArgs)
        Try
        Dim defuentesdatos As List(Of bdGarlaVan.alumnos) = ObtieneDataSource()
        ' Sends a message with tbAsunto to the same student set that ObtieneDataSource returns for
        ' email.
        GarlaVan.Comun.EnviaMensaje(bd _
        , tbAsunto.Text.NothingAVacio _
        , defuentesdatos _
        , "FACTURAS" _
        , Nothing _
        , True _
        )
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub
    ''' <summary>
    ''' In marked mode this returns the student of each marked invoice that has one, so a student
    ''' repeats once per marked invoice. The result can be empty when none of the marked invoices
    ''' has a student. Otherwise it reloads from bd, once each, the students of every visible data
    ''' row.
    ''' </summary>
    Private Function ObtieneDataSource() As List(Of bdGarlaVan.alumnos)
        'Si se ha marcado el botón Seleccionar devolvemos los alumnos de todas las facturas marcadas. (Las marcas con el check de la rejilla)
        'en caso contrario se procesa el alumno de la factura seleccionada
        If ApLineas.ContenedorL.btSeleccionar.IsChecked Then
            Dim ldata As List(Of facturaConDetalle) = Me.gc.DataContext
            ' It throws when no row is marked.
            If Not ldata.Any(Function(x) ApLineas.ElementosSeleccionados.GetIsSelected(x.idFactura)) Then Throw New Exception("Marque primero las facturas")
            Dim qalumnos As List(Of bdGarlaVan.alumnos) = (From x In ldata Where x.idAlumno IsNot Nothing AndAlso ApLineas.ElementosSeleccionados.GetIsSelected(x.idFactura) Select x.Factura.alumnos).ToList
            Return qalumnos


        Else
            Dim listaIdAlumnos As New With {.lista = New List(Of Integer)}
            Dim fcd As facturaConDetalle
            Dim rowhandle As Integer
            For n As Integer = 0 To gc.VisibleRowCount - 1
                rowhandle = gc.GetRowHandleByVisibleIndex(n)
                If Not gc.IsGroupRowHandle(rowhandle) Then
                    ' Rows whose invoice has no student are skipped.
                    fcd = gc.GetRow(rowhandle) : If fcd.idAlumno IsNot Nothing Then listaIdAlumnos.lista.Add(CInt(fcd.idAlumno))
                End If
            Next
            If listaIdAlumnos.lista.Count = 0 Then Throw New Exception("No hay seleccionado. Si el listado está agrupado, debe expandir los grupos que desee procesar")

            ' Contains on the id list becomes a single query, which also returns each student only
            ' once.
            Dim qalumnos As List(Of bdGarlaVan.alumnos) = (From x In bd.alumnos Where listaIdAlumnos.lista.Contains(x.idAlumno)).ToList
            Return qalumnos

        End If
    End Function
End Class
