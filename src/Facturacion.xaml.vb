' Edits an invoice held in an ApCabLin header/lines controller, locking receipt fields in the grid
' and rejecting zero-valued receipts and detail lines. Its refund action checks the current
' invoice and picks a cash box. It then reloads the invoice through a second connection and
' inserts a negated copy with a matching negative receipt. Finally it opens that copy in a new
' ucFactura and writes a cross-reference into the original's Observaciones, saved through the main
' context. After a deletion, every item in PrsElim gets ActualizaProducto against bd.
Imports System.Data.Objects
Imports System.Data.Objects.DataClasses
Imports bd = bdGarlaVan
Imports DevExpress.Data
Imports DevExpress.Pdf
Imports DevExpress.Xpf.Grid
Imports tsBD
Imports System.Windows
Imports GarlaVan.Informes
Imports cmp = DevExpress.Xpf.Printing
Imports DevExpress.XtraReports.UI
Imports DevExpress.Xpf.Core
Imports bdGarlaVan
Imports DevExpress.XtraScheduler
Imports System.Windows.Markup
Imports tsWPF
Imports tsl5.Extensiones

Partial Public Class ucFactura
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin

#Region "Declaraciones"

    ''' <summary>
    ''' Controller that supplies the DataContext invoice, connections, configuration and session
    ''' used by the refund, and raises DespuesEliminar.
    ''' </summary>
    Private WithEvents apCL As ApCabLin

#End Region ' Declaraciones

#Region "Controles"

    ''' <summary>
    ''' The new-item row is never restricted; for existing receipts, editing is cancelled by setting
    ''' both Cancel and Handled.
    ''' </summary>
    Private Sub tvRecibos_ShowingEditor(sender As Object, e As ShowingEditorEventArgs) Handles tvRecibos.ShowingEditor
        Dim r As recibos
        If e.RowHandle <> GridControl.NewItemRowHandle Then
            r = gcRecibos.GetRow(e.RowHandle)
            If e.Column.FieldName.ToLower = "importe" Or e.Column.FieldName.ToLower = "idcaja" Or e.Column.FieldName.ToLower = "fechapago" Then
                ' Simplified, amount, box and payment date lock when the receipt has a closing
                ' movement, remittance file or supervision date, or when its FechaPago is more
                ' than 4 days old.
                If (Not r.idMovimientoCierre.HasValue AndAlso Not r.idFicheroRemesa.HasValue AndAlso Not r.FechaSupervision.HasValue AndAlso Now.Subtract(r.FechaPago).TotalDays > 4) _
                    OrElse r.idMovimientoCierre.HasValue OrElse r.idFicheroRemesa.HasValue OrElse r.FechaSupervision.HasValue Then
                    e.Cancel = True
                    e.Handled = True
                End If
            ElseIf e.Column.FieldName.ToLower = "fechadevolucion" AndAlso (r.idMovimientoCierreDevolucion.HasValue OrElse r.idFicheroRemesa.HasValue) Then
                e.Cancel = True
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' The refund only proceeds when apCL.Guardar returns False; every rejection or error surfaces
    ''' as a message box through the Catch.
    ''' </summary>
    Private Sub Devolver_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)
        Try
            If Not apCL.Guardar(Nothing, Nothing) Then
                Dim bvt = CType(apCL.DataContext, facturas)

                ' Matches the marker the refund itself writes into the original's Observaciones at
                ' the end of this method, so a second refund is refused.
                If bvt.Observaciones IsNot Nothing AndAlso bvt.Observaciones.ToLower.StartsWith("factura devuelta en") Then
                    Throw New Exception("No se puede devolver una factura ya devuelta.")
                End If

                If bvt.Importe < 0 Then
                    Throw New Exception("No se pueden devolver facturas negativas")
                End If

                ' Only rejects when there are no receipts and the number is Nothing or empty; a
                ' numbered invoice without receipts passes.
                If bvt.recibos.Count = 0 AndAlso bvt.NumeroFactura.NothingAVacio = "" Then
                    Throw New Exception("No se puede devolver una factura que no tiene pagos. Elimínela en su lugar")
                End If

                ' Rejects partial payment: Importe 100 with ImportePendiente 40 throws, while
                ' pendiente 100 (unpaid) or 0 (fully paid) continue.
                If bvt.Importe <> bvt.ImportePendiente And bvt.ImportePendiente <> 0 Then
                    If bvt.NumeroFactura IsNot Nothing AndAlso bvt.NumeroFactura <> "" Then
                        Throw New Exception("No se pueden devolver automáticamente facturas pagadas parcialmente. Genere una factura negativa manualmente con el importe que se devuelve.")
                    Else
                        Throw New Exception("Antes de devolver la factura tiene que ponerla como pagada por cualquier caja.")
                    End If
                End If

                If DXMessageBox.Show($"¿Está seguro de querer devolver la factura con nº de orden: {bvt.idFactura.ToString}?", _
                                     "Atención", _
                                     MessageBoxButton.YesNo, _
                                     MessageBoxImage.Question) = MessageBoxResult.Yes Then
                    Dim ahora = Comun.AhoraMysql(bd)
                    Dim idCaja As Integer
                    ' Box choice falls back in order: the cash-type box of the pupil's academic
                    ' centre, then a box with a fixed description, then the box of the invoice's
                    ' first receipt.
                    If bvt.alumnos IsNot Nothing Then
                        If bd.cajas.Any(Function(x) x.enumeraciones.Codigo = "TIPCAJ.METALICO" And x.idCentroAcademico = bvt.alumnos.idCentroAcademico) Then
                            idCaja = bd.cajas.First(Function(x) x.enumeraciones.Codigo = "TIPCAJ.METALICO" And x.idCentroAcademico = bvt.alumnos.idCentroAcademico).idCaja
                        Else
                            If bd.cajas.Any(Function(x) x.Descripcion = "METÁLICO ANDRÉS") Then
                                idCaja = bd.cajas.First(Function(x) x.Descripcion = "METÁLICO ANDRÉS").idCaja
                            Else
                                idCaja = bvt.recibos.First().idCaja
                            End If
                        End If
                    Else
                        If bd.cajas.Any(Function(x) x.Descripcion = "METÁLICO ANDRÉS") Then
                            idCaja = bd.cajas.First(Function(x) x.Descripcion = "METÁLICO ANDRÉS").idCaja
                        Else
                            idCaja = bvt.recibos.First().idCaja
                        End If
                    End If
                    ' By the check above, a nonzero pending amount here equals the full Importe.
                    If bvt.ImportePendiente <> 0 Then
                        GenerarReciboPago(ahora, idCaja, False)
                    End If
                    ' A separate context lets the same invoice be loaded again and re-inserted
                    ' without touching the entity bound to this control.
                    Using bdnuevo = Utilidades.NuevaConexion(apCL.dcn.BasesDatos(0), False)
                    Dim bvtDif = (From fa In bdnuevo.facturas Where fa.idFactura = bvt.idFactura).First
                    bvtDif.detallesfacturas.Load()
                    ' Marking the loaded invoice and each of its details as Added makes
                    ' SaveChanges insert them as new rows instead of updating the originals.
                    bdnuevo.ObjectStateManager.ChangeObjectState(bvtDif, EntityState.Added)
                    ' Importe is read before the copy is negated, so an invoice of 100 gets a
                    ' receipt of -100 and then itself becomes -100.
                    Dim nrc = New recibos With {.Importe = bvtDif.Importe * -1, .idMovimientoCierre = Nothing, .idMovimientoCierreDevolucion = Nothing, .FechaCreacion = ahora, .FechaGeneracion = ahora, .FechaPago = ahora, .idUsuarioCreador = apCL.dsc.idUsuario, .idUsuarioModificador = apCL.dsc.idUsuario}
                    nrc.idCaja = idCaja
                    nrc.Observaciones = $"Devolución Factura nº orden: {bvt.idFactura.ToString}"
                    bvtDif.recibos.Add(nrc)
                    For Each dtf In bvtDif.detallesfacturas
                        bdnuevo.ObjectStateManager.ChangeObjectState(dtf, EntityState.Added)
                        ' Quantity is negated and Importe recomputed from it: Cantidad 2 at Precio
                        ' 15 becomes -2 and -30.
                        dtf.Cantidad = dtf.Cantidad * -1
                        dtf.Importe = dtf.Cantidad * dtf.Precio
                    Next
                    bvtDif.BaseImponible = bvtDif.BaseImponible * -1
                    bvtDif.ImporteIVA = bvtDif.ImporteIVA * -1
                    bvtDif.ImportePendiente = 0
                    bvtDif.Importe = bvtDif.Importe * -1
                    bvtDif.FechaPago = ahora
                    bvtDif.Observaciones = $"Devolución prefactura nº orden {bvt.idFactura.ToString}"
                    ' Only a copy whose NumeroFactura is neither Nothing nor empty gets a new number from the
                    ' original's series.
                    If bvtDif.NumeroFactura IsNot Nothing AndAlso bvtDif.NumeroFactura <> "" Then
                        ' The number comes from the original's series at the current server time.
                        bvtDif.NumeroFactura = Comun.ObtieneNumeroFactura(bvt.idSerieFactura, ahora)
                        bvtDif.FechaFactura = ahora
                        bvtDif.Observaciones = $"Devolución factura nº {bvt.NumeroFactura}"
                    End If
                    bdnuevo.SaveChanges()
                    Dim ucFact = New ucFactura
                    Dim win As dxwInicio = CType(Window.GetWindow(Me), dxwInicio)
                    ' The copy's idFactura is read after saving, so the control opened in the
                    ' start window's document group shows the newly inserted row.
                    Comun.AbrirUcCL(ucFact, win.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, bvtDif.idFactura, True)
                    If bvtDif.NumeroFactura IsNot Nothing AndAlso bvtDif.NumeroFactura <> "" Then
                        bvt.Observaciones = $"Factura devuelta en factura nº {bvtDif.NumeroFactura}"
                    Else
                        bvt.Observaciones = $"Factura devuelta en prefactura nº orden {bvtDif.idFactura.ToString()}"
                    End If
                    ' Persists only the original's new Observaciones through the main context.
                    bd.SaveChanges()
                    End Using
                End If
            End If
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Atención")
        End Try
    End Sub

    Private Sub tvRecibos_ValidaFila(sender As Object, e As GridRowValidationEventArgs) Handles tvRecibos.ValidateRow
        Dim Fila As recibos = e.Row
        ' A zero Importe shows a message box, sets the row error and marks the row invalid.
        If Fila.Importe = 0 Then
            DXMessageBox.Show("El importe del recibo no puede ser 0", "Error")
            e.SetError("El importe del recibo no puede ser 0")
            e.IsValid = False
        End If
    End Sub

    Private Sub TvDetalle_ValidateRow(sender As Object, e As GridRowValidationEventArgs)
        Dim Fila As detallesfacturas = e.Row
        ' Same rule for detail lines: Cantidad 0 is refused before the row is accepted.
        If Fila.Cantidad = 0 Then
            DXMessageBox.Show("La Cantidad no puede ser 0", "Error")
            e.SetError("La Cantidad no puede ser 0")
            e.IsValid = False
        End If
    End Sub

    Private Sub apCL_DespuesEliminar(sender As Object) Handles apCL.DespuesEliminar
        ' Runs after the controller deletes, calling ActualizaProducto with the main context for
        ' each entry in PrsElim.
        For Each itm In PrsElim
            itm.ActualizaProducto(bd)
        Next
    End Sub

#End Region ' Controles


End Class
