Imports System.Globalization
Imports System.IO
Imports System.Text

Namespace GBasic

    ''' <summary>
    ''' An ini file ([Section] then Key=Value lines), read and written in managed code as the Win32
    ''' profile functions do: sections and keys ignore case, values are trimmed and lose surrounding
    ''' double quotes, a write replaces the key in place or adds it (and its section) at the end.
    ''' The file is read again on each call. Files with a byte-order mark (UTF-16 or UTF-8) are read
    ''' and written back in that encoding, others in ANSI (Windows-1252).
    ''' </summary>
    Public Class GConfig

        Private Shared ReadOnly Ansi As Encoding = Encoding.GetEncoding(1252)
        Private Shared ReadOnly DateFormats() As String = {"yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd", "dd/MM/yyyy HH:mm:ss", "dd/MM/yyyy"}

        Private mPath As String = ""

        Public Sub New()
        End Sub

        Public Sub New(ByVal path As String)
            Init(path)
        End Sub

        ''' <summary>Names the file to work on; True when it is there.</summary>
        Public Function Init(ByVal path As String) As Boolean
            mPath = If(path, "")
            Return File.Exists(mPath)
        End Function

        ''' <summary>
        ''' The value of key in section, or defaultValue and False when the key (or the file) is
        ''' missing; with setError a missing key is also put in GB.Error.
        ''' </summary>
        Public Function ReadString(ByVal section As String, ByVal key As String, ByVal defaultValue As String, ByRef value As String, Optional ByVal setError As Boolean = False) As Boolean
            Dim found As String = Find(section, key)
            If found Is Nothing Then
                value = defaultValue
                If setError Then GBGlobal.GB.Error.InitWithString("Key not found", GDeclaration.EErrorLevel.EError, "GConfig", "ReadString", mPath & " [" & section & "] " & key)
                Return False
            End If
            value = found
            Return True
        End Function

        Public Function ReadInteger(ByVal section As String, ByVal key As String, ByVal defaultValue As Short, ByRef value As Short) As Boolean
            Dim n As Short
            If Short.TryParse(Find(section, key), NumberStyles.Integer, CultureInfo.InvariantCulture, n) Then
                value = n
                Return True
            End If
            value = defaultValue
            Return False
        End Function

        Public Function ReadLong(ByVal section As String, ByVal key As String, ByVal defaultValue As Integer, ByRef value As Integer) As Boolean
            Dim n As Integer
            If Integer.TryParse(Find(section, key), NumberStyles.Integer, CultureInfo.InvariantCulture, n) Then
                value = n
                Return True
            End If
            value = defaultValue
            Return False
        End Function

        ''' <summary>Takes 1 / 0 as well as True / False.</summary>
        Public Function ReadBoolean(ByVal section As String, ByVal key As String, ByVal defaultValue As Boolean, ByRef value As Boolean) As Boolean
            Select Case LCase(Find(section, key))
                Case "1", "true"
                    value = True
                Case "0", "false"
                    value = False
                Case Else
                    value = defaultValue
                    Return False
            End Select
            Return True
        End Function

        ''' <summary>Reads a date written as yyyy-MM-dd[ HH:mm:ss] (WriteDate's form) or dd/MM/yyyy[ HH:mm:ss].</summary>
        Public Function ReadDate(ByVal section As String, ByVal key As String, ByRef value As Date) As Boolean
            Dim d As Date
            Dim s As String = Find(section, key)
            If s Is Nothing OrElse Not Date.TryParseExact(s, DateFormats, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return False
            value = d
            Return True
        End Function

        ''' <summary>
        ''' Every Key=Value line of the section in file order, 0-based: count, labels (keys) and
        ''' values. False when the section is not there.
        ''' </summary>
        Public Function ReadSection(ByVal section As String, ByRef count As Short, ByRef labels() As String, ByRef values() As String) As Boolean
            Dim keys As New List(Of String), vals As New List(Of String)
            Dim inSection As Boolean, exists As Boolean
            For Each line As String In ReadLines(Nothing)
                Dim name As String = SectionName(line)
                If name IsNot Nothing Then
                    inSection = String.Equals(name, section, StringComparison.OrdinalIgnoreCase)
                    exists = exists Or inSection
                ElseIf inSection AndAlso line.IndexOf("=") > 0 AndAlso Not line.TrimStart().StartsWith(";") Then
                    keys.Add(line.Substring(0, line.IndexOf("=")).Trim())
                    vals.Add(CleanValue(line.Substring(line.IndexOf("=") + 1)))
                End If
            Next
            count = CShort(keys.Count)
            labels = keys.ToArray()
            values = vals.ToArray()
            Return exists
        End Function

        Public Function WriteString(ByVal section As String, ByVal key As String, ByVal value As String) As Boolean
            Return Write(section, key, If(value, ""))
        End Function

        Public Function WriteLong(ByVal section As String, ByVal key As String, ByVal value As Integer) As Boolean
            Return Write(section, key, value.ToString(CultureInfo.InvariantCulture))
        End Function

        Public Function WriteDouble(ByVal section As String, ByVal key As String, ByVal value As Double) As Boolean
            Return Write(section, key, value.ToString("R", CultureInfo.InvariantCulture))
        End Function

        Public Function WriteDate(ByVal section As String, ByVal key As String, ByVal value As Date) As Boolean
            Return Write(section, key, value.ToString(DateFormats(0), CultureInfo.InvariantCulture))
        End Function

        Public Function WriteBoolean(ByVal section As String, ByVal key As String, ByVal value As Boolean) As Boolean
            Return Write(section, key, If(value, "True", "False"))
        End Function

        ''' <summary>The trimmed value of key in section, Nothing when it is not there.</summary>
        Private Function Find(ByVal section As String, ByVal key As String) As String
            Dim inSection As Boolean
            For Each line As String In ReadLines(Nothing)
                Dim name As String = SectionName(line)
                If name IsNot Nothing Then
                    inSection = String.Equals(name, section, StringComparison.OrdinalIgnoreCase)
                ElseIf inSection AndAlso KeyIs(line, key) Then
                    Return CleanValue(line.Substring(line.IndexOf("=") + 1))
                End If
            Next
            Return Nothing
        End Function

        Private Function Write(ByVal section As String, ByVal key As String, ByVal value As String) As Boolean
            Dim enc As Encoding = Nothing
            Dim lines As List(Of String) = ReadLines(enc)
            Dim inSection As Boolean, sectionEnd As Integer = -1
            For i As Integer = 0 To lines.Count - 1
                Dim name As String = SectionName(lines(i))
                If name IsNot Nothing Then
                    inSection = String.Equals(name, section, StringComparison.OrdinalIgnoreCase)
                    If inSection Then sectionEnd = i + 1
                ElseIf inSection AndAlso KeyIs(lines(i), key) Then
                    lines(i) = lines(i).Substring(0, lines(i).IndexOf("=")) & "=" & value
                    sectionEnd = -2
                    Exit For
                ElseIf inSection AndAlso lines(i).Trim() <> "" Then
                    sectionEnd = i + 1
                End If
            Next
            If sectionEnd >= 0 Then
                lines.Insert(sectionEnd, key & "=" & value)
            ElseIf sectionEnd = -1 Then
                If lines.Count > 0 AndAlso lines(lines.Count - 1).Trim() <> "" Then lines.Add("")
                lines.Add("[" & section & "]")
                lines.Add(key & "=" & value)
            End If
            Try
                File.WriteAllText(mPath, String.Join(vbCrLf, lines) & vbCrLf, enc)
                Return True
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                GBGlobal.GB.Error.InitWithString(ex.Message, GDeclaration.EErrorLevel.EError, "GConfig", "Write", mPath)
                Return False
            End Try
        End Function

        ''' <summary>The file's lines (none when it is missing) and the encoding to write it back in.</summary>
        Private Function ReadLines(ByRef enc As Encoding) As List(Of String)
            enc = Ansi
            If Not File.Exists(mPath) Then Return New List(Of String)
            Using r As New StreamReader(mPath, Ansi, True)
                Dim text As String = r.ReadToEnd()
                enc = r.CurrentEncoding
                Dim lines As New List(Of String)(text.Replace(vbCrLf, vbLf).Split(ChrW(10)))
                If lines(lines.Count - 1) = "" Then lines.RemoveAt(lines.Count - 1)
                Return lines
            End Using
        End Function

        ''' <summary>The name of a [Section] line, Nothing for any other line.</summary>
        Private Shared Function SectionName(ByVal line As String) As String
            Dim s As String = line.Trim()
            If s.StartsWith("[") AndAlso s.EndsWith("]") Then Return s.Substring(1, s.Length - 2).Trim()
            Return Nothing
        End Function

        Private Shared Function KeyIs(ByVal line As String, ByVal key As String) As Boolean
            Dim i As Integer = line.IndexOf("=")
            Return i > 0 AndAlso Not line.TrimStart().StartsWith(";") AndAlso String.Equals(line.Substring(0, i).Trim(), key, StringComparison.OrdinalIgnoreCase)
        End Function

        Private Shared Function CleanValue(ByVal s As String) As String
            s = s.Trim()
            If s.Length >= 2 AndAlso s.StartsWith("""") AndAlso s.EndsWith("""") Then s = s.Substring(1, s.Length - 2)
            Return s
        End Function

    End Class

End Namespace
