Namespace GBasic

    ''' <summary>
    ''' A ticket criterion split into its code and usage: "CODE/usage" gives Code CODE and Usage
    ''' usage; a text without a usage gives an empty Code and the text itself as Usage.
    ''' </summary>
    Public Class GTicketCodeUsage

        Public Code As String = ""
        Public Usage As Object

        Public Sub New(ByVal code As String, ByVal text As String)
            Dim i As Integer = (text & "").LastIndexOf("/"c)
            If i > 0 AndAlso IsNumeric(text.Substring(i + 1)) Then
                Me.Code = text.Substring(0, i)
                Usage = CInt(text.Substring(i + 1))
            Else
                Me.Code = code
                Usage = text
            End If
        End Sub

    End Class

End Namespace
