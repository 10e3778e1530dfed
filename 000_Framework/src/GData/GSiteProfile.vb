Namespace GData

    Public Class GSiteProfile

    End Class

End Namespace
