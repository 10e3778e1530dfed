Namespace GInvoicing

    Public Class GGInvoicing

    End Class

End Namespace
