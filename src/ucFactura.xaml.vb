' Part of an invoice user control: a handler on the apCL header/line component vets each invoice
' deletion before it happens, working against the shared bd entity context. A numbered invoice or
' one with receipts is refused outright. Otherwise the user must give a reason in a dialog, from
' which a notification subject and a body listing every line, the total and the deleting user are
' built and passed to Comun.GeneraRegistroCorreo. Only when no error message was collected are the
' invoice's line products copied into PrsElim.
#Region "Imports"
Imports DevExpress.Xpf.Core
Imports System.Data.Objects
Imports System.Data.Objects.SqlClient
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Editors.Settings
Imports bdGarlaVan
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.LayoutControl
Imports System.Drawing.Printing
#End Region

Partial Public Class ucFactura
    Inherits System.Windows.Controls.UserControl
    Implements tsWPF.IApCabLin

#Region "Declaraciones"
    'Datos
    Dim bd As m3academiaEntities
    ''' <summary>
    ''' Filled with the product of each invoice line only when a deletion is allowed to go ahead.
    ''' </summary>
    Dim PrsElim As List(Of productos)

    'Para el tratamiento de factura
    Friend idAlumno As Integer? = Nothing
    Friend idCliente As Integer? = Nothing
    Friend idMatricula As Integer? = Nothing
#End Region

#Region "ApCabLin"

    ''' <summary>
    ''' Cancelar and MensajesError are ByRef, so setting them here is how the deletion gets vetoed
    ''' and the reason reported.
    ''' </summary>
    Private Sub apCL_AntesEliminar(ByVal sender As Object, ByVal e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As System.Collections.Hashtable) Handles apCL.AntesEliminar
        Dim fa As facturas = apCL.DataContext
        Dim Mensajes As New Hashtable
        ' Either condition on its own blocks the deletion; both are evaluated because Or does not
        ' short-circuit.
        If fa.NumeroFactura IsNot Nothing Or fa.recibos.Count > 0 Then
            Mensajes.Add("ALMACENAR-ELIMINAR_PROHIBIDO", "No se pueden eliminar facturas ya numeradas o con recibos pagados. Realice una nueva con importe negativo.")
            Cancelar = True
        Else

            'Vamos a pedir el motivo de la eliminación.
            Dim dlgMotivoEliminacion As New dxwMotivoEliminacionFra
            ' ShowDialog returns a nullable Boolean, so a dialog closed without a result falls
            ' through to the cancelled branch.
            If dlgMotivoEliminacion.ShowDialog Then

                Dim MotivoCorreo As String
                Dim DetalleCorreo As String

                MotivoCorreo = "La factura con Nº Orden " & fa.idFactura & " Fecha Emisión " & fa.FechaEmision.Value.ToString("dd/MM/yyyy") & " de " & fa.RazonSocial
                ' A month of 3 appends " Mensualidad 3"; a missing month or 0 adds nothing.
                If fa.Mes.HasValue AndAlso fa.Mes > 0 Then MotivoCorreo &= " Mensualidad " & fa.Mes.ToString
                ' The student's name is added only when it differs from the billed name, ignoring
                ' case.
                If fa.idAlumno.HasValue AndAlso fa.RazonSocial.ToUpper <> fa.alumnos.NombreCompletoMayusculas.ToUpper Then MotivoCorreo &= " (Alumno: " & fa.alumnos.NombreCompleto.ToUpper & ")"
                MotivoCorreo &= "  ha sido eliminada."

                DetalleCorreo = MotivoCorreo & vbNewLine & dlgMotivoEliminacion.teMotivo.EditValue.ToString

                'Obtenemos todo el detalle de la factura.
                DetalleCorreo &= vbNewLine & "Detalle: " & vbNewLine
                For Each pnf As detallesfacturas In fa.detallesfacturas
                    ' Amounts are formatted as currency with two decimals in the current culture.
                    DetalleCorreo &= pnf.productos.Descripcion & " " & pnf.Concepto & " Cantidad: " & pnf.Cantidad & " Precio: " & pnf.Precio.ToString("c2") & " Importe: " & pnf.Importe.ToString("c2") & vbNewLine
                Next

                ' The total comes from the invoice's own Importe, not from summing the lines
                ' above.
                DetalleCorreo &= vbNewLine & "Total Factura: " & fa.Importe.ToString("c2")

                DetalleCorreo &= vbNewLine & "Eliminado por: " & bd.usuarios.First(Function(x) x.idUsuario = dsc.idUsuario).Nombre

                ' Nos preparamos para mandar un correo.
                Dim cco As cuentascorreo = bd.cuentascorreo.First(Function(X) X.Codigo = "INFO")

                ' The INFO account is passed both as the sending account and as the recipient
                ' address.
                Comun.GeneraRegistroCorreo(bd, MotivoCorreo, DetalleCorreo, cco, cco.CuentaCorreo, "", Nothing, Nothing, 0, "ELIMINACION_FACTURA", Nothing)

            Else
                Mensajes.Add("ALMACENAR-ELIMINAR_PROHIBIDO", "Eliminación Cancelada.")
                Cancelar = True
            End If

        End If

        ' Both veto branches add the same message key, but they exclude each other, so the
        ' Hashtable never receives a duplicate.
        If Mensajes.Count > 0 Then
            MensajesError = Mensajes
            Cancelar = True
        Else
            'Si no se han guardado las líneas de la factura los datos recuperados de la BD, los ponemos a eliminar.
            PrsElim = fa.detallesfacturas.Select(Function(x) x.productos).ToList()
        End If
    End Sub

#End Region

End Class
