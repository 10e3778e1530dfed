Imports System.IO
Imports BrilaRix
Imports GBasic

''' <summary>
''' 006's start and its season jobs on the sample installation (season S2025 opened, current and
''' active), called the way the admin host calls them.
''' </summary>
<Collection("Installation")>
Public Class SeasonTest

    <Fact>
    Public Sub InitConnectsTheAdminDatabaseAndReadsItsConfig()
        ' Start already gives a host whose ADMConfig is read: active season S2025 and
        ' administrator ADMIN, so Init is called here on top of that.
        Dim host As GGAdmin = Admin.Start()
        Assert.Equal("S2025", host.ADMConfig.ActiveSeason.Value)
        Assert.Equal("ADMIN", host.ADMConfig.Administrator.Value)
        Assert.True(host.Init())
    End Sub

    <Fact>
    Public Sub SeasonsAreFoundByCodeAndTheActiveOneNeedNotBeCurrent()
        Admin.Start()
        Dim season As New GSeason
        Assert.True(season.Find(New GBString("S2025")))
        Assert.True(season.isActive And season.isCurrent())
        ' The current season's data lies in GCurrentPath and not in a folder named after its code.
        Assert.Equal(GB.GCurrentPath, season.GetDataPath())
        ' An unknown code makes Find return False.
        Assert.False(New GSeason().Find(New GBString("NONE")))

        ' an archived season made active stays archived: its data lies in its own folder
        Dim archived As GSeason = Admin.NextSeason("A2026")
        ' AddNew stores the season, which Activate needs before it can move the active flag to it.
        Assert.True(archived.AddNew())
        Try
            Assert.True(archived.Activate())
            Dim active As New GSeason, current As New GSeason
            ' And evaluates both lookups; the active and the current season are now two different
            ' records.
            Assert.True(active.FindActive() And current.FindCurrent())
            Assert.Equal("A2026", active.Code.Value)
            Assert.False(active.isCurrent())
            ' A season that is not current keeps its data in its path plus its code, for example
            ' path\A2026.
            Assert.Equal(active.path.Value & "\A2026", active.GetDataPath())
            Assert.Equal("S2025", current.Code.Value)
            Assert.False(current.isActive)
        Finally
            ' S2025 is made active again before A2026 is deleted, so the season removed is never
            ' the active one.
            Assert.True(season.Activate())
            Assert.True(archived.Delete())
        End Try
    End Sub

    <Fact>
    Public Sub CreateMakesAnEmptySeasonFromTheModels()
        Admin.Start()
        Dim season As GSeason = Admin.NextSeason("E2026")
        ' The path is pointed at a temp folder, so Create writes under temp\seasons-pid\E2026 and
        ' not inside the installation.
        season.path.Value = Path.Combine(Path.GetTempPath(), "seasons-" & Process.GetCurrentProcess().Id)
        ' Create works from the models on a season that was never stored with AddNew.
        Assert.True(New GMFileSeason().Create(season))
        Dim folder As String = season.GetDataPath()
        Try
            Dim ini As New GConfig(folder & "\INI\GSeason.ini")
            Dim code As String = "", language As String = ""
            Assert.True(ini.ReadString("Season", "Code", "", code))
            Assert.Equal("E2026", code)
            Assert.True(New GConfig(folder & "\INI\GBasic.ini").ReadString("Database", "Language", "", language))
            Assert.Equal("EN", language)
            Assert.True(File.Exists(Admin.Native(folder & "\DB\GSale.mdb")))
            ' The new GSale.mdb has no cash states.
            Assert.Equal(0L, CLng(Admin.Scalar(folder & "\DB\GSale.mdb", "SELECT COUNT(*) FROM SCashState")))
        Finally
            ' The whole temp path is removed, not only the season's folder.
            Directory.Delete(Admin.Native(season.path.Value), True)
            GB.Init()
        End Try
    End Sub

    <Fact>
    Public Sub ASeasonCreatedFromTheCurrentOneCopiesItsDataAYearLaterAndIsDeleted()
        Admin.Start()
        Dim current As New GSeason
        Assert.True(current.FindCurrent())
        Dim season As GSeason = Admin.NextSeason("N2026")
        Assert.True(season.AddNew(), GB.Error.ToString())
        ' a season code can be given once only
        Assert.False(Admin.NextSeason("N2026").AddNew())
        Assert.True(New GMFileSeason().CreateFrom(season, current), GB.Error.ToString())
        Dim folder As String = season.GetDataPath()
        Dim label As String = ""
        Assert.True(New GConfig(folder & "\INI\GSeason.ini").ReadString("Season", "Label", "", label))
        Assert.Equal("Season N2026", label)
        ' the periods move with the season, the printers' ticket numbers start again
        Dim start As Date = CDate(Admin.Scalar(folder & "\DB\GData.mdb", "SELECT StartDate FROM Period WHERE Code='HS'"))
        Assert.Equal(New Date(2026, 12, 20), start)
        ' The new season's GDevice holds no ticket numbers, while the current season keeps its
        ' 120.
        Assert.Equal(0L, CLng(Admin.Scalar(folder & "\DB\GDevice.MDB", "SELECT COUNT(*) FROM LastTicketNumber")))
        Assert.Equal(120L, CLng(Admin.Scalar(GB.GPath & "\DB\GDevice.MDB", "SELECT TicketNumber FROM LastTicketNumber")))
        Assert.True(File.Exists(Admin.Native(GB.GLocalPath & "\LocalDB\N2026\GuiSale.mdb")))

        ' The season's files are deleted first, then its record; afterwards neither the data
        ' folder nor the local LocalDB\N2026 folder exists.
        Assert.True(New GMFileSeason().Delete(season))
        Assert.True(season.Delete())
        Assert.False(Directory.Exists(Admin.Native(folder)))
        Assert.False(Directory.Exists(Admin.Native(GB.GLocalPath & "\LocalDB\N2026")))
        Assert.False(New GSeason().Find(season.Code))
        GB.Init()
    End Sub

    <Fact>
    Public Sub DeletingTheCurrentSeasonKeepsItsDataButNotItsLocalCopies()
        Admin.Start()
        Dim current As New GSeason
        Assert.True(current.FindCurrent())
        Dim local As String = Admin.Native(GB.GLocalPath & "\LocalDB\S2025")
        Dim saved As String = Path.Combine(Path.GetTempPath(), "localdb-" & Process.GetCurrentProcess().Id)
        ' The local folder is saved because Delete removes it; MoveDirectory with overwrite puts
        ' it back in Finally.
        FileIO.FileSystem.CopyDirectory(local, saved)
        Try
            ' Deleting the current season leaves the data in GCurrentPath and removes only the
            ' local copies.
            Assert.True(New GMFileSeason().Delete(current))
            Assert.True(File.Exists(Admin.Native(GB.GCurrentPath & "\DB\GData.mdb")))
            Assert.False(Directory.Exists(local))
        Finally
            FileIO.FileSystem.MoveDirectory(saved, local, True)
        End Try
    End Sub

    <Fact>
    Public Sub ClosingTheCurrentSeasonAndOpeningAnotherMovesTheirDataAndActivationRepointsThePaths()
        Admin.Start()
        Dim files As New GMFileSeason
        Dim old As New GSeason
        Assert.True(old.FindCurrent())
        ' The current folder is remembered, so the test can check that W2026 moves into it and
        ' S2025 moves back.
        Dim currentPath As String = GB.GCurrentPath
        Dim season As GSeason = Admin.NextSeason("W2026")
        ' And, not AndAlso, so CreateFrom runs even if AddNew fails.
        Assert.True(season.AddNew() And files.CreateFrom(season, old))
        Try
            ' the current season's data goes to its own folder; it is active, so GPath follows it
            Assert.True(files.CloseCurrent(old, False) And old.CloseCurrent())
            Assert.Equal(old.path.Value & "\S2025", GB.GPath)
            Assert.Equal("S2025", Admin.SeasonCode(GB.GPath))
            ' the new season's data comes to the current folder
            Assert.True(files.SetCurrent(season) And season.SetCurrent())
            Assert.Equal("W2026", Admin.SeasonCode(currentPath))
            Assert.False(Directory.Exists(Admin.Native(old.path.Value & "\W2026")))
            ' activated, it gets GPath and the season's data sources
            Assert.True(season.Activate() And files.Activate(season))
            Assert.Equal(currentPath, GB.GPath)
            Assert.Equal(currentPath, Environment.GetEnvironmentVariable("GPATH"))
            Dim data As New GDsn
            Assert.True(data.Find("GData"))
            Assert.Equal(currentPath & "\DB\GData.mdb", data.AccessDBQ)
            Dim active As New GSeason, current As New GSeason
            Assert.True(active.FindActive() And current.FindCurrent())
            Assert.Equal("W2026", active.Code.Value)
            Assert.Equal("W2026", current.Code.Value)
        Finally
            ' The cleanup undoes the steps in reverse: W2026 is closed, S2025 is made current and
            ' active, then W2026 is deleted.
            Assert.True(files.CloseCurrent(season, False) And season.CloseCurrent())
            Assert.True(files.SetCurrent(old) And old.SetCurrent() And old.Activate() And files.Activate(old))
            Assert.True(files.Delete(season) And season.Delete())
        End Try
        ' Checked after Finally, this proves the cleanup put S2025 back in the current folder.
        Assert.Equal("S2025", Admin.SeasonCode(GB.GPath))
        Assert.Equal(currentPath, GB.GPath)
    End Sub

    <Fact>
    Public Sub UpdateActiveSeasonPeriodWritesTheSeasonDatesIntoGData()
        Dim host As GGAdmin = Admin.Start()
        host.UpdateActiveSeasonPeriod()
        Dim config As GData.GDConfig = GData.GD.GDConfig
        ' The end date carries the season's last second, 23:59:59 on 30 April 2026.
        Assert.Equal(New Date(2025, 11, 1), config.StartDate.Value)
        Assert.Equal(New Date(2026, 4, 30, 23, 59, 59), config.EndDate.Value)
    End Sub

End Class
