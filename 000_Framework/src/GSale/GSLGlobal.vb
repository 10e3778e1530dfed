Namespace GSale

    Public Class GSLGlobal

    End Class

End Namespace
