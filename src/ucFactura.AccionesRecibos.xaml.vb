' Handles invoice printing, receipt-generation and grid events for the invoice user control.
' Printing with the FACTURA template first gives an unnumbered invoice a series, date and number.
' It then saves pending changes and sends the invoice to a report or a mail-merge, chosen by the
' template's group code. Receipt edits and deletions of detail or receipt rows recalculate totals.
' Deleting a receipt already included in a cash close is cancelled.
Imports bdGarlaVan
Imports tsl5.Extensiones.StringExtensions
Imports System.Data.Entity
Imports System.Windows
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Grid.Native
Imports tsWPF


Partial Public Class ucFactura
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin


    Private Sub ApCablin_ImprimirPlantilla(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idPlantilla As Integer) Handles apCL.ImprimirPlantilla
        Try
            Dim plantilla As plantillas
            Dim factura As facturas

            With bd.plantillas
                ' OverwriteChanges makes the query reload the template from the database,
                ' replacing any cached values.
                .MergeOption = System.Data.Objects.MergeOption.OverwriteChanges
                factura = apCL.DataContext
                ' First throws when no template has this id, and the Catch shows that message.
                plantilla = .Where(Function(x) x.idPlantilla = idPlantilla).First
            End With

            ' Only invoices still without a number are numbered, and only for the FACTURA template
            ' code.
            If plantilla.Codigo = "FACTURA" And factura.NumeroFactura.NothingAVacio = "" Then
                ' Takes the series of the first cash register with a series in the invoice's
                ' academic centre. If the invoice has no centre or no such register exists, it
                ' uses a register of the fixed centre description. First throws if neither exists.
                Dim idSerie As Integer = If(factura.idCentroAcademico.HasValue AndAlso bd.cajas.Any(Function(x) x.idSerieFactura.HasValue AndAlso x.idCentroAcademico = factura.idCentroAcademico), bd.cajas.First(Function(x) x.idSerieFactura.HasValue AndAlso x.idCentroAcademico = factura.idCentroAcademico).idSerieFactura.Value, bd.cajas.First(Function(x) x.idSerieFactura.HasValue AndAlso x.centrosacademicos.Descripcion = "LOS PALACIOS").idSerieFactura.Value)
                Dim ultimaFecha As Date = ObtieneUltimaFechaFactura(bd, idSerie)
                Dim ahora As Date = AhoraMysql(bd)
                ' Keeps numbering chronological: if the series' last invoice date is later than
                ' the database time, that last date is reused.
                Dim fecha As Date = If(ahora > ultimaFecha, ahora, ultimaFecha)
                factura.FechaFactura = fecha
                factura.idSerieFactura = idSerie
                factura.NumeroFactura = ObtieneNumeroFactura(factura.idSerieFactura, fecha, False)
            End If

            Dim codigoGrupo As String = plantilla.enumeraciones.Codigo
            Dim continuar As Boolean = True

            If apCL.ContenedorCL.btGuardar.IsEnabled Then
                ' Printing continues only when Guardar returns False.
                continuar = Not apCL.Guardar(Nothing, Nothing, False, False)
            End If

            If continuar Then
                Dim objetos As New List(Of facturas)
                objetos.Add(factura)

                ' Any other group code prints nothing.
                Select Case codigoGrupo
                    Case "GRUPLA.AV-FACTURAS"
                        Informes.ImprimeInforme(plantilla, objetos)
                    Case "GRUPLA.FACTURAS"
                        CombinacionCorrespondencia.Utilidades.ImprimePlantillaFusionada(plantilla, CombinacionCorrespondencia.Utilidades.ObtieneCCfacturas(objetos), False)
                End Select
            End If
        Catch Ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(Ex.Message, "Atención", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub tvRecibos_RowUpdated(sender As Object, e As RowEventArgs) Handles tvRecibos.RowUpdated
        Dim rec As recibos = e.Row

        ' Clearing the return date also clears the return reason, so a reason never stays without
        ' a date.
        If rec.FechaDevolucion Is Nothing Then
            rec.idMotivoDevolucion = Nothing
        End If

        CalculaTotales()
    End Sub

    Private Sub apCL_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles apCL.EjecutarAccion
        Try
            'Corregimos posibles errores de GC
            tvDetalle.CommitEditing()
            tvRecibos.CommitEditing()

            Dim objeto As facturas = apCL.DataContext

            ' Receipts whose amounts sum to zero count as no receipts, so generation is still
            ' allowed.
            If objeto.recibos.Count = 0 Or objeto.recibos.Sum(Function(x) x.Importe) = 0 Then
                GenerarReciboPago(AhoraMysql(bd), idAccion, True)
            Else
                DevExpress.Xpf.Core.DXMessageBox.Show("No puede utilizar esta opción si ya tiene generado algún recibo. Vaya a la parte de recibos y especifique los datos del nuevo recibo.", "Atención")
            End If
        Catch ex As Exception
            ' Logs the exception under the GenerarReciboPago label before showing it.
            GeneraRegistroCorreoExcepcion(bd, ex, "GenerarReciboPago", Nothing)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub gcDetalle_DespuesEliminar(gc As tsGridControl) Handles gcDetalle.DespuesEliminar
        CalculaTotales()
    End Sub

    Private Sub gcRecibos_AntesEliminar(gc As tsGridControl, ByRef Cancelar As Boolean) Handles gcRecibos.AntesEliminar
        Dim rec As recibos = gc.CurrentItem

        ' A receipt linked to a cash-close movement is kept by setting the ByRef Cancelar flag.
        If rec.idMovimientoCierre.HasValue Then
            DevExpress.Xpf.Core.DXMessageBox.Show("No se puede eliminar un recibo que ya fue incluido en el cierre de caja", "Atención")
            Cancelar = True
        End If
    End Sub

    Private Sub gcRecibos_DespuesEliminar(gc As tsGridControl) Handles gcRecibos.DespuesEliminar
        CalculaTotales()
    End Sub
End Class
