Namespace GGGUISale

    Public Class GSCashStateControl

    End Class

End Namespace
