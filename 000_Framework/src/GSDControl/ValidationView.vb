Namespace GSDControl

    ''' <summary>The answer of the access control to a connection: Value is True when it is reached.</summary>
    Public Class ValidationView

        Public Value As Boolean

    End Class

End Namespace
