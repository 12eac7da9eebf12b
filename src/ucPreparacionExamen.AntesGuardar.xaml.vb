' Stops a newly added exam preparation from being saved when its date is before today, cancelling
' the save and recording a critical validation error attached to the HoraInicio control.
Imports DevExpress.Mvvm.Native
Imports DevExpress.Xpf.Grid.LookUp
Imports DevExpress.Xpf.Core
Imports DevExpress.Data
Imports tsl5
Imports tsWPF

Partial Public Class ucPreparacionExamen
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin

    Private Sub apCL_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable) Handles apCL.AntesGuardar

        Dim fila As bdGarlaVan.preparacionesexamenes = apCL.DataContext
        ' Only runs in add mode; a record with no date, or an edited one with a past date, passes
        ' unchecked.
        If apCL.Estado = EstadosCablin.Agregar AndAlso fila.Fecha IsNot Nothing AndAlso fila.Fecha < Date.Today Then
            Dim ev As New ErrorValidacion("almacenar-fecha", HoraInicio, "La Fecha no puede ser anterior a la de Hoy", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
            Cancelar = True
            apCL.ErroresValidacion.AgregaError(ev, Nothing)
        End If
    End Sub

End Class
