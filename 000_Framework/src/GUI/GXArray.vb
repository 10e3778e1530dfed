Namespace GUI

    Public Class GXArray

    End Class

End Namespace
