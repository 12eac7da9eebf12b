' A WPF list screen that collects unpaid direct-debit invoices, lets the user pick a bank account
' and dates, and then writes a SEPA 19.14 debit file. EstableceDataContext loads the invoices into
' FacturaConDetalle rows for the grid and fills the account combo. The action handler then takes
' either the selected rows or all rows, creates one receipt per invoice, and numbers any invoices
' that have no number. For each invoice it also builds a SEPA receipt record, writes the generated
' bytes to disk and stores them in a ficheros row. bd is assigned only in ObtieneContexto and
' ApLineas only in EstableceApLin, and every other member depends on both being set first.
Imports tsl5
Imports tsl5.Extensiones
Imports bdGarlaVan
Imports tsWPF
Imports System.IO
Imports System.Windows
Imports System.Data.Entity
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid

''' <summary>
''' Lógica de interacción para ucGeneracionSEPA.xaml
''' </summary>
Public Class ucGeneracionSEPA
    Implements IApLineas

    Private TotalACobrar As Double

    ''' <summary>
    ''' Entity context shared by every query and save on this screen; it is created in
    ''' ObtieneContexto, so the receipts, invoices and file row added during generation are all
    ''' committed through this one context.
    ''' </summary>
    Private bd As calnoriaEntities

    Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "Generación de Fichero SEPA 19.14"
        End Get
    End Property

    ''' <summary>
    ''' Host component that raises the Cargado, EjecutarAccion, Enlazar and selection events handled
    ''' below and exposes the user (dsc) and the grid selection.
    ''' </summary>
    Private WithEvents ApLineas As tsWPF.ApLineas

    Private Sub ApLineas_Cargado() Handles ApLineas.Cargado
        ' Rows come from a query, so the generic add and delete buttons are hidden.
        ApLineas.ContenedorL.btEliminar.IsVisible = False
        ApLineas.ContenedorL.btNuevo.IsVisible = False
        ' The payment date defaults to the database server's current time as returned by
        ' AhoraMysql, not the local clock.
        Me.deFechaPago.EditValue = AhoraMysql(bd)
        ' Both the amount column and the selection column are made editable so the user can lower
        ' the amount collected and tick rows; ValidateRow then keeps the amount within range.
        gcImporteACobrar.AllowEditing = DevExpress.Utils.DefaultBoolean.True
        gcImporteACobrar.ReadOnly = False
        gcSeleccionar.AllowEditing = DevExpress.Utils.DefaultBoolean.True
        gcSeleccionar.ReadOnly = False

    End Sub

    ''' <summary>
    ''' Action handler. Only idAccion 1 exists, and it matches the single action registered at the
    ''' end of EstableceDataContext.
    ''' </summary>
    Private Sub ApLineas_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles ApLineas.EjecutarAccion
        Select Case idAccion
            Case 1 'Generación de Fichero SEPA 

                ' Any exception in this block, including validation failures and empty First()
                ' queries, ends generation and is shown as a message box.
                Try
                    If Me.cbCuenta.EditValue Is Nothing Then
                        Throw New Exception("La cuenta de abono es obligatoria")
                    End If
                    If Me.deFechaPago.EditValue Is Nothing Then
                        Throw New Exception("La fecha de pago es obligatoria")
                    End If
                    If Me.deFechaFactura.EditValue Is Nothing Then
                        Throw New Exception("La fecha de factura es obligatoria")
                    End If
                    Dim ff As Date = Me.deFechaFactura.EditValue
                    Dim idCaja As Integer = Me.cbCuenta.EditValue

                    ' Invoice series linked to the chosen account; invoices numbered below use
                    ' this series, whatever series they had before.
                    Dim idSerieFactura As Integer = (From c In bd.cajas Where c.idCaja = idCaja Select idSerie = c.seriesfacturas.idSerieFactura).First

                    ' Only the latest FechaFactura in that series is compared, so generation is
                    ' refused when the chosen invoice date is earlier than any invoice already in
                    ' the series. If the series has no invoices, First throws and the message box
                    ' shows that error.
                    If (From f In bd.facturas Where f.idSerieFactura = idSerieFactura Order By f.FechaFactura Descending Select f.FechaFactura).First > ff Then
                        Throw New Exception("Existen Facturas con una fecha posterior a la elegida")
                    End If
                    ' Throws when nothing is selected, or when the grid is empty, before any file
                    ' dialog is opened.
                    Dim dataSource As List(Of FacturaConDetalle) = ObtieneDataSource()

                    Dim DatosPresentador As New Bancos.SEPA.DatosPresentador
                    Dim DatosAcreedor As New Bancos.SEPA.DatosAcreedor

                    'Datos del cliente
                    Dim nombreColegio As String = (From x In bd.enumeraciones Where x.Codigo = "DATEMP.NOMBRE").First.ValorAlfabetico1
                    ' The creditor details are read from enumeraciones rows by code; a missing
                    ' code makes First throw and aborts generation.
                    Dim cifCliente As String = (From x In bd.enumeraciones Where x.Codigo = "DATEMP.CIF").First.ValorAlfabetico1
                    Dim direccionCliente As String = (From x In bd.enumeraciones Where x.Codigo = "DATEMP.DIR").First.ValorAlfabetico1
                    Dim cpClientre As String = (From x In bd.enumeraciones Where x.Codigo = "DATEMP.CPO").First.ValorAlfabetico1
                    Dim ciudadCliente As String = (From x In bd.enumeraciones Where x.Codigo = "DATEMP.MUN").First.ValorAlfabetico1
                    Dim provinciaCliente As String = (From x In bd.enumeraciones Where x.Codigo = "DATEMP.PRO").First.ValorAlfabetico1

                    Dim cajaSeleccionada As cajas = (From x In bd.cajas Where x.idCaja = Me.cbCuenta.EditValue).First

                    'Obtengo el IBAN del Banco del Cliente
                    Dim ibanBanco As String = cajaSeleccionada.IBAN
                    'Obtengo el Sufijo
                    Dim sufijo As String = cajaSeleccionada.SufijoBancario.PadLeft(3, "0")


                    DatosPresentador.Nombre = nombreColegio
                    DatosPresentador.NIF = cifCliente
                    DatosPresentador.Sufijo = sufijo
                    ' Characters 4–7 of the IBAN are taken as the receiving entity and characters
                    ' 8–11 as the branch. This assumes the Spanish 24-character layout
                    ' "ESkkEEEEOOOO…"; an IBAN shorter than 12 characters makes Substring throw.
                    DatosPresentador.EntidadReceptora = ibanBanco.Substring(4, 4)
                    DatosPresentador.Oficina = ibanBanco.Substring(8, 4)
                    DatosPresentador.DOMICILIO = direccionCliente
                    DatosPresentador.CPO = cpClientre
                    DatosPresentador.CIUDAD = ciudadCliente
                    DatosPresentador.PAIS = "ES"

                    ' A single timestamp is used for the medium date, the file reference, the
                    ' default file name and every receipt's FechaGeneracion, so they all agree.
                    Dim Ahora As Date = AhoraMysql(bd)
                    Dim DatosFichero As New Bancos.SEPA.DatosFichero
                    DatosFichero.Presentador = DatosPresentador
                    DatosFichero.FechaCargo = Me.deFechaPago.EditValue
                    DatosFichero.FechaSoporte = Ahora

                    ' The file reference is "RS" followed by the support date as formatted by
                    ' FechaSEPA.
                    DatosFichero.ReferenciaIdentificativa = "RS" & Bancos.SEPA.Utilidades.FechaSEPA(Ahora)

                    Dim dlg As New Microsoft.Win32.SaveFileDialog

                    ' The suggested file name is that same formatted date plus ".txt".
                    dlg.FileName = Bancos.SEPA.Utilidades.FechaSEPA(DatosFichero.FechaSoporte) & ".txt"
                    ' Mandate references already used in this file; it is used to make each
                    ' reference unique within one file.
                    Dim codigosreferencia As New List(Of String)
                    ' ShowDialog returns a nullable Boolean, and cancelling (False or Nothing)
                    ' skips all database changes; the refresh after End If still runs.
                    If dlg.ShowDialog Then
                        DatosAcreedor.Nombre = nombreColegio
                        DatosAcreedor.NIF = cifCliente
                        DatosAcreedor.Sufijo = sufijo
                        DatosAcreedor.CuentaAbono.IBAN = ibanBanco
                        DatosAcreedor.CodigoPais = "ES"
                        DatosAcreedor.CodigoPostal = cpClientre
                        DatosAcreedor.Direccion = direccionCliente
                        DatosAcreedor.Municipio = ciudadCliente
                        DatosAcreedor.Provincia = provinciaCliente
                        DatosAcreedor.FechaCobro = Me.deFechaPago.EditValue
                        DatosAcreedor.Libre1 = ""
                        DatosAcreedor.Libre2 = ""

                        ' Type of the stored file record, looked up by enumeration code.
                        Dim idTipoFichero As Integer = (From x In bd.enumeraciones Where x.Codigo = "TIPFIC.SEPA1915").First.idEnumeracion
                        Dim fichero As New bdGarlaVan.ficheros
                        With fichero
                            .Fecha = Now
                            .idTipo = idTipoFichero
                            .NombreFichero = IO.Path.GetFileName(dlg.FileName)
                            .Descripcion = "Adeudos SEPA " & Bancos.SEPA.Utilidades.FechaSEPA(DatosFichero.FechaSoporte) & ".txt"
                        End With
                        ' The file row is only queued here. It is inserted by the first
                        ' SaveChanges in the loop because each receipt references it, and its
                        ' Fichero bytes are filled in at the end.
                        bd.AddToficheros(fichero)

                        For Each fac As FacturaConDetalle In dataSource
                            Dim factura As facturas = fac.Factura
                            Dim recibo As New bdGarlaVan.recibos
                            With recibo
                                .FechaGeneracion = Ahora
                                .Importe = fac.ImporteACobrar
                                .idCaja = Me.cbCuenta.EditValue
                                .Observaciones = "Recibo Domiciliado (generado automáticamente)"
                                ' The creating user comes from the host's session data.
                                .idUsuarioCreador = ApLineas.dsc.idUsuario
                                .FechaPago = Me.deFechaPago.EditValue
                                .IBAN = factura.alumnos.IBAN
                                .ficheros = fichero
                            End With
                            ' Invoices with no number get the next number of the account's series,
                            ' dated with the chosen invoice date, before the receipt is saved.
                            If factura.NumeroFactura.NothingAVacio = "" Then
                                factura.NumeroFactura = ObtieneNumeroFactura(idSerieFactura, ff, False)
                                factura.idSerieFactura = idSerieFactura
                                factura.FechaFactura = ff
                            End If
                            factura.recibos.Add(recibo)
                            ' Saving per invoice makes the database assign recibo.idrecibo, which
                            ' is read below as the SEPA reference. If a later step fails, the
                            ' receipts and numbers saved so far remain stored.
                            bd.SaveChanges()
                            'Si se le ha complido todas las cuotas, marco la factura como pagada
                            If fac.ImporteACobrar = factura.ImportePendiente Then
                                factura.FechaPago = Me.deFechaPago.EditValue
                            End If

                            'Para cada factura, un adeudo 

                            Dim SwiftCode As String = ""

                            ' The debtor bank is found by the four entity digits of the student's
                            ' IBAN; when no bancos row matches, the BIC is left empty.
                            Dim banco = (From x In bd.bancos Where x.Codigo = factura.alumnos.IBAN.Substring(4, 4))
                            If banco.Count > 0 Then
                                SwiftCode = banco.First.BIC
                            Else
                                SwiftCode = ""
                            End If

                            Dim dr As New Bancos.SEPA.DatosRecibo

                            ' The receipt id, available after the save above, is the unique
                            ' end-to-end reference of the debit.
                            dr.CodigoReferencia = recibo.idrecibo.ToString
                            dr.TipoIdentificacionDeudor = "2"
                            ' Mandate reference order: enrolment id if present. Otherwise, with no
                            ' identity document, the student id, or the receipt id if there is no
                            ' student. With a document, the student id if present, or else the
                            ' document itself.
                            If factura.idMatricula IsNot Nothing Then
                                dr.CodigoReferenciaMandato = factura.idMatricula.ToString
                            Else
                                If factura.DocumentoIdentidad.NothingAVacio = "" Then
                                    If factura.idAlumno IsNot Nothing Then
                                        dr.CodigoReferenciaMandato = factura.idAlumno.ToString
                                    Else
                                        dr.CodigoReferenciaMandato = recibo.idrecibo.ToString
                                    End If
                                Else
                                    If factura.idAlumno Is Nothing Then
                                        If factura.DocumentoIdentidad.NothingAVacio = "" Then
                                            dr.CodigoReferenciaMandato = factura.NumeroFactura
                                        Else
                                            dr.CodigoReferenciaMandato = factura.DocumentoIdentidad.NothingAVacio
                                            If factura.DocumentoIdentidad.NothingAVacio = "" OrElse "1234567890X".Contains(dr.CodigoReferenciaMandato.Substring(0, 1)) Then
                                                dr.TipoIdentificacionDeudor = "2"
                                            Else
                                                dr.TipoIdentificacionDeudor = "1"
                                            End If

                                        End If

                                    Else
                                        dr.CodigoReferenciaMandato = factura.idAlumno.ToString
                                    End If
                                End If
                            End If
                            ' Duplicate mandate references within one file get a letter appended.
                            ' If "123" is taken it becomes "123A", and if "123A" is also taken the
                            ' loop moves on to "123B", and so on.
                            If codigosreferencia.Contains(dr.CodigoReferenciaMandato) Then
                                Dim numero As Integer = Asc("A")
                                Dim cr As String = dr.CodigoReferenciaMandato
                                Do
                                    dr.CodigoReferenciaMandato = cr & Chr(numero)
                                    numero += 1
                                Loop While codigosreferencia.Contains(dr.CodigoReferenciaMandato)
                            End If
                            codigosreferencia.Add(dr.CodigoReferenciaMandato)

                            ' For student invoices with a month, Mes is split by 100: 202403 gives
                            ' "2024-3" in the concept, followed by the student's name and
                            ' surnames.
                            If factura.idAlumno IsNot Nothing AndAlso factura.Mes IsNot Nothing AndAlso factura.Mes > 0 Then
                                dr.Concepto = "Cur. Ingles. Mes " & CInt(factura.Mes / 100).ToString & "-" & (factura.Mes Mod 100).ToString & " de " & factura.alumnos.Nombre & " " & factura.alumnos.Apellidos
                            Else
                                If factura.detallesfacturas.Count > 0 Then
                                    ' The first detail's concept is used with carriage returns,
                                    ' line feeds and tabs replaced by spaces and then trimmed, so
                                    ' the concept stays on one line.
                                    Dim texto As String = factura.detallesfacturas.First.Concepto.NothingAVacio.Replace(Chr(13), " ").Replace(Chr(10), " ").Replace(Chr(9), " ").Trim

                                    If factura.idAlumno IsNot Nothing Then
                                        If texto <> "" Then
                                            dr.Concepto = texto & " de " & factura.alumnos.NombreCompletoMayusculas
                                        Else
                                            dr.Concepto = "Otros Servicios a " & factura.alumnos.NombreCompletoMayusculas
                                        End If
                                    Else
                                        If texto = "" Then
                                            dr.Concepto = "Otros Servicios"
                                        Else
                                            dr.Concepto = texto
                                        End If
                                    End If
                                Else
                                    If factura.idAlumno IsNot Nothing Then
                                        ' Without any detail lines, the concept falls back to the
                                        ' receipt number, plus the student's name when there is
                                        ' one.
                                        dr.Concepto = "Recibo nº " & recibo.idrecibo & " de " & factura.alumnos.NombreCompletoMayusculas
                                    Else
                                        dr.Concepto = "Recibo nº " & recibo.idrecibo
                                    End If

                                End If
                            End If


                            ' The debit amount is the possibly edited ImporteACobrar from the grid
                            ' row, the same value stored on the receipt.
                            dr.Importe = fac.ImporteACobrar
                            dr.CuentaAdeudo.IBAN = factura.alumnos.IBAN
                            dr.NombreTitularDomiciliacion = factura.RazonSocial
                            dr.CategoriaProposito = Bancos.CategoriaPropositoEnum.SalarioEmpleadosPensiones
                            dr.CodigoPaisDeudor = "ES"
                            dr.DireccionDeudor1 = ""
                            dr.DireccionDeudor2 = ""
                            dr.DireccionDeudor3 = ""
                            ' Students without a mandate date get a fixed default mandate date.
                            If factura.alumnos.FechaMandato Is Nothing Then
                                dr.FechaMandato = #10/31/2009#
                            Else
                                dr.FechaMandato = factura.alumnos.FechaMandato
                            End If
                            ' Debtor identification order: invoice document, then the student's
                            ' billing document, then the student's document, then the student id;
                            ' invoices without a student use the client id.
                            If factura.DocumentoIdentidad.NothingAVacio <> "" Then
                                dr.IdentificacionDeudor = factura.DocumentoIdentidad.NothingAVacio

                            Else
                                If factura.idAlumno IsNot Nothing Then
                                    If factura.alumnos.DocumentoIdentidadFacturacion.NothingAVacio <> "" Then
                                        dr.IdentificacionDeudor = factura.alumnos.DocumentoIdentidadFacturacion
                                    Else
                                        If factura.alumnos.DocumentoIdentidad.NothingAVacio <> "" Then
                                            dr.IdentificacionDeudor = factura.alumnos.DocumentoIdentidad
                                        Else
                                            dr.IdentificacionDeudor = factura.idAlumno.ToString
                                        End If
                                    End If
                                Else
                                    dr.IdentificacionDeudor = factura.idCliente.ToString
                                End If
                            End If
                            dr.IdentificacionDeudorEmisorCodigo = ""
                            dr.IdentificacionTitularDomiciliacion = ""
                            dr.IdentificacionTitularDomiciliacionEmisorCodigo = ""
                            dr.IdentificacionUltimoAcreedor = ""
                            dr.IdentificacionUltimoAcreedorEmisorCodigo = ""
                            dr.CuentaAdeudo.BIC = SwiftCode
                            dr.Libre = ""
                            dr.Libre2 = ""
                            dr.NombreDeudor = factura.RazonSocial
                            dr.NombreTitularDomiciliacion = factura.alumnos.TitularCuentaBancaria
                            dr.NombreUltimoAcreedor = ""
                            dr.PropositoAdeudo = "MSVC"
                            dr.TipoAdeudo = Bancos.TiposAdeudosEnum.CORE
                            dr.TipoIdentificacionDeudor = ""
                            dr.TipoIdentificacionUltimoAcreedor = ""
                            dr.TITitularDomiciliacion = ""
                            ' Every receipt is added to the single creditor, so the file always
                            ' has exactly one creditor block.
                            DatosAcreedor.DatosRecibo.Add(dr)
                        Next

                        DatosFichero.Acreedores.Add(DatosAcreedor)

                        'Generación del fichero
                        Dim ficheroSistemaTexto As New MemoryStream
                        ' The file is built in memory first, so the same bytes can be written to
                        ' the chosen path and stored in the database.
                        Bancos.SEPA.Utilidades.GeneraFichero19_14(DatosFichero, ficheroSistemaTexto)

                        Dim datos() As Byte = ficheroSistemaTexto.ToArray
                        ' FileMode.Create overwrites an existing file with the same name.
                        Using streamFichero As New FileStream(dlg.FileName, FileMode.Create, FileAccess.Write)
                            streamFichero.Write(datos, 0, datos.Length)
                        End Using
                        fichero.Fichero = datos
                        ' This save stores the file bytes and the FechaPago changes made during
                        ' the loop.
                        bd.SaveChanges()
                    End If
                    ' The list is reloaded whether the file was generated or the dialog was
                    ' cancelled, so invoices that are now paid drop out of the grid.
                    ApLineas.Refrescar = True
                    ApLineas.RefrescaUC(False, True)
                Catch ex As Exception
                    DXMessageBox.Show(ex.Message, "Atención", MessageBoxButton.OK)
                End Try

        End Select

    End Sub

    ''' <summary>
    ''' Defecto opens the row's invoice. Otherwise the clicked column decides: the invoice columns
    ''' open the invoice, and the student-name column opens the student, or the client when the
    ''' invoice has no student.
    ''' </summary>
    Private Sub ApLineas_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
        If Defecto Then
            Dim idFactura As Integer = Celda.RowData.Row.idFactura
            Dim oApLineas As New ucFactura
            Dim w As dxwInicio = Window.GetWindow(Me)
            AbrirUcCL(oApLineas, w.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, idFactura, True)
        Else
            Select Case Celda.Column.FieldName.ToLower
                Case "idfactura", "numerofactura"
                    Dim factura As FacturaConDetalle = Celda.RowData.Row
                    Dim oApLineas As New ucFactura
                    Dim w As dxwInicio = Window.GetWindow(Me)
                    AbrirUcCL(oApLineas, w.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, factura.idFactura, True)
                Case "nombrealumno"
                    Dim factura As FacturaConDetalle = Celda.RowData.Row
                    If factura.idAlumno IsNot Nothing Then
                        Dim oApLineas As New ucAlumno
                        Dim w As dxwInicio = Window.GetWindow(Me)
                        AbrirUcCL(oApLineas, w.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, factura.idAlumno, True)
                    Else
                        ' Rows with neither a student nor a client open nothing.
                        If factura.Factura.idCliente IsNot Nothing Then
                            Dim oApLineas As New ucCliente
                            Dim w As dxwInicio = Window.GetWindow(Me)
                            AbrirUcCL(oApLineas, w.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, factura.Factura.idCliente, True)
                        End If
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Loads the grid rows and the account list, registers the generation action, and also runs
    ''' again whenever cbIncluirTodos changes. BackGround only suppresses the missing-document
    ''' warning.
    ''' </summary>
    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        Try
            Dim idFormaPago As Integer = (From x In bd.enumeraciones Where x.Codigo = "FP.DOMICILIACION").First.idEnumeracion
            ' Candidate invoices have no group links, no payment date, a positive amount, a
            ' student whose payment method is direct debit, and a 24-character IBAN. Receipts are
            ' loaded eagerly because Devuelta is computed from them.
            Dim facturas As List(Of facturas) = (From f In bd.facturas Where f.alumnosdegrupos.Count = 0 And f.FechaPago Is Nothing And f.Importe > 0 And f.alumnos.idFormaPago = idFormaPago And (f.alumnos.IBAN IsNot Nothing AndAlso f.alumnos.IBAN.Length = 24) Select f).Include("recibos").ToList
            ' In VB, comparing a string with "" is also True for Nothing, so invoices with a null
            ' document are listed in the warning as well.
            If Not BackGround And facturas.Any(Function(x) x.DocumentoIdentidad = "") Then
                Dim textoError As String = "Las facturas "
                For Each fac As facturas In (From x In facturas Where x.DocumentoIdentidad = "").ToList
                    textoError &= fac.idFactura.ToString & vbNewLine
                Next
                textoError &= "No tienen un CIF, por lo que puede dar problemas al enviar al banco."
                DXMessageBox.Show(textoError, "Atención")
            End If

            Dim dataSource As New List(Of FacturaConDetalle)
            ' The current server time converted through ValorNumerico and divided by 100 gives the
            ' month value that invoice Mes values are compared with.
            Dim Mesvigencia As Integer = (AhoraMysql(bd).ValorNumerico / 100)
            For Each f As bdGarlaVan.facturas In facturas
                ' Invoices without a month, or with a month up to the current one, are always
                ' listed. Later months appear only while cbIncluirTodos is checked.
                If (f.Mes Is Nothing OrElse f.Mes <= Mesvigencia) OrElse (f.Mes > Mesvigencia AndAlso cbIncluirTodos.IsChecked.GetValueOrDefault) Then
                    Dim fcd As New FacturaConDetalle

                    fcd.Factura = f
                    If f.idAlumno IsNot Nothing AndAlso f.alumnos.idCentroAcademico IsNot Nothing Then
                        fcd.CentroAcademico = f.alumnos.centrosacademicos.Descripcion
                        fcd.Cajas = f.alumnos.centrosacademicos.cajas.ToList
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
                    fcd.RazonSocial = f.RazonSocial
                    If f.idAlumno IsNot Nothing Then
                        fcd.NombreAlumno = f.alumnos.NombreCompletoMayusculas
                    End If
                    If f.idSerieFactura IsNot Nothing Then
                        fcd.SerieFactura = f.seriesfacturas.Serie
                    End If
                    fcd.idAlumno = f.idAlumno
                    ' This reads f.alumnos without a null check, although the filter above already
                    ' requires a student.
                    fcd.idSerieFacturaEspecifica = f.alumnos.idSerieFacturaEspecifica


                    ' An enrolment's positive domiciled amount caps the amount charged: pending
                    ' 120 with a domiciled amount of 50 gives 50, and pending 30 gives 30.
                    If f.idMatricula IsNot Nothing AndAlso f.matriculas.ImporteReciboDomiciliado IsNot Nothing AndAlso f.matriculas.ImporteReciboDomiciliado > 0 Then
                        fcd.ImporteACobrar = Math.Min(f.ImportePendiente, f.matriculas.ImporteReciboDomiciliado.Value)
                    Else
                        fcd.ImporteACobrar = f.ImportePendiente
                    End If

                    ' Marks rows that already have a returned receipt.
                    fcd.Devuelta = f.recibos.Any(Function(x) x.FechaDevolucion IsNot Nothing)

                    dataSource.Add(fcd)
                End If
            Next
            DataContext = dataSource
            ' The grid and ObtieneDataSource share the same list instance, so amounts edited in
            ' the grid are the ones used for generation.
            gc.ItemsSource = dataSource
            CalculaTotales()

            ' Only active bank-type accounts that have an IBAN are offered. They are then filtered
            ' by the user's Otros permission, looping backwards so removals do not shift indexes
            ' still to be checked.
            Dim oCajasRecibo As List(Of cajas) = (From c In bd.cajas Where c.FechaBaja Is Nothing And c.IBAN.Length > 0 And c.enumeraciones.Codigo = "TIPCAJ.BANCARIA" Order By c.Descripcion Select c).ToList
            For i As Integer = oCajasRecibo.Count - 1 To 0 Step -1
                If Not Comun.ObtienePermisos(bd, oCajasRecibo(i).idPermiso, ApLineas.dsc.idUsuario).Otros Then
                    oCajasRecibo.Remove(oCajasRecibo(i))
                End If
            Next
            If oCajasRecibo.Count > 0 Then
                ' A default account is set only when none is set already and exactly one account
                ' remains.
                If idCajaPredeterminada Is Nothing Then
                    If oCajasRecibo.Count = 1 Then
                        idCajaPredeterminada = oCajasRecibo.First.idCaja
                    End If
                End If
            End If
            ' With no allowed accounts, the combo and actions are left unset and the catch below
            ' shows this message.
            If oCajasRecibo.Count = 0 Then
                Throw New Exception("No existen cuentas a las que enviar el fichero")
            End If
            Me.cbCuenta.ItemsSource = oCajasRecibo

            Dim oAcciones As New List(Of Accion)
            oAcciones.Add(New Accion With {.idAccion = 1, .Descripcion = "GENERAR FICHERO DE DOMICILIACIONES SEPA"})

            ApLineas.ContenedorL.cbAcciones.ItemsSource = oAcciones
            ' The single generation action is preselected.
            ApLineas.ContenedorL.beAcciones.EditValue = oAcciones.First.idAccion
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Atención")
        End Try

    End Sub

    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return "facturas"
        End Get
    End Property

    Public Sub Nuevo() Implements IApLineas.Nuevo

        Dim oApLineas As New ucFactura
        Dim w As dxwInicio = Window.GetWindow(Me)
        AbrirUcCL(oApLineas, w.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)
    End Sub

    Public Function ObtieneRejilla() As tsWPF.tsGridControl Implements IApLineas.ObtieneRejilla
        Return gc
    End Function

    Public Sub EstableceApLin(ApLin As tsWPF.ApLineas) Implements IApLineas.EstableceApLin
        ApLineas = ApLin
    End Sub

    Public Function ObtieneContexto(dcn As Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements IApLineas.ObtieneContexto
        ' This is the only place bd is assigned, so the host must call it before loading or
        ' generating.
        bd = bdGarlaVan.Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function

    Public Function ObtienePermisos() As tsWPF.Permisos Implements IApLineas.ObtienePermisos
        ' Screen permissions are those of the invoices application for the current user.
        Return Comun.ObtienePermisos(bd, "AP.FACTURAS", ApLineas.dsc.idUsuario)
    End Function

    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return "idFactura"
    End Function

    Private Function ObtieneDataSource() As List(Of FacturaConDetalle)

        ' In selection mode only ticked rows are used, matched by idFactura. Otherwise every
        ' listed row is used, and an empty result throws a message instead of producing an empty
        ' file.
        If ApLineas.ContenedorL.btSeleccionar.IsChecked Then
            'Si estamos en modo seleccionar
            Dim l As List(Of FacturaConDetalle) = gc.ItemsSource
            Dim l2 As List(Of FacturaConDetalle) = (From f In l.ToList Where ApLineas.ElementosSeleccionados.GetIsSelected(f.idFactura)).ToList

            If l2.Count = 0 Then
                Throw New Exception("Marque primero las Facturas de las que quiere generar el fichero SEPA 19.14 (Columna Seleccionar)")
            End If
            Return l2
        Else
            Dim l As List(Of FacturaConDetalle) = gc.ItemsSource
            If l.Count = 0 Then
                Throw New Exception("No hay nada que generar.")
            End If
            Return l
        End If

    End Function

    Private Sub tvFacturas_CellValueChanging(sender As Object, e As DevExpress.Xpf.Grid.CellValueChangedEventArgs)
        ' Committing the edit first lets CalculaTotales see the new selection state.
        If e.Column.FieldName.ToLower = "tswpf_seleccionar" Or e.Column.FieldName.ToLower = "importeapagar" Then
            Me.tvFacturas.CommitEditing()
            CalculaTotales()
        End If
    End Sub

    Private Sub tvFacturas_InvalidRowException(sender As Object, e As DevExpress.Xpf.Grid.InvalidRowExceptionEventArgs) Handles tvFacturas.InvalidRowException
        ' The grid's own invalid-row handling is switched off; ValidateRow corrects the value
        ' itself.
        e.ExceptionMode = DevExpress.Xpf.Grid.ExceptionMode.NoAction
    End Sub

    Private Sub tvFacturas_ValidateRow(sender As Object, e As DevExpress.Xpf.Grid.GridRowValidationEventArgs) Handles tvFacturas.ValidateRow
        Dim fac As FacturaConDetalle = e.Row
        ' A missing, zero, negative or excessive amount is reset to the pending amount. For
        ' example, 100 typed against 80 pending becomes 80.
        If fac.ImporteACobrar Is Nothing OrElse (fac.ImporteACobrar <= 0 Or fac.ImporteACobrar > fac.ImportePendiente) Then
            DXMessageBox.Show("Importe incorrecto.", "Error")
            fac.ImporteACobrar = fac.ImportePendiente
        End If
        CalculaTotales()
    End Sub

    ''' <summary>
    ''' Shows how many receipts would be generated, using the same selection rule as
    ''' ObtieneDataSource.
    ''' </summary>
    Public Sub CalculaTotales()
        Dim l As List(Of FacturaConDetalle) = gc.ItemsSource
        If ApLineas.ContenedorL.btSeleccionar.IsChecked Then
            'Si estamos en modo seleccionar
            Dim l2 As List(Of FacturaConDetalle) = (From f In l Where ApLineas.ElementosSeleccionados.GetIsSelected(f.idFactura)).ToList

            Me.teNumeroRecibos.EditValue = l2.Count
        Else
            Me.teNumeroRecibos.EditValue = l.Count
        End If
    End Sub

    Private Sub ApLineas_InvertirSeleccion() Handles ApLineas.InvertirSeleccion
        CalculaTotales()
    End Sub

    Private Sub ApLineas_SeleccionMultipleHabilitadoCambiado(Habilitar As Boolean) Handles ApLineas.SeleccionMultipleHabilitadoCambiado
        CalculaTotales()
    End Sub

    Private Sub tvFacturas_CellValueChanged(sender As Object, e As DevExpress.Xpf.Grid.CellValueChangedEventArgs)
        Me.tvFacturas.CommitEditing()
        CalculaTotales()
    End Sub

    Private Sub cbIncluirTodos_Cambiado(sender As Object, e As RoutedEventArgs)
        ' Reloads the whole list from the database so the month filter is applied again, and
        ' discards any amounts edited in the grid.
        EstableceDataContext(Nothing, False)
    End Sub
End Class
