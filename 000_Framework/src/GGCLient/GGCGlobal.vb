Namespace GGCLient

    Public Class GGCGlobal

    End Class

End Namespace
