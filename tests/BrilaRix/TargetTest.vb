Imports System.IO
Imports BrilaRix
Imports GBasic

''' <summary>GGAdmin moving the current season's data, and the sharedPath databases, to another folder.</summary>
<Collection("Installation")>
Public Class TargetTest

    <Fact>
    Public Sub ChangeTargetMovesTheCurrentDataAndRepointsPathsAndDataSources()
        Dim host As GGAdmin = Admin.Start()
        Dim currentPath As String = GB.GCurrentPath
        ' A per-process temp folder receives the current data.
        Dim dest As String = Path.Combine(Path.GetTempPath(), "target-" & Process.GetCurrentProcess().Id)
        Try
            Assert.True(host.ChangeTarget(dest, True))
            ' GPath, GCurrentPath and the GCURRENTPATH variable all follow the move.
            Assert.Equal(dest, GB.GPath)
            Assert.Equal(dest, GB.GCurrentPath)
            Assert.Equal(dest, Environment.GetEnvironmentVariable("GCURRENTPATH"))
            Assert.Equal("S2025", Admin.SeasonCode(dest))
            ' The old GData.mdb is gone, so the data was moved rather than copied.
            Assert.False(File.Exists(Admin.Native(currentPath & "\DB\GData.mdb")))
            Dim data As New GDsn
            Assert.True(data.Find("GData"))
            Assert.Equal(dest & "\DB\GData.mdb", data.AccessDBQ)
            ' GData reconnected where its data now lies
            Assert.Equal("TP", GData.GD.GDConfig.TermPayment_Code.Value)
        Finally
            ' The data is moved back in Finally; the checks after Try confirm S2025 is in its old
            ' place.
            Assert.True(host.ChangeTarget(currentPath, True))
        End Try
        Assert.Equal("S2025", Admin.SeasonCode(currentPath))
        Assert.Equal(currentPath, GB.GPath)
    End Sub

    <Fact>
    Public Sub ChangeGSharedTargetNeedsEverySharedDatabaseInTheNewFolder()
        Dim host As GGAdmin = Admin.Start()
        Dim sharedPath As String = GData.GD.GSharedPath
        Dim dest As String = Path.Combine(Path.GetTempPath(), "sharedPath-" & Process.GetCurrentProcess().Id)
        ' Only an empty DB folder is created, so the first call has to fail.
        Directory.CreateDirectory(Path.Combine(dest, "DB"))
        Try
            ' GSale.mdb, the one sharedPath database that Admin\BrilaRix.ini lists, is not there yet
            Assert.False(host.ChangeGSharedTarget(dest))
            Assert.Equal(sharedPath, GData.GD.GSharedPath)
            File.Copy(Admin.Native(sharedPath & "\DB\GSale.mdb"), Path.Combine(dest, "DB", "GSale.mdb"))
            Assert.True(host.ChangeGSharedTarget(dest))
            Assert.Equal(dest, GData.GD.GSharedPath)
            Assert.Equal(dest, Environment.GetEnvironmentVariable("GSHAREDPATH"))
            ' Company 01's GSale data source is repointed to the new folder and reconnected.
            Assert.Equal(dest & "\DB\GSale.mdb", GSale.GSL.GetDSN("01").AccessDBQ)
            Assert.True(GSale.GSL.IsConnected)
        Finally
            ' The shared path is restored before the temp folder is deleted.
            Assert.True(host.ChangeGSharedTarget(sharedPath))
            Directory.Delete(dest, True)
        End Try
    End Sub

End Class
