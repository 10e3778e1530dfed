Namespace GStock

    Public Class GGStock

    End Class

End Namespace
