Namespace GBasic

    ''' <summary>One numbered text of a message file: its number in the group and its text.</summary>
    Public Class GMessage

        Public Code As Integer
        Public Message As String = ""

    End Class

End Namespace
