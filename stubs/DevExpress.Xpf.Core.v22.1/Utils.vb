' Stand-in for DevExpress.Utils, DevExpress.Data and DevExpress.XtraEditors.DXErrorProvider
' (DevExpress.Data.v22.1): the shared enums and event data the project's files name.
Namespace DevExpress.Utils

    Public Enum DefaultBoolean
        [True] = 0
        [False] = 1
        [Default] = 2
    End Enum

End Namespace

Namespace DevExpress.Data

    ''' <summary>Data of a grid's CustomSummary event.</summary>
    Public Class CustomSummaryEventArgs
        Inherits EventArgs
    End Class

End Namespace

Namespace DevExpress.XtraEditors.DXErrorProvider

    Public Enum ErrorType
        Critical
    End Enum

End Namespace
