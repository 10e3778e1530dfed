''' <summary>The message sections of the crowds book: waiting texts, header texts, its own labels.</summary>
Public Class Message

    Public Enum EMType
        EMData = 0
        EMInfo = 1
        EMLabel = 33
    End Enum

End Class
