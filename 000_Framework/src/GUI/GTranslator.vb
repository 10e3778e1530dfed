Imports GBasic

Namespace GUI

    ''' <summary>
    ''' GUI's own texts (GU.Translator): the captions every form shares (OK, Cancel, Close...), read
    ''' from GUI's message file by GU.Init, group 1 numbered as EGGUIDglobalMessages.
    ''' </summary>
    Public Class GTranslator

        Private Const GlobalGroup As Integer = 1

        Private ReadOnly mMessages As New GMMessage

        Friend Function Init(ByVal path As String) As Boolean
            Return mMessages.Init(path)
        End Function

        ''' <summary>The text of a global message; "" when the file has none.</summary>
        Public Function GetGlobalMessage(ByVal message As EGGUIDglobalMessages) As String
            Return mMessages.FindMessage(GlobalGroup, message)
        End Function

        ''' <summary>
        ''' A caption as plain text for a title: without its access-key marks (&amp;, &amp;&amp; giving
        ''' one &amp;) and without a closing colon or ellipsis ("&amp;Photo path :" gives "Photo path").
        ''' </summary>
        Public Function GetCleanMessage(ByVal text As String) As String
            Dim s As String = Replace(Replace(Replace(text & "", "&&", ChrW(0)), "&", ""), ChrW(0), "&")
            Return Trim(s).TrimEnd(":"c, "."c, " "c)
        End Function

    End Class

End Namespace
