Namespace GSDControl

    Public Class GAccessControl

    End Class

End Namespace
