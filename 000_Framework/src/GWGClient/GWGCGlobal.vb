Namespace GWGClient

    Public Class GWGCGlobal

    End Class

End Namespace
