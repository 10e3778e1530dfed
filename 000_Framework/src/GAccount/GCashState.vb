Namespace GAccount

    Public Class GCashState

    End Class

End Namespace
