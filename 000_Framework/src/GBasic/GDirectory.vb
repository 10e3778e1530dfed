Imports System.IO

Namespace GBasic

    ''' <summary>
    ''' A folder (Root): whether it is there, its creation, its files and a walk over its
    ''' sub-folders (FindFirst... then FindNext... until False). A FindFirst...WithoutPath walk gives
    ''' names only, the other one full paths; FindNextSubDirectory goes on the way its FindFirst
    ''' began. Linked folders (another name for a folder that is there already) are left out.
    ''' </summary>
    Public Class GDirectory

        Public Root As String = ""

        Private mSubs As List(Of String)
        Private mNext As Integer
        Private mWithoutPath As Boolean

        Public Function IsAccessible() As Boolean
            Return Directory.Exists(GGBasic.NativePath(Root))
        End Function

        Public Function Create() As Boolean
            Return GBGlobal.GB.MakeDirectory(Root)
        End Function

        ''' <summary>How many files of Root match pattern (0 when Root is not there).</summary>
        Public Function NumberOfFiles(ByVal pattern As String) As Integer
            Return ListFiles(Root, pattern, False).Count
        End Function

        Public Function FindFirstSubDirectory(ByRef name As String) As Boolean
            Return FindFirst(name, False)
        End Function

        Public Function FindFirstSubDirectoryWithoutPath(ByRef name As String) As Boolean
            Return FindFirst(name, True)
        End Function

        Public Function FindNextSubDirectory(ByRef name As String) As Boolean
            Return FindNext(name, mWithoutPath)
        End Function

        Public Function FindNextSubDirectoryWithoutPath(ByRef name As String) As Boolean
            Return FindNext(name, True)
        End Function

        Private Function FindFirst(ByRef name As String, ByVal withoutPath As Boolean) As Boolean
            mSubs = SubFolders(Root)
            mNext = 0
            mWithoutPath = withoutPath
            Return FindNext(name, withoutPath)
        End Function

        Private Function FindNext(ByRef name As String, ByVal withoutPath As Boolean) As Boolean
            If mSubs Is Nothing OrElse mNext >= mSubs.Count Then
                name = ""
                Return False
            End If
            name = mSubs(mNext)
            If withoutPath Then name = Path.GetFileName(name)
            mNext += 1
            Return True
        End Function

        ''' <summary>The sub-folders of folder (linked ones left out), by name; none when it is not there.</summary>
        Friend Shared Function SubFolders(ByVal folder As String) As List(Of String)
            folder = GGBasic.NativePath(folder)
            Dim found As New List(Of String)
            If Not Directory.Exists(folder) Then Return found
            For Each d As String In Directory.GetDirectories(folder)
                If (File.GetAttributes(d) And FileAttributes.ReparsePoint) = 0 Then found.Add(d)
            Next
            found.Sort(StringComparer.OrdinalIgnoreCase)
            Return found
        End Function

        ''' <summary>
        ''' The files of folder whose name matches mask (GGBasic.MaskMatches), and with recurse those
        ''' of every sub-folder below it; none when folder is not there.
        ''' </summary>
        Friend Shared Function ListFiles(ByVal folder As String, ByVal mask As String, ByVal recurse As Boolean) As List(Of String)
            folder = GGBasic.NativePath(folder)
            Dim found As New List(Of String)
            If Not Directory.Exists(folder) Then Return found
            For Each f As String In Directory.GetFiles(folder)
                If GGBasic.MaskMatches(Path.GetFileName(f), mask) Then found.Add(f)
            Next
            If recurse Then
                For Each d As String In SubFolders(folder)
                    found.AddRange(ListFiles(d, mask, True))
                Next
            End If
            Return found
        End Function

    End Class

End Namespace
