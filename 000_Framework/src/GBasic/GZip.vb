Imports System.IO
Imports System.IO.Compression
Imports System.Text

Namespace GBasic

    ''' <summary>
    ''' Zip archives, with the options of the Info-ZIP library the code was written for: files given
    ''' as a list of quoted paths or patterns, recursion, names relative to each pattern's folder,
    ''' exclusions, a compression factor and an archive comment (the tag the archive carries).
    ''' Results are Info-ZIP return codes: 0 done, 2 bad archive, 9 archive not found, 12 nothing to
    ''' do, 15 archive not created, 18 a file not read, 50 disk error.
    ''' ZipRenameCallback lets the caller change each entry's name before it is stored.
    ''' </summary>
    Public Class GZip

        Public Const ZE_OK As Short = 0
        Public Const ZE_FORM As Short = 2
        Public Const ZE_FIND As Short = 9
        Public Const ZE_NONE As Short = 12
        Public Const ZE_CREAT As Short = 15
        Public Const ZE_OPEN As Short = 18
        Public Const ZE_DISK As Short = 50

        ''' <summary>
        ''' Raised for each file before it is stored: ItemName (with /) may be changed, iDate / iTime
        ''' (DOS date and time) and lAttrib are the file's; OrigItemName is its full path (with /, so a
        ''' network path begins with //). rc other than 0 leaves the file out.
        ''' </summary>
        Public Event ZipRenameCallback(ByRef ItemName As String, ByRef iDate As Integer, ByRef iTime As Integer, ByRef lAttrib As Integer, ByRef OrigItemName As String, ByRef rc As Integer)

        ''' <summary>
        ''' Puts in zipFile the files that files names (quoted paths or patterns, space-separated).
        ''' recursePatterns matches each pattern in every folder below its own; recurseFolders (zip -r)
        ''' takes whole folders that match, and a wildcard pattern's files in every folder below;
        ''' relative stores names from the pattern's folder down, otherwise the full path without its
        ''' root. exclude holds patterns of names left out. comment is written as the archive comment.
        ''' append adds to an archive that is there instead of making a new one. The password is not used: System.IO.Compression does not encrypt.
        ''' </summary>
        Public Function ZIPFiles(ByVal comment As String, ByVal files As String, ByVal zipFile As String, ByVal recursePatterns As Boolean, ByVal recurseFolders As Boolean, ByVal relative As Boolean, ByVal exclude As String, ByVal password As String, ByVal factor As GDeclaration.EZipFactor, ByVal append As Boolean) As Short
            Dim names As New List(Of String), sources As New List(Of String)
            For Each pattern As String In SplitList(files)
                pattern = GGBasic.NativePath(pattern)
                Dim folder As String = Path.GetDirectoryName(pattern)
                If folder = "" Then folder = "."
                Dim mask As String = Path.GetFileName(pattern)
                Dim found As List(Of String) = GDirectory.ListFiles(folder, mask, recursePatterns OrElse (recurseFolders AndAlso mask.IndexOfAny("*?".ToCharArray()) >= 0))
                If recurseFolders Then
                    For Each d As String In GDirectory.SubFolders(folder)
                        If GGBasic.MaskMatches(Path.GetFileName(d), mask) Then found.AddRange(GDirectory.ListFiles(d, "*", True))
                    Next
                End If
                For Each f As String In found
                    Dim name As String = If(relative, f.Substring(folder.Length), Path.GetFullPath(f).Substring(Path.GetPathRoot(Path.GetFullPath(f)).Length))
                    name = name.Replace("\"c, "/"c).TrimStart("/"c)
                    If Not names.Contains(name) AndAlso Not Excluded(name, exclude) Then
                        names.Add(name)
                        sources.Add(f)
                    End If
                Next
            Next
            If names.Count = 0 Then Return ZE_NONE

            zipFile = GGBasic.NativePath(zipFile)
            Dim level As CompressionLevel = If(factor = 0, CompressionLevel.NoCompression, If(factor <= 3, CompressionLevel.Fastest, CompressionLevel.Optimal))
            Try
                Using archive As New ZipArchive(New FileStream(zipFile, If(append, FileMode.OpenOrCreate, FileMode.Create)), If(append, ZipArchiveMode.Update, ZipArchiveMode.Create))
                    For i As Integer = 0 To names.Count - 1
                        Dim written As Date = File.GetLastWriteTime(sources(i))
                        Dim name As String = names(i)
                        Dim dosDate As Integer = ((written.Year - 1980) << 9) Or (written.Month << 5) Or written.Day
                        Dim dosTime As Integer = (written.Hour << 11) Or (written.Minute << 5) Or (written.Second \ 2)
                        Dim attrib As Integer = CInt(File.GetAttributes(sources(i)))
                        Dim orig As String = Path.GetFullPath(sources(i)).Replace("\"c, "/"c)
                        Dim rc As Integer = 0
                        RaiseEvent ZipRenameCallback(name, dosDate, dosTime, attrib, orig, rc)
                        If rc <> 0 Then Continue For
                        If append Then archive.GetEntry(name)?.Delete()
                        Dim entry As ZipArchiveEntry = archive.CreateEntry(name, level)
                        entry.LastWriteTime = New Date(1980 + (dosDate >> 9), (dosDate >> 5) And 15, dosDate And 31, dosTime >> 11, (dosTime >> 5) And 63, (dosTime And 31) * 2)
                        Using target As Stream = entry.Open()
                            Try
                                Using source As New FileStream(sources(i), FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                                    source.CopyTo(target)
                                End Using
                            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                                Return ZE_OPEN
                            End Try
                        End Using
                    Next
                End Using
                If comment <> "" Then WriteComment(zipFile, comment)
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                Return ZE_CREAT
            End Try
            Return ZE_OK
        End Function

        ''' <summary>
        ''' Extracts into destination (folders re-made, files replaced) the entries of zipFile whose
        ''' file name matches mask, and gives back the archive comment.
        ''' </summary>
        Public Function UnZIPFiles(ByVal zipFile As String, ByVal destination As String, ByVal mask As String, ByRef comment As String) As Short
            zipFile = GGBasic.NativePath(zipFile)
            destination = GGBasic.NativePath(destination)
            If Not File.Exists(zipFile) Then Return ZE_FIND
            Try
                Using archive As ZipArchive = System.IO.Compression.ZipFile.OpenRead(zipFile)
                    For Each entry As ZipArchiveEntry In archive.Entries
                        If entry.Name = "" OrElse Not GGBasic.MaskMatches(entry.Name, mask) Then Continue For
                        Dim target As String = Path.Combine(destination, entry.FullName.Replace("/"c, Path.DirectorySeparatorChar))
                        Directory.CreateDirectory(Path.GetDirectoryName(target))
                        entry.ExtractToFile(target, True)
                    Next
                End Using
                comment = ReadComment(zipFile)
            Catch ex As InvalidDataException
                Return ZE_FORM
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                Return ZE_DISK
            End Try
            Return ZE_OK
        End Function

        ''' <summary>The items of a list of paths, each quoted or space-separated: " "a b" c" gives "a b" and "c".</summary>
        Private Shared Function SplitList(ByVal list As String) As List(Of String)
            Dim items As New List(Of String)
            For Each m As RegularExpressions.Match In RegularExpressions.Regex.Matches(If(list, ""), """([^""]*)""|(\S+)")
                items.Add(If(m.Groups(1).Success, m.Groups(1).Value, m.Groups(2).Value))
            Next
            Return items
        End Function

        Private Shared Function Excluded(ByVal name As String, ByVal exclude As String) As Boolean
            For Each pattern As String In SplitList(exclude)
                pattern = pattern.Replace("\"c, "/"c)
                If pattern.EndsWith("*.*") Then pattern = pattern.Substring(0, pattern.Length - 2)
                If GGBasic.MaskMatches(name, pattern) Then Return True
            Next
            Return False
        End Function

        ''' <summary>Replaces the comment of the archive's end-of-central-directory record.</summary>
        Private Shared Sub WriteComment(ByVal zipFile As String, ByVal comment As String)
            Dim bytes() As Byte = Encoding.ASCII.GetBytes(comment)
            Dim i As Integer = EndRecord(File.ReadAllBytes(zipFile))
            Using fs As New FileStream(zipFile, FileMode.Open, FileAccess.ReadWrite)
                fs.SetLength(i + 22)
                fs.Seek(i + 20, SeekOrigin.Begin)
                fs.Write(BitConverter.GetBytes(CUShort(bytes.Length)), 0, 2)
                fs.Write(bytes, 0, bytes.Length)
            End Using
        End Sub

        ''' <summary>The archive comment ("" when it has none).</summary>
        Private Shared Function ReadComment(ByVal zipFile As String) As String
            Dim data() As Byte = File.ReadAllBytes(zipFile)
            Dim i As Integer = EndRecord(data)
            Return Encoding.ASCII.GetString(data, i + 22, data.Length - i - 22)
        End Function

        ''' <summary>Where the end-of-central-directory record begins: its signature, then its comment up to the end.</summary>
        Private Shared Function EndRecord(ByVal data() As Byte) As Integer
            For i As Integer = data.Length - 22 To Math.Max(0, data.Length - 22 - 65535) Step -1
                If BitConverter.ToInt32(data, i) = &H6054B50 AndAlso i + 22 + BitConverter.ToUInt16(data, i + 20) = data.Length Then Return i
            Next
            Throw New InvalidDataException("No end of central directory: " & data.Length & " bytes")
        End Function

    End Class

End Namespace
