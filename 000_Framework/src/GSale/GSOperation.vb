Namespace GSale

    Public Class GSOperation

    End Class

End Namespace
