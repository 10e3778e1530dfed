Imports System.IO
Imports GBasic

''' <summary>Zip and unzip of a folder as the backup and the control-sale exchange do it.</summary>
<Collection("Installation")>
Public Class GZipTest

    ''' <summary>
    ''' Each call makes a new folder under the installation folder, so the tests never share files;
    ''' Installation.Use also sets the path variables that GB reads. The Guid's "N" format is 32 hex
    ''' digits with no hyphens.
    ''' </summary>
    Private Shared Function NewFolder() As String
        Dim d As String = Path.Combine(Installation.Use(), "zip-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    <Fact>
    Public Sub ZipsAFolderWithItsTagAndUnzipsIt()
        ' The sources and the unzip target are separate folders, so a file found in dest can only
        ' have come through the archive.
        Dim src As String = NewFolder(), dest As String = NewFolder()
        Directory.CreateDirectory(src & "/Admin")
        Directory.CreateDirectory(src & "/LocalINI/S1")
        File.WriteAllText(src & "/a.txt", "A")
        File.WriteAllText(src & "/Admin/BrilaRix.ini", "[Database]")
        File.WriteAllText(src & "/LocalINI/S1/GDevice.ini", "left out")
        Dim files As New GCollectionString
        ' The folder has forward slashes but the pattern adds a backslash, which is the form the
        ' callers pass.
        files.Add(src & "\*.*")
        Dim zip As String = src & ".zip"
        ' The exclusion pattern differs in case and separators from the LocalINI/S1 folder made
        ' above, yet GDevice.ini must still be left out. "CONTROL_SALE" is the tag that the unzip
        ' gives back.
        Assert.True(GB.ZIPFiles("CONTROL_SALE", files, zip, False, True, True, "localini\S1\*.*", "", GDeclaration.EZipFactor.EZFNormal, False))
        Dim tag As String = ""
        ' UnZIPFiles fills tag ByRef with the tag that ZIPFiles stored.
        Assert.True(GB.UnZIPFiles(zip, dest, "*.*", tag))
        Assert.Equal("CONTROL_SALE", tag)
        Assert.Equal("A", File.ReadAllText(dest & "/a.txt"))
        Assert.Equal("[Database]", File.ReadAllText(dest & "/Admin/BrilaRix.ini"))
        ' GDevice.ini was the only file under LocalINI, so leaving it out means no LocalINI folder
        ' is created at all.
        Assert.False(Directory.Exists(dest & "/LocalINI"))
    End Sub

    <Fact>
    Public Sub PatternsSearchSubFoldersAndTheCallbackRenamesOrLeavesOut()
        Dim src As String = NewFolder()
        Directory.CreateDirectory(src & "/DB/old")
        File.WriteAllText(src & "/DB/GData.mdb", "D")
        File.WriteAllText(src & "/DB/old/CMP-1.mdb", "S")
        Dim z As New GZip
        Dim seen As New List(Of String)
        ' All arguments are ByRef. Setting rc to 1 leaves the entry out. Changing name changes the
        ' entry's path in the archive. orig is the full source path, in forward-slash form.
        AddHandler z.ZipRenameCallback, Sub(ByRef name As String, ByRef d As Integer, ByRef t As Integer, ByRef a As Integer, ByRef orig As String, ByRef rc As Integer)
                                            seen.Add(orig)
                                            If name.Contains("old") Then rc = 1 Else name = "X/" & name
                                        End Sub
        ' With the fourth argument True, *.mdb is matched in DB and DB/old even though src itself
        ' holds no .mdb file. The pattern goes in as a quoted string with a leading space.
        Assert.Equal(GZip.ZE_OK, z.ZIPFiles("", " """ & src & "\*.mdb""", src & ".zip", True, False, True, "", "", GDeclaration.EZipFactor.eFactor5, False))
        ' Both files reach the callback, the one in DB before the one in DB/old, even though the
        ' second is then left out.
        Assert.Equal({src & "/DB/GData.mdb", src & "/DB/old/CMP-1.mdb"}, seen.ToArray())
        Using a = Compression.ZipFile.OpenRead(src & ".zip")
            ' Entry names are relative to src, and only the renamed GData.mdb remains.
            Assert.Equal({"X/DB/GData.mdb"}, a.Entries.Select(Function(e) e.FullName).ToArray())
        End Using
        ' With the fourth argument False, nothing directly in src matches, so ZE_NONE is returned.
        Assert.Equal(GZip.ZE_NONE, z.ZIPFiles("", """" & src & "\*.mdb""", src & "2.zip", False, False, True, "", "", GDeclaration.EZipFactor.eFactor5, False))
        Dim none As New GCollectionString
        none.Add(src & "\*.none")
        ' The GB wrapper turns "no file matched" into False and leaves ZE_NONE in
        ' GB.Error.ErrNumber.
        Assert.False(GB.ZIPFiles("", none, src & "3.zip", False, False, True, "", "", GDeclaration.EZipFactor.eFactor5, False))
        Assert.Equal(CInt(GZip.ZE_NONE), GB.Error.ErrNumber)
    End Sub

End Class
