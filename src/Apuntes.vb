' Holds one cash-book line for display: its entry and exit amounts are kept as text, and it has an
' optional receipt number and supervision date.
#Region " Imports "

Imports System.Xaml
Imports bdGarlaVan

#End Region

Class Apuntes
    Public Property idApunte As Object
    Public Property Caja As String

    Public Property idMovimientoORecibo As Integer
    Public Property Descripcion As String
    Public Property ImporteEntrada As String
    Public Property ImporteSalida As String
    Public Property Fecha As Date
    Public Property NumeroRecibo As Integer?
    Public Property Tipo As Utilidades.TipoMovimiento
    ''' <summary>
    ''' Computed on every read from Tipo through the Movimientos lookup, so it always matches the
    ''' current Tipo.
    ''' </summary>
    Public ReadOnly Property DescripcionTipoMovimiento As String
        Get

            Return bdGarlaVan.Movimientos.ObtieneDescripcionTipoMovimiento(Tipo)

        End Get
    End Property
    Public Property Usuario As String
    Public Property FechaSupervision As Date?


End Class
