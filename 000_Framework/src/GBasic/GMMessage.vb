Namespace GBasic

    ''' <summary>
    ''' A message file: an .mdb database whose table Message holds the numbered texts of each group
    ''' (Domain, Code, Message). Init reads it whole; FindMessage gives one text, FindFirstMessage and
    ''' FindNextMessage walk a group in the order of its numbers.
    ''' </summary>
    Public Class GMMessage

        Private ReadOnly mGroups As New Dictionary(Of Integer, SortedList(Of Integer, String))
        Private mGroup As SortedList(Of Integer, String)
        Private mNext As Integer

        ''' <summary>Reads the message file; False (GB.Error filled) when it cannot be read.</summary>
        Public Function Init(ByVal path As String) As Boolean
            Dim db As New GMDBDAO
            Dim rs As DAO.Recordset = Nothing
            Dim n As Integer
            mGroups.Clear()
            Init = db.Init(path)
            If Init Then Init = db.ExecuteQueryWithResult("SELECT Domain, Code, Message FROM Message", rs, n)
            If Init Then
                Do While Not rs.EOF
                    Dim domain As Integer = CInt(rs.Fields("Domain").Value)
                    If Not mGroups.ContainsKey(domain) Then mGroups.Add(domain, New SortedList(Of Integer, String))
                    mGroups(domain)(CInt(rs.Fields("Code").Value)) = CStr(rs.Fields("Message").Value)
                    rs.MoveNext()
                Loop
            End If
            GMDBDAO.SafeCloseResult(rs)
            db.Dispose()
        End Function

        ''' <summary>The text of number code in group domain; "" when the file has none.</summary>
        Public Function FindMessage(ByVal domain As Integer, ByVal code As Integer) As String
            Dim group As SortedList(Of Integer, String) = Nothing
            Dim text As String = Nothing
            If mGroups.TryGetValue(domain, group) AndAlso group.TryGetValue(code, text) Then Return text
            Return ""
        End Function

        ''' <summary>The first message of group domain into message; False when the group has none.</summary>
        Public Function FindFirstMessage(ByVal domain As Integer, ByRef message As GMessage) As Boolean
            mGroup = Nothing
            mGroups.TryGetValue(domain, mGroup)
            mNext = 0
            Return FindNextMessage(message)
        End Function

        ''' <summary>The next message of the group FindFirstMessage opened; False after the last.</summary>
        Public Function FindNextMessage(ByRef message As GMessage) As Boolean
            If mGroup Is Nothing OrElse mNext >= mGroup.Count Then Return False
            If message Is Nothing Then message = New GMessage
            message.Code = mGroup.Keys(mNext)
            message.Message = mGroup.Values(mNext)
            mNext += 1
            Return True
        End Function

    End Class

End Namespace
