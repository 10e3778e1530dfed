Imports System.IO
Imports BrilaRix
Imports GBasic

''' <summary>
''' 006's resets and compaction on the sample installation: company 01, central desk C1, cash desk
''' D1, season S2025 opened and active.
''' </summary>
<Collection("Installation")>
Public Class ResetTest

    <Fact>
    Public Sub ResetSaleOnTheCentralEmptiesTheSaleDataButTheInvoicingSettings()
        Dim host As GGAdmin = Admin.Start()
        ' Queue leaves one file in WAIT and one in INPROCESS, so the reset's emptying of both
        ' print folders can be seen.
        Queue()
        Try
            ' the company's accounting on a SQL Server (driver type 2): its database is dropped
            Dim server As New GSQLServer, script As String = Path.GetTempFileName()
            ' The name comes from SQLServerDBName for company 01 and season S2025, the same name
            ' the reset is expected to drop.
            Dim name As String = GAccount.GA.SQLServerDBName("01", "S2025"), source As New GDsn
            ' The script only has to create a CashState table; it is a temporary file deleted once
            ' the database exists.
            File.WriteAllText(script, "CREATE TABLE CashState (CompanyCode varchar(5))")
            Directory.CreateDirectory(Admin.Native(GB.G7Path & "\SQLServer\(local)"))
            ' And evaluates both sides, so CreateDatabase runs even if Connect fails; the
            ' assertion still fails in that case.
            Assert.True(server.Connect("(local)", "", "") And server.CreateDatabase(name, script))
            File.Delete(script)
            ' The data source GAccount01 points at the new database and is saved before InitGA, so
            ' company 01's accounting is opened on SQL Server.
            source.InitSQLServer("GAccount01", "(local)", name)
            Assert.True(source.Save() And host.InitGA(New GBString("01")))

            ' The host is central here, because the cash-desk tests set IsCentral back to True, so
            ' C1 resets the whole company's shared sales.
            Assert.True(New GMReset().ResetSale("01", "C1"), GB.Error.ToString())
            Assert.False(server.IsExistDatabase(name))
            ' Every shared SCashState and SOperation row goes, whatever its desk; the two counts
            ' are summed so one assertion covers both tables.
            Assert.Equal(0L, Count(SharedSale, "SCashState") + Count(SharedSale, "SOperation"))
            ' the company's folder keeps its invoicing database, cleaned: the settings stay, the invoices go
            Assert.Equal({"GInvoicing.mdb"}, Entries(GB.GPath & "\DB\01"))
            Assert.Equal(1L, Count(GB.GPath & "\DB\01\GInvoicing.mdb", "Config"))
            Assert.Equal(0L, Count(GB.GPath & "\DB\01\GInvoicing.mdb", "Invoice"))
            ' Printers' ticket numbers are cleared along with the sale data.
            Assert.Equal(0L, Count(GB.GPath & "\DB\GDevice.MDB", "LastTicketNumber"))
            ' this machine's season data keeps its transmission database, emptied
            Assert.Equal({"GTransmission.MDB"}, Entries(GB.GLocalPath & "\LocalDB\S2025"))
            Assert.Equal(0L, Count(GB.GLocalPath & "\LocalDB\S2025\GTransmission.MDB", "AccountState"))
            Assert.Empty(Entries(GB.GPath & "\Supervision"))
            Assert.Empty(Entries(GB.GLocalPath & "\PRINT\WAIT"))
            Assert.Empty(Entries(GB.GLocalPath & "\PRINT\INPROCESS"))
            ' the rest stays
            Assert.Equal(1L, Count(GB.GPath & "\DB\GData.mdb", "Company"))
            Assert.Equal(1L, Count(GB.GPath & "\DB\GGCLient.mdb", "Client"))
        Finally
            Admin.Reinstall(host)
        End Try
    End Sub

    <Fact>
    Public Sub ResetSaleOnACashDeskEmptiesItsOwnSharedSalesAndTheWholeCompanyFolder()
        Dim host As GGAdmin = Admin.Start()
        ' IsCentral False makes the same reset run as a cash desk; it is set back to True in
        ' Finally before Reinstall.
        host.IsCentral = False
        Queue()
        Try
            Assert.True(New GMReset().ResetSale("01", "D1"), GB.Error.ToString())
            ' One SCashState row remains, and the next line shows it is not D1's, so only the
            ' calling desk's shared rows are removed.
            Assert.Equal(1L, Count(SharedSale, "SCashState"))
            Assert.Equal(0L, Count(SharedSale, "SCashState WHERE CashDeskCode='D1'") + Count(SharedSale, "SOperation WHERE CashDeskCode='D1'"))
            ' Unlike the central reset, the company folder is emptied entirely, including
            ' GInvoicing.mdb.
            Assert.Empty(Entries(GB.GPath & "\DB\01"))
            Assert.Equal(0L, Count(GB.GPath & "\DB\GDevice.MDB", "LastTicketNumber"))
            Assert.Equal({"GTransmission.MDB"}, Entries(GB.GLocalPath & "\LocalDB\S2025"))
            Assert.Empty(Entries(GB.GPath & "\Supervision"))
            Assert.Empty(Entries(GB.GLocalPath & "\PRINT\WAIT"))
            Assert.Equal(1L, Count(GB.GPath & "\DB\GData.mdb", "Company"))
        Finally
            host.IsCentral = True
            Admin.Reinstall(host)
        End Try
    End Sub

    <Fact>
    Public Sub InitSaleRebuildsTheSeasonDataFromTheModelsAndMovesTheTransmissionOutOfTheSeason()
        Dim host As GGAdmin = Admin.Start()
        host.IsCentral = False
        Queue()
        Try
            Assert.True(New GMReset().InitSale("01", "D1"))
            Assert.Equal(1L, Count(SharedSale, "SCashState"))
            Assert.Equal(0L, Count(SharedSale, "SCashState WHERE CashDeskCode='D1'"))
            ' The season's DB and INI folders end with exactly the entries of ModelDB and
            ' ModelINI, both compared sorted.
            Assert.Equal(Entries(GB.G7Path & "\ModelDB"), Entries(GB.GPath & "\DB"))
            Assert.Equal(0L, Count(GB.GPath & "\DB\GDevice.MDB", "LastTicketNumber"))
            Assert.Equal(Entries(GB.G7Path & "\ModelINI"), Entries(GB.GPath & "\INI"))
            Assert.Empty(Entries(GB.GPath & "\Supervision"))
            ' The season's local folder is removed, and the transmission database is checked,
            ' empty, under G7Path's LocalDB instead.
            Assert.False(Directory.Exists(Admin.Native(GB.GLocalPath & "\LocalDB\S2025")))
            Assert.Equal(0L, Count(GB.G7Path & "\LocalDB\GTransmission.MDB", "AccountState"))
            Assert.Empty(Entries(GB.GLocalPath & "\PRINT\INPROCESS"))
        Finally
            host.IsCentral = True
            Admin.Reinstall(host)
        End Try
    End Sub

    <Fact>
    Public Sub ResetRentalsEmptiesTheRentalsTheirHistoryAndGuarantees()
        Dim host As GGAdmin = Admin.Start()
        Dim rental As String = GB.GPath & "\DB\GGRental.mdb"
        Try
            Assert.True(New GMReset().ResetRentals(), GB.Error.ToString())
            ' The three rental tables are summed, so a single zero proves each of them is empty,
            ' while the client database stays untouched.
            Assert.Equal(0L, Count(rental, "Rental") + Count(rental, "RentalHisto") + Count(rental, "Guarantee"))
            Assert.Equal(1L, Count(GB.GPath & "\DB\GGCLient.mdb", "Client"))
        Finally
            Admin.Reinstall(host)
        End Try
    End Sub

    <Fact>
    Public Sub ResetSalesClientsKeepsTheClientsResetAllClientsRemovesThem()
        Dim host As GGAdmin = Admin.Start()
        Dim clients As String = GB.GPath & "\DB\GGCLient.mdb"
        Try
            ' ResetSalesClients clears orders but keeps the one client; ResetAllClients then
            ' removes it, and that second check relies on the client surviving the first call.
            Assert.True(New GMReset().ResetSalesClients(), GB.Error.ToString())
            Assert.Equal(0L, Count(clients, "CurrentOrder") + Count(clients, "SOOrder"))
            Assert.Equal(1L, Count(clients, "Client"))
            Assert.True(New GMReset().ResetAllClients(), GB.Error.ToString())
            Assert.Equal(0L, Count(clients, "Client"))
        Finally
            Admin.Reinstall(host)
        End Try
    End Sub

    <Fact>
    Public Sub CompactCompactsTheSeasonsDatabasesAndTheCompanysOnes()
        Dim host As GGAdmin = Admin.Start()
        ' These are the season's GData and company 01's accounting and invoicing databases, the
        ' ones Compact("01") is expected to shrink.
        Dim files() As String = {GB.GPath & "\DB\GData.mdb", GB.GPath & "\DB\01\GAccount.mdb", GB.GPath & "\DB\01\GInvoicing.mdb"}
        Try
            For Each f As String In files
                ' Each file is bloated first, so compaction has free pages to reclaim.
                Bloat(f)
            Next
            ' Sizes are taken after bloating; each file must end strictly smaller than this.
            Dim before() As Long = files.Select(Function(f) New FileInfo(Admin.Native(f)).Length).ToArray()
            Assert.True(New GMCompactDB().Compact("01"), GB.Error.ToString())
            For i As Integer = 0 To files.Length - 1
                Assert.True(New FileInfo(Admin.Native(files(i))).Length < before(i), files(i))
            Next
            ' The compaction must keep the data: one company and two cash states.
            Assert.Equal(1L, Count(files(0), "Company"))
            Assert.Equal(2L, Count(files(1), "CashState"))
        Finally
            Admin.Reinstall(host)
        End Try
    End Sub

    Private ReadOnly Property SharedSale() As String
        Get
            ' The shared sale database sits under GSharedPath and not GPath, so it outlives the
            ' company and season folders.
            Return GData.GD.GSharedPath & "\DB\GSale.mdb"
        End Get
    End Property

    Private Shared Function Count(ByVal file As String, ByVal table As String) As Long
        ' The table name is appended after FROM, so a caller can add a WHERE clause, as in
        ' "SCashState WHERE CashDeskCode='D1'".
        Return CLng(Admin.Scalar(file, "SELECT COUNT(*) FROM " & table))
    End Function

    ''' <summary>The names of the files and folders in a folder, sorted.</summary>
    Private Shared Function Entries(ByVal folder As String) As String()
        Dim names = Directory.GetFileSystemEntries(Admin.Native(folder)).Select(Function(e) Path.GetFileName(e)).ToList()
        ' The ordinal sort puts uppercase before lowercase and gives a fixed order to compare
        ' against literal arrays.
        names.Sort(StringComparer.Ordinal)
        Return names.ToArray()
    End Function

    ''' <summary>Leaves free pages in a database: a large table made and dropped.</summary>
    Private Shared Sub Bloat(ByVal file As String)
        Dim db As New GMDBDAO
        Assert.True(db.Init(file))
        Assert.True(db.ExecuteQuery("CREATE TABLE Bloat (Data text)"))
        ' Fifty rows of 4000 characters, then DROP TABLE, leave the pages they took free inside
        ' the file.
        For i As Integer = 1 To 50
            Assert.True(db.ExecuteQuery("INSERT INTO Bloat VALUES ('" & New String("x"c, 4000) & "')"))
        Next
        Assert.True(db.ExecuteQuery("DROP TABLE Bloat"))
        db.Dispose()
    End Sub

    ''' <summary>A print request waiting and one in process, as the print queue holds them.</summary>
    Private Shared Sub Queue()
        ' Empty files are enough, since the tests only check that the folders end empty.
        File.WriteAllText(Admin.Native(GB.GLocalPath & "\PRINT\WAIT\C1_1-1-1.1"), "")
        File.WriteAllText(Admin.Native(GB.GLocalPath & "\PRINT\INPROCESS\C1_2-1-1.1"), "")
    End Sub

End Class
