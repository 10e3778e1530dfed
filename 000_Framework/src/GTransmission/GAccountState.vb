Namespace GTransmission

    Public Class GAccountState

    End Class

End Namespace
