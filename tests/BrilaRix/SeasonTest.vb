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
        Assert.Equal(GB.GCurrentPath, season.GetDataPath())
        Assert.False(New GSeason().Find(New GBString("NONE")))

        ' an archived season made active stays archived: its data lies in its own folder
        Dim archived As GSeason = Admin.NextSeason("A2026")
        Assert.True(archived.AddNew())
        Try
            Assert.True(archived.Activate())
            Dim active As New GSeason, current As New GSeason
            Assert.True(active.FindActive() And current.FindCurrent())
            Assert.Equal("A2026", active.Code.Value)
            Assert.False(active.isCurrent())
            Assert.Equal(active.path.Value & "\A2026", active.GetDataPath())
            Assert.Equal("S2025", current.Code.Value)
            Assert.False(current.isActive)
        Finally
            Assert.True(season.Activate())
            Assert.True(archived.Delete())
        End Try
    End Sub

    <Fact>
    Public Sub CreateMakesAnEmptySeasonFromTheModels()
        Admin.Start()
        Dim season As GSeason = Admin.NextSeason("E2026")
        season.path.Value = Path.Combine(Path.GetTempPath(), "seasons-" & Process.GetCurrentProcess().Id)
        Assert.True(New GMFileSeason().Create(season))
        Dim folder As String = season.GetDataPath()
        Try
            Dim ini As New GConfig(folder & "\INI\GSeason.ini")
            Dim code As String = "", language As String = ""
            Assert.True(ini.ReadString("Season", "Code", "", code))
            Assert.Equal("E2026", code)
            Assert.True(New GConfig(folder & "\INI\GBasic.ini").ReadString("Database", "Language", "", language))
            Assert.Equal("EN", language)
            Assert.True(File.Exists(GGBasic.NativePath(folder & "\DB\GSale.mdb")))
            Assert.Equal(0L, CLng(Admin.Scalar(folder & "\DB\GSale.mdb", "SELECT COUNT(*) FROM SCashState")))
        Finally
            Directory.Delete(GGBasic.NativePath(season.path.Value), True)
            GB.Init()
        End Try
    End Sub

    <Fact>
    Public Sub ASeasonCreatedFromTheCurrentOneCopiesItsDataAYearLaterAndIsDeleted()
        Admin.Start()
        Dim current As New GSeason
        Assert.True(current.FindCurrent())
        Dim season As GSeason = Admin.NextSeason("N2026")
        Assert.True(season.AddNew())
        ' a season code can be given once only
        Assert.False(Admin.NextSeason("N2026").AddNew())
        Assert.True(New GMFileSeason().CreateFrom(season, current))
        Dim folder As String = season.GetDataPath()
        Dim label As String = ""
        Assert.True(New GConfig(folder & "\INI\GSeason.ini").ReadString("Season", "Label", "", label))
        Assert.Equal("Season N2026", label)
        ' the periods move with the season, the printers' ticket numbers start again
        Dim start As Date = CDate(Admin.Scalar(folder & "\DB\GData.mdb", "SELECT StartDate FROM Period WHERE Code='HS'"))
        Assert.Equal(New Date(2026, 12, 20), start)
        Assert.Equal(0L, CLng(Admin.Scalar(folder & "\DB\GDevice.MDB", "SELECT COUNT(*) FROM LastTicketNumber")))
        Assert.Equal(120L, CLng(Admin.Scalar(GB.GPath & "\DB\GDevice.MDB", "SELECT Number FROM LastTicketNumber")))
        Assert.True(File.Exists(GGBasic.NativePath(GB.GLocalPath & "\LocalDB\N2026\GuiSale.mdb")))

        Assert.True(New GMFileSeason().Delete(season))
        Assert.True(season.Delete())
        Assert.False(Directory.Exists(GGBasic.NativePath(folder)))
        Assert.False(Directory.Exists(GGBasic.NativePath(GB.GLocalPath & "\LocalDB\N2026")))
        Assert.False(New GSeason().Find(season.Code))
        GB.Init()
    End Sub

    <Fact>
    Public Sub DeletingTheCurrentSeasonLeavesItsDataInPlace()
        Admin.Start()
        Dim current As New GSeason
        Assert.True(current.FindCurrent())
        Dim box As New BoxCloser
        Call New GMFileSeason().Delete(current)
        box.Join()
        Assert.True(File.Exists(GGBasic.NativePath(GB.GCurrentPath & "\DB\GData.mdb")))
        Assert.True(current.Find(current.Code))
    End Sub

    <Fact>
    Public Sub UpdateActiveSeasonPeriodWritesTheSeasonDatesIntoGData()
        Dim host As GGAdmin = Admin.Start()
        host.UpdateActiveSeasonPeriod()
        Dim config As GData.GDConfig = GData.GD.GDConfig
        Assert.Equal(New Date(2025, 11, 1), config.StartDate.Value)
        Assert.Equal(New Date(2026, 4, 30, 23, 59, 59), config.EndDate.Value)
    End Sub

End Class
