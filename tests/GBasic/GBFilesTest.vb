Imports System.IO
Imports GBasic

''' <summary>The folder and file jobs of GB and of GDirectory / GBasicFile, as the admin layer uses them.</summary>
<Collection("Installation")>
Public Class GBFilesTest

    <Fact>
    Public Sub CopiesDeletesAndWalksFolders()
        ' The library is handed backslash paths, while the test's own System.IO checks use forward
        ' slashes. Both forms must reach the same files.
        Dim root As String = Path.Combine(Installation.Use(), "files")
        Assert.True(GB.MakeDirectory(root & "\Model\Sub"))
        File.WriteAllText(root & "/Model/GData.mdb", "1")
        File.WriteAllText(root & "/Model/Sub/GSale.MDB", "2")
        File.WriteAllText(root & "/Model/notes.txt", "3")
        ' The recursive flag makes the copy include Sub. The *.mdb filter ignores case, since
        ' GSale.MDB is copied, while notes.txt is left behind.
        Assert.True(GB.CopyAllDirectory(root & "\Model", root & "\DB", "*.mdb", True))
        Assert.True(File.Exists(root & "/DB/Sub/GSale.MDB"))
        Assert.False(File.Exists(root & "/DB/notes.txt"))
        Dim keep As New Collection
        ' The keep collection is keyed by file name. Its key differs in case from GData.mdb, yet
        ' that file survives, so the match ignores case.
        keep.Add("gdata.MDB", "gdata.MDB")
        Assert.True(GB.DeleteFilesInDirectory(root & "\Model", "*.*", keep))
        Assert.Equal({"GData.mdb"}, Directory.GetFiles(root & "/Model").Select(Function(p) Path.GetFileName(p)).ToArray())
        ' a walk begun without paths goes on without them
        Dim d As New GDirectory, name As String = ""
        d.Root = root
        ' The path-less first call makes the following Next calls also return bare names, here in
        ' name order. FindFirstSubDirectory restarts the walk and returns the root joined to the
        ' name with "/".
        Assert.True(d.FindFirstSubDirectoryWithoutPath(name)) : Assert.Equal("DB", name)
        Assert.True(d.FindNextSubDirectory(name)) : Assert.Equal("Model", name)
        Assert.False(d.FindNextSubDirectory(name))
        Assert.True(d.FindFirstSubDirectory(name)) : Assert.Equal(root & "/DB", name)
        ' a file moved and renamed, then a folder removed with a link in it, the linked folder kept
        Dim f As New GBasicFile(root & "\DB\GData.mdb")
        ' Rename changes the file on disk, but GetName still reports the name the object was built
        ' with.
        Assert.True(f.Rename("GData.SAV"))
        Assert.Equal("GData.mdb", f.GetName())
        Assert.True(File.Exists(root & "/DB/GData.SAV"))
        ' A symbolic link to Model is placed inside DB. DeleteAllDirectory removes DB and the link
        ' without following it, so the file in Model survives.
        Dim link As New Diagnostics.ProcessStartInfo("ln", "-s """ & root & "/Model"" """ & root & "/DB/Link""") With {.UseShellExecute = False}
        Diagnostics.Process.Start(link).WaitForExit()
        Assert.True(GB.DeleteAllDirectory(root & "\DB"))
        Assert.False(Directory.Exists(root & "/DB"))
        Assert.True(File.Exists(root & "/Model/GData.mdb"))
        ' A failed copy returns False and records its method name in the shared GB.Error.
        Assert.False(GB.CopyFile(root & "\none.mdb", root & "\x.mdb"))
        Assert.Equal("CopyFile", GB.Error.Method)
    End Sub

    <Fact>
    Public Sub SplitsAndJoinsPaths()
        Dim file As String = "", dir As String = ""
        ' The last part goes to file. The dir argument gets only the name of the folder just above
        ' it, not the whole folder path.
        GB.AnalyzePath(Path.GetTempPath() & "20260304\CMP-1.mdb", file, dir)
        Assert.Equal("CMP-1.mdb", file)
        Assert.Equal("20260304", dir)
        ' For a path to an existing folder with no trailing separator, file comes back empty and
        ' dir gets the folder's own name.
        GB.AnalyzePath(Path.GetTempPath().TrimEnd("/"c), file, dir)
        Assert.Equal("", file)
        Assert.Equal(Path.GetFileName(Path.GetTempPath().TrimEnd("/"c)), dir)
        ' Exactly one backslash is kept at the joint, so the doubled one is dropped. When only a
        ' folder is given, a trailing backslash is appended.
        Assert.Equal("C:\G7\ini\GReport.ini", GB.ConcatDirectoryFile("C:\G7\", "\ini\GReport.ini"))
        Assert.Equal("C:\G7\", GB.ConcatDirectoryFile("C:\G7"))
        Assert.True(GB.PathIsRemote("\\server\share"))
        Assert.False(GB.PathIsRemote(Path.GetTempPath()))
    End Sub

End Class
