Namespace GAccount

    Public Class GGAccount

    End Class

End Namespace
