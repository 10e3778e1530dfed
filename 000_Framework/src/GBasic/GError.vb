Namespace GBasic

    ''' <summary>
    ''' The last error of a component: where it happened (Class, Method), its text (message), its
    ''' level and what goes with it (Info, Details, ErrNumber, ErrSource). GB.Error is the one object
    ''' the components share; each failing call fills it for the caller to show or log.
    ''' </summary>
    Public Class GError

        Public [Class] As String = ""
        Public Method As String = ""
        Public Info As String = ""
        Public Details As String = ""
        Public ErrSource As String = ""
        Public ErrNumber As Integer
        Public Level As GDeclaration.EErrorLevel
        ''' <summary>The text, with the group (Domain) and number it was taken from.</summary>
        Public message As New GMessage
        Public Domain As Integer

        ''' <summary>
        ''' Fills the error from message number code of group domain of a message file (a GMMessage,
        ''' reached late-bound through its FindMessage).
        ''' </summary>
        Public Sub Init(ByVal messages As Object, ByVal domain As Integer, ByVal code As Integer, ByVal level As GDeclaration.EErrorLevel, Optional ByVal cls As String = "", Optional ByVal method As String = "", Optional ByVal info As String = "", Optional ByVal details As String = "", Optional ByVal errNumber As Integer = 0, Optional ByVal source As String = "")
            Dim text As String = CStr(messages.FindMessage(domain, code))
            InitWithString(text, level, cls, method, info, details, errNumber, source)
            Me.Domain = domain
            message.Code = code
        End Sub

        ''' <summary>Fills the error from a text of its own (no message file).</summary>
        Public Sub InitWithString(ByVal text As String, Optional ByVal level As GDeclaration.EErrorLevel = GDeclaration.EErrorLevel.EError, Optional ByVal cls As String = "", Optional ByVal method As String = "", Optional ByVal info As String = "", Optional ByVal details As String = "", Optional ByVal errNumber As Integer = 0, Optional ByVal source As String = "")
            message = New GMessage
            message.Message = If(text, "")
            Domain = 0
            Me.Level = level
            [Class] = If(cls, "")
            Me.Method = If(method, "")
            Me.Info = If(info, "")
            Me.Details = If(details, "")
            Me.ErrNumber = errNumber
            ErrSource = If(source, "")
        End Sub

        ''' <summary>One line for a log: "Class.Method: message (info) [details] #number".</summary>
        Public Overrides Function ToString() As String
            Dim s As String = [Class] & "." & Method & ": " & message.Message
            If Info <> "" Then s &= " (" & Info & ")"
            If Details <> "" Then s &= " [" & Details & "]"
            If ErrNumber <> 0 Then s &= " #" & ErrNumber
            Return s
        End Function

    End Class

End Namespace
