Namespace GData

    Public Class GDataProxy

    End Class

End Namespace
