Namespace GSale

    Public Class GSCashState

    End Class

End Namespace
