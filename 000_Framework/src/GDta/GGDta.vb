Namespace GDta

    Public Class GGDta

    End Class

End Namespace
