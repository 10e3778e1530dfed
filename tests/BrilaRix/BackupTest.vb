Imports System.IO
Imports BrilaRix
Imports BrilaRix.GDeclaration
Imports GBasic

''' <summary>
''' 006's season backups (GBackup) on the sample installation, called the way the admin host calls
''' them. The sample company 01 holds no licence, so the contents that need none are archived.
''' </summary>
<Collection("Installation")>
Public Class BackupTest

    Private Const Unlicensed As EBackupContent = EBackupContent.Inventory Or EBackupContent.Shifts Or EBackupContent.LocalData Or EBackupContent.AdminData Or EBackupContent.SharedSale

    <Fact>
    Public Sub ARestoreGivesBackWhatWasArchived()
        Dim host As GGAdmin = Admin.Start()
        Dim season As New GSeason
        Assert.True(season.FindCurrent())
        Dim backup As New GBackup(NewFolder() & "\" & GBackup.GetNewFileName())
        Dim shift As String = Admin.Native(GB.GPath & "\DB\01\20250115\01-ADMIN-M1-D1-1.mdb")
        Dim localIni As String = Admin.Native(GB.GLocalPath & "\LocalIni\GData.ini")
        Dim sharedSale As String = GSale.GSL.GetDSN("01").AccessDBQ
        Try
            Assert.True(GBackup.GetAllowedContent(Company()) = Unlicensed)
            Assert.True(backup.Archive("01", season, Unlicensed), host.Error.ToString())
            Assert.True(backup.GetBackupContent(Company()) = Unlicensed)
            Assert.EndsWith(" - S2025", backup.ToString())

            ' the season's data, this machine's and the shared sale change after the backup
            File.Delete(shift)
            Execute(GB.GPath & "\DB\GDevice.MDB", "UPDATE LastTicketNumber SET TicketNumber=0")
            Dim ini As String = File.ReadAllText(localIni)
            File.WriteAllText(localIni, "")
            Execute(sharedSale, "INSERT INTO SCashState (CompanyCode, InternalRef) VALUES ('01', 'AFTER')")

            Assert.True(backup.Restore("01", season, Unlicensed), host.Error.ToString())
            Assert.True(File.Exists(shift))
            Assert.Equal(120L, CLng(Admin.Scalar(GB.GPath & "\DB\GDevice.MDB", "SELECT TicketNumber FROM LastTicketNumber")))
            Assert.Equal(ini, File.ReadAllText(localIni))
            Assert.Equal(0L, CLng(Admin.Scalar(sharedSale, "SELECT COUNT(*) FROM SCashState WHERE InternalRef='AFTER'")))
        Finally
            Admin.Reinstall(host)
        End Try
    End Sub

    <Fact>
    Public Sub BackupsAreListedNewestFirstBySeasonAndDeleted()
        Admin.Start()
        Dim season As New GSeason
        Assert.True(season.FindCurrent())
        Dim root As String = NewFolder()
        ' company 02 has no shift: nothing is saved, the manifest says so and a restore of it fails
        Dim older As New GBackup(root & "\20250101100000.GSK")
        Dim newer As New GBackup(root & "\20250102100000.GSK")
        Assert.True(older.Archive("02", season, EBackupContent.Shifts))
        Assert.True(newer.Archive("02", season, EBackupContent.Shifts))
        Assert.True(newer.GetBackupContent(Company()) = 0)
        Assert.False(older.Restore("02", season, EBackupContent.Shifts))
        ' a backup of another season, and a folder whose name is no date
        Dim other As GBackup = Manifest(root & "\20250103100000.GSK", "S2024", EBackupContent.Inventory)
        Directory.CreateDirectory(Admin.Native(root & "\Copy.GSK"))

        Assert.Equal({other.ToString(), newer.ToString(), older.ToString()}, Listed(GBackup.GetBackups(root)))
        Assert.Equal({newer.ToString(), older.ToString()}, Listed(GBackup.GetBackups(root, "S2025")))
        Assert.True(newer.Delete())
        Assert.Equal({older.ToString()}, Listed(GBackup.GetBackups(root, "S2025")))
    End Sub

    <Fact>
    Public Sub LicensedContentsAreNeitherOfferedNorTakenFromABackup()
        Admin.Start()
        Dim licensed As EBackupContent = EBackupContent.Invoicing Or EBackupContent.Accounting Or EBackupContent.Rental Or EBackupContent.CRM Or EBackupContent.DTA Or EBackupContent.Stock
        Assert.True((GBackup.GetAllowedContent(Company()) And licensed) = 0)
        ' a backup made where the licences are on: only its inventory is offered for a restore here
        Dim backup As GBackup = Manifest(NewFolder() & "\20250101100000.GSK", "S2025", EBackupContent.Inventory Or EBackupContent.Accounting Or EBackupContent.CRM)
        Assert.True(backup.GetBackupContent(Company()) = EBackupContent.Inventory)
        Assert.Equal("Accounting", GBackup.GetContentLabel(EBackupContent.Accounting))
        Assert.True(GBackup.IsSeasonData(EBackupContent.Accounting) And Not GBackup.IsSeasonData(EBackupContent.SharedSale))
    End Sub

    <Fact>
    Public Sub ASQLServerDatabaseIsSavedAsABakFileAndRestored()
        Dim host As GGAdmin = Admin.Start()
        Dim season As New GSeason
        Assert.True(season.FindCurrent())
        ' the shared sale database moved onto a SQL Server
        Dim server As String = Admin.Native(GB.G7Path & "\SQLServer\BACKUPSRV")
        Directory.CreateDirectory(server)
        File.Copy(GSale.GSL.GetDSN("01").AccessDBQ, Path.Combine(server, "GSALE.mdf"))
        Dim dsn As New GDsn
        dsn.InitSQLServer("GSale", "BACKUPSRV", "GSALE")
        Dim root As String = NewFolder()
        Dim backup As New GBackup(root & "\20250101100000.GSK")
        Try
            Assert.True(dsn.Save())
            Assert.True(backup.Archive("01", season, EBackupContent.SharedSale), host.Error.ToString())
            Assert.True(File.Exists(Admin.Native(root & "\20250101100000.GSK\SharedSale.bak")))
            Execute(Path.Combine(server, "GSALE.mdf"), "INSERT INTO SCashState (CompanyCode, InternalRef) VALUES ('01', 'AFTER')")
            Assert.True(backup.Restore("01", season, EBackupContent.SharedSale), host.Error.ToString())
            Assert.Equal(0L, CLng(Admin.Scalar(Path.Combine(server, "GSALE.mdf"), "SELECT COUNT(*) FROM SCashState WHERE InternalRef='AFTER'")))

            ' a server out of reach fails the backup, which leaves no folder
            dsn.InitSQLServer("GSale", "NONE", "GSALE")
            Assert.True(dsn.Save())
            Assert.False(New GBackup(root & "\20250102100000.GSK").Archive("01", season, EBackupContent.SharedSale))
            Assert.False(Directory.Exists(Admin.Native(root & "\20250102100000.GSK")))
        Finally
            Directory.Delete(server, True)
            Admin.Reinstall(host)
        End Try
    End Sub

    ''' <summary>The sample company 01 with its licences.</summary>
    Private Shared Function Company() As GData.GCompany
        Dim c As New GData.GCompany
        Assert.True(GData.GD.FindCompany(New GBString("01"), c))
        Return c
    End Function

    ''' <summary>An empty folder of its own for this test's backups.</summary>
    Private Shared Function NewFolder() As String
        Dim folder As String = Installation.Use() & "/Backup/" & Guid.NewGuid().ToString("N")
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>A backup folder with only its manifest, as another installation wrote it.</summary>
    Private Shared Function Manifest(ByVal folder As String, ByVal season As String, ByVal content As EBackupContent) As GBackup
        Directory.CreateDirectory(Admin.Native(folder))
        File.WriteAllText(Admin.Native(folder & "\Manifest.ini"), "[Season]" & vbLf & "Code=" & season & vbLf & "[IXNOREL]" & vbLf & "Content=" & CInt(content) & vbLf)
        Return New GBackup(folder)
    End Function

    Private Shared Function Listed(ByVal backups As List(Of GBackup)) As String()
        Return backups.Select(Function(b) b.ToString()).ToArray()
    End Function

    Private Shared Sub Execute(ByVal file As String, ByVal sql As String)
        Dim db As New GMDBDAO
        Assert.True(db.Init(file))
        Assert.True(db.ExecuteQuery(sql))
        db.Dispose()
    End Sub

End Class
