Namespace GInvoicing

    Public Class GIGlobal

    End Class

End Namespace
