Namespace GGGUISale

    Public Class GGUISale

    End Class

End Namespace
