' Stand-in for PKICOAS (the maker's exception library, not in the repository): TSException, the
' error a screen throws with a code (e.g. "PERMISO_DENEGADO") when a record may not be opened.
Namespace PKICOAS

    Public Class TSException
        Inherits Exception

        Public Sub New(Mensaje As String, Codigo As String, Datos As Object)
            MyBase.New(Mensaje)
        End Sub
    End Class

End Namespace
