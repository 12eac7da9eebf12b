' Handles the invoice editor bound to apCL: it checks data before saving, reacts to field edits
' and sets up the toolbar on load. Before each save, AntesGuardar fills the audit fields and the
' academic centre. It then checks the invoice amount against the receipts that were not returned,
' and assigns a series number and date when the invoice has none. Any collected message cancels
' the save. CampoActualizado recalculates totals or fills in name and address data from students,
' earlier invoices or the postal-code table. Cargado hides the New button and adds a returns
' button for permitted users.
Imports System.Data.Entity
Imports System.Data.Objects
Imports System.Data
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Runtime.InteropServices
Imports System.Windows

Imports System.Windows.Media.Animation
Imports System.Windows.Media

Imports tsWPF
Imports DevExpress.Xpf.Grid


Partial Public Class ucFactura
    Inherits UserControl
    Implements IApCabLin


    Private Sub apCL_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable) Handles apCL.AntesGuardar
        ' Commits the edit in progress in the receipts grid, so the sums below read the receipt
        ' values the user just typed.
        tvRecibos.CommitEditing()

        Dim mensajes As New Hashtable
        Dim bva As bdGarlaVan.facturas = apCL.DataContext
        ' The modifier is overwritten on every save, while the creator is only set when it is
        ' still empty.
        bva.idUsuarioModificador = apCL.dsc.idUsuario
        If (Not bva.idMatricula.HasValue And idMatricula.HasValue) Then
            bva.idMatricula = idMatricula
        End If
        If Not bva.idUsuarioCreador.HasValue Then
            bva.idUsuarioCreador = apCL.dsc.idUsuario
        End If
        ' Previous validation errors are cleared so that only the errors from this attempt remain.
        apCL.ErroresValidacion.Errores.Clear()
        ' The centre is only derived for invoices without a student. It first defaults to the
        ' first entry in idCentros, or to the centre named LOS PALACIOS, and First throws if no
        ' centre has that name.
        If Not bva.idAlumno.HasValue Then
            If idCentros Is Nothing Then
                bva.idCentroAcademico = (From x In bd.centrosacademicos
                                        Where x.Descripcion = "LOS PALACIOS"
                                        Select x.idCentroAcademico).First
            Else
                bva.idCentroAcademico = idCentros.First
            End If
            If bva.idSerieFactura.HasValue Then
                ' The cash register linked to the series overrides the default centre. If the
                ' lookup fails, for example because no register matches, the default centre is
                ' kept.
                Try
                    bva.idCentroAcademico = (From x In bd.cajas
                    Where x.idSerieFactura = bva.idSerieFactura
                    Select x.idCentroAcademico).First
                Catch ex As Exception
                End Try
            End If
        End If

        ' A zero amount is rejected. With Importe 0 the range check below is also skipped, because
        ' neither sign branch holds.
        If bva.Importe = 0 Then
            mensajes.Add("almacenar-importe0_no_permitido", "El importe de la factura no puede ser 0")
        End If

        ' The unreturned receipts must not exceed the invoice in magnitude, on the same sign side.
        ' Example: Importe 100 with receipts 60 and 50 gives 100 < 110, which is an error. Importe
        ' -100 with receipts summing to -110 gives -100 > -110, which is also an error.
        If (bva.Importe > 0 And bva.Importe < (From x In bva.recibos Where Not x.FechaDevolucion.HasValue Select x.Importe).Sum) _
        Or (bva.Importe < 0 And bva.Importe > (From x In bva.recibos Where Not x.FechaDevolucion.HasValue Select x.Importe).Sum) Then
            mensajes.Add("ALMACENAR-recibos_incorrectos", "El importe de los recibos es superior al importe de la factura.")

        ElseIf bva.FechaPago IsNot Nothing Then
            ' A paid invoice whose receipts do not match exactly, such as 100 against 80, asks the
            ' user. No adds an error. Yes clears FechaPago so the invoice is saved as unpaid.
            If bva.Importe <> (From r In bva.recibos
                              Where Not r.FechaDevolucion.HasValue
                              Select r.Importe).Sum Then
                If MessageBoxResult.No = DevExpress.Xpf.Core.DXMessageBox.Show("El importe de la factura no coincide con el importe de los recibos pagados. Si continua se le quitará la fecha de pago a la factura. ¿Desea Continuar?", "Atención", MessageBoxButton.YesNo) Then
                    mensajes.Add("ALMACENAR-recibos_incorrectos", "El importe de la factura no coincide con el importe de los recibos pagados.")
                Else
                    bva.FechaPago = Nothing
                End If
            End If
        End If

        ' A number is only assigned when validation passed and the invoice has not been numbered
        ' yet, so saving again never renumbers it.
        If mensajes.Count = 0 And bva.NumeroFactura Is Nothing Then
            Try
                Dim fec As Date
                Dim iSerieFactura As Integer = 0
                ' The current time is taken from the database server, not from the local clock.
                Dim fechaTrabajo As Date = Comun.AhoraMysql(bd)
                If bva.idSerieFactura.HasValue Then
                    If bva.FechaFactura Is Nothing Then
                        Dim fechaComp As Date = Comun.ObtieneUltimaFechaFactura(bd, bva.idSerieFactura)
                        ' The date is the later of the server time and the last invoice date of
                        ' the series. If now is 10 March and the series last invoiced on 12 March,
                        ' the date becomes 12 March.
                        fec = If(fechaTrabajo > fechaComp, fechaTrabajo, fechaComp)
                    Else
                        fec = bva.FechaFactura
                    End If
                    iSerieFactura = bva.idSerieFactura
                Else
                    ' When the invoice has no series, the series is taken from the cash register
                    ' of the first receipt that has one.
                    If bva.recibos.Any(Function(x) x.cajas.idSerieFactura.HasValue) Then
                        If bva.FechaFactura Is Nothing Then
                            Dim fechaComp As Date = Comun.ObtieneUltimaFechaFactura(bd, bva.recibos.First(Function(x) x.cajas.idSerieFactura.HasValue).cajas.idSerieFactura)
                            fec = If(fechaTrabajo > fechaComp, fechaTrabajo, fechaComp)
                        Else
                            fec = bva.FechaFactura
                        End If
                        iSerieFactura = bva.recibos.Where(Function(x) x.cajas.idSerieFactura.HasValue).First.cajas.idSerieFactura
                    End If
                End If
                ' A value of 0 means no series was found, and the invoice is then saved without a
                ' number or date.
                If iSerieFactura <> 0 Then
                    bva.NumeroFactura = Comun.ObtieneNumeroFactura(iSerieFactura, fec, False)
                    bva.FechaFactura = fec
                    bva.idSerieFactura = iSerieFactura
                End If
            Catch ex As Exception
                ' A failure while numbering becomes a validation message, which cancels the save.
                mensajes.Add("ALMACENAR-facturacion_incorrecta", ex.Message)

            End Try
        End If

        ' MensajesError and Cancelar are only written when there are messages. Otherwise the
        ' caller's values stay as they were.
        If mensajes.Count > 0 Then
            MensajesError = mensajes
            Cancelar = True
        End If
    End Sub

    Private Sub apCL_CampoActualizado(sender As Object, e As DataTransferEventArgs) Handles apCL.CampoActualizado
        ' Reads the field properties through a late-bound call on the sender's parent. Edits from
        ' controls without them are ignored.
        Dim pdts As PropiedadesTS = sender.parent.propiedadests
        If pdts IsNot Nothing Then
            With CType(apCL.DataContext, bdGarlaVan.facturas)
                Select Case pdts.NombreCampo.ToLower
                    Case "porcentajeiva", "porcentajeirpf"
                        CalculaTotales()

                    Case "documentoidentidad"
                        ' An empty document is stored as Nothing instead of an empty string.
                        If .DocumentoIdentidad = "" Then
                            .DocumentoIdentidad = Nothing
                        Else
                            ' A student with the same document takes precedence. Only when no
                            ' student matches is the newest invoice with that document, by
                            ' FechaEmision, used as the source of the name and address.
                            Dim qAl = From a In bd.alumnos
                                      Where a.DocumentoIdentidad = .DocumentoIdentidad
                                      Select a
                            If qAl.Count > 0 Then
                                Dim alum = qAl.First
                                .RazonSocial = alum.NombreCompletoMayusculas
                                .Direccion = alum.Direccion
                                .CodigoPostal = alum.CodigoPostal
                                .Municipio = alum.municipios.Nombre
                                .Provincia = alum.municipios.provincias.Nombre
                            Else
                                Dim qFac = From f In bd.facturas
                                           Where f.DocumentoIdentidad = .DocumentoIdentidad
                                           Order By f.FechaEmision Descending
                                If qFac.Count > 0 Then
                                    Dim fa = qFac.First
                                    .RazonSocial = fa.RazonSocial
                                    .Direccion = fa.Direccion
                                    .CodigoPostal = fa.CodigoPostal
                                    .Municipio = fa.Municipio
                                    .Provincia = fa.Provincia
                                End If
                            End If
                        End If

                    Case "codigopostal"
                        Dim cp As String = .CodigoPostal
                        Dim qMun = From c In bd.codigospostales
                                   Where c.CodigoPostal = cp
                                   Select c.municipios

                        ' If the exact code is not found, the lookup falls back to the first three
                        ' characters plus 00, so 41720 becomes 41700. Codes of two characters or
                        ' fewer are looked up again unchanged.
                        If qMun.Count = 0 Then
                            If cp.Length > 2 Then
                                cp = cp.Substring(0, 3) & "00"
                            End If
                            qMun = From c In bd.codigospostales
                                   Where c.CodigoPostal = cp
                                   Select c.municipios
                        End If

                        If qMun.Count > 0 Then
                            If pdts.NombreCampo.ToLower = "codigopostal" Then
                                .Municipio = qMun.First().Nombre
                                .Provincia = qMun.First().provincias.Nombre
                            End If
                        End If

                End Select

            End With
        End If

    End Sub

    Private Sub apCL_Cargado() Handles apCL.Cargado
        ' The New button is hidden for this editor.
        apCL.ContenedorCL.btNuevo.IsVisible = False

        ' The returns button is only added when the user's DEVOLUCIONES permission has the Otros
        ' flag set.
        If Comun.ObtienePermisos(bd, "DEVOLUCIONES", apCL.dsc.idUsuario).Otros Then
            Dim bbiDev As New DevExpress.Xpf.Bars.BarButtonItem With {.Name = "btDevolver", .Glyph = New Imaging.BitmapImage(New Uri("pack://application:,,,/Resources/Money_Devolution.png")), .Hint = "Devolver Factura (Genera una negativa)"}
            apCL.ContenedorCL.BarraBotones.Items.Add(bbiDev)

            Dim bblDev As New DevExpress.Xpf.Bars.BarButtonItemLink With {.Name = "ilDevolver", .BarItemName = bbiDev.Name}
            ' The link refers to the item by name, so the two names must match. It is inserted at
            ' position 4 of the first bar.
            apCL.ContenedorCL.BarraBotones.Bars(0).ItemLinks.Insert(4, bblDev)
            AddHandler bbiDev.ItemClick, AddressOf Devolver_ItemClick
        End If
    End Sub

End Class
