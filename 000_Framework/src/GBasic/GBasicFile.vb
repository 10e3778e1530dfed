Imports System.IO

Namespace GBasic

    ''' <summary>
    ''' A file (Path): the parts of its name, whether it can be reached, and its copy, move, rename
    ''' and deletion. Each job returns True on success; a failure is put in GB.Error.
    ''' </summary>
    Public Class GBasicFile

        Public Path As String = ""

        Public Sub New()
        End Sub

        Public Sub New(ByVal path As String)
            Me.Path = path
        End Sub

        ''' <summary>The name with its extension: GData.mdb for C:\G7\DB\GData.mdb.</summary>
        Public Function GetName() As String
            Return IO.Path.GetFileName(GGBasic.NativePath(Path))
        End Function

        ''' <summary>The folder: C:\G7\DB for C:\G7\DB\GData.mdb.</summary>
        Public Function GetDirPath() As String
            Dim i As Integer = Path.Length - GetName().Length
            Return Path.Substring(0, i).TrimEnd("\"c, "/"c)
        End Function

        ''' <summary>The name without its extension: GData.</summary>
        Public Function GetPrefix() As String
            Return IO.Path.GetFileNameWithoutExtension(GetName())
        End Function

        ''' <summary>The extension without its dot: mdb.</summary>
        Public Function GetExtension() As String
            Return IO.Path.GetExtension(GetName()).TrimStart("."c)
        End Function

        ''' <summary>True when the file is there; with testWrite it must also open for writing.</summary>
        Public Function IsAccessible(Optional ByVal testWrite As Boolean = False) As Boolean
            Return GBGlobal.GB.FileIsAccessible(Path, testWrite)
        End Function

        Public Function Copy(ByVal destination As String, Optional ByVal overwrite As Boolean = False) As Boolean
            Return GBGlobal.GB.CopyFile(Path, destination, overwrite)
        End Function

        ''' <summary>Moves the file to destination (a full file name), which then is its Path.</summary>
        Public Function Move(ByVal destination As String) As Boolean
            If Not Run(Sub() File.Move(GGBasic.NativePath(Path), GGBasic.NativePath(destination)), "Move") Then Return False
            Path = destination
            Return True
        End Function

        ''' <summary>
        ''' Gives the file another name in its folder. Path still names the file as it was, a name now
        ''' free (frmDBConfig renames a database in the way, then moves another one to that path).
        ''' </summary>
        Public Function Rename(ByVal newName As String) As Boolean
            Dim before As String = Path
            Rename = Move(GetDirPath() & "\" & newName)
            Path = before
        End Function

        ''' <summary>Deletes the file; a file that is not there counts as deleted.</summary>
        Public Function Delete() As Boolean
            Return Run(Sub() File.Delete(GGBasic.NativePath(Path)), "Delete")
        End Function

        Private Function Run(ByVal job As Action, ByVal method As String) As Boolean
            Try
                job()
                Return True
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                GBGlobal.GB.Error.InitWithString(ex.Message, GDeclaration.EErrorLevel.EError, "GBasicFile", method, Path)
                Return False
            End Try
        End Function

    End Class

End Namespace
