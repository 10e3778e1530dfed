Namespace GTransmission

    Public Class GTGlobal

    End Class

End Namespace
