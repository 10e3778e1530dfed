Namespace GAccount

    Public Class GAGlobal

    End Class

End Namespace
