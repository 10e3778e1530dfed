Namespace GUIGeski

    Public Class GUIGlobal

    End Class

End Namespace
