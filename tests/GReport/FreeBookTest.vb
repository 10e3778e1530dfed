Imports GBasic
Imports GReport.GDeclaration

<Collection("Installation")>
Public Class FreeBookTest

    <Fact>
    Public Sub MakeHeaderEditPrintsTheFreeTicketsByUser()
        Report.Start()
        ' Run holds the whole scenario, so the SQL Server test can repeat it unchanged against
        ' another database.
        Run()
    End Sub

    ''' <summary>The same on a SQL Server accounting database, where the flagging UPDATE takes its joined tables in FROM.</summary>
    <Fact>
    Public Sub OnSQLServerTheFreeTicketsAreFlaggedToo()
        Report.Start()
        ' Takes the SQL Server database name that GAccount gives for "01" and "S2025". The
        ' accounting database file is then copied as name.mdf under the installation's
        ' SQLServer\(local) folder.
        Dim name As String = GAccount.GA.SQLServerDBName("01", "S2025")
        Dim server As String = Installation.Use() & "/G7/SQLServer/(local)"
        IO.Directory.CreateDirectory(server)
        IO.File.Copy(SqlStandIn.SqliteDb.NativePath(GAccount.GA.GetDSN("01").AccessDBQ), server & "/" & name & ".mdf", True)
        Dim source As New GDsn
        ' Saves a DSN named GAccount01 for server (local) and that database, then initialises
        ' GAccount again so that BaseType reads SQL Server. And, unlike AndAlso, evaluates both
        ' calls even when Save fails.
        source.InitSQLServer("GAccount01", "(local)", name)
        Assert.True(source.Save() And GAccount.GA.Init(New GBString("01")))
        Assert.Equal(GDeclaration.EDBDriverType.ESQLServer, GAccount.GA.BaseType)
        Try
            Run()
        Finally
            ' Run has already rebuilt the installation once. This second rebuild is followed by a
            ' fresh GAccount.Init, so the shared accounting state is read again from the rebuilt
            ' installation.
            Installation.Rebuild()
            Assert.True(GAccount.GA.Init(New GBString("01")))
        End Try
    End Sub

    Private Shared Sub Run()
        ' the sample's day pass given free to the staff (free reason in the company's free-sale info FREE)
        Try
            Dim company As New GData.GCompany
            Assert.True(GData.GDGlobal.GD.FindCompany(New GBString("01"), company))
            ' The free-sale info code FREE is set on this company object, and the same object is
            ' then passed to Make, Header and Edit.
            company.FreeBookSaleDiscount_Code.Value = "FREE"
            Dim book As New GReport.GReportFreeBook
            Dim g = ESaleBookGrpCriteria.ESBGCUser
            ' Every criterion is Nothing, so only the January period and the user grouping apply.
            Assert.True(book.Make(company, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                                  Report.Day("2025-01-01"), Report.Day("2025-01-31"), Nothing, g, g, g, True, True, Report.Bar()), GB.Error.ToString())
            ' The expected row is ticket 103 of DAY01, given once under info STAFF with its label.
            Assert.Equal({"ADMIN|DAY01|103|1|STAFF|Staff"}, Report.Rows("SELECT Col1, Ticket, NumTicket, InfoQte, Info, InfoLabel FROM FreeBook"))
            book.Header(company, "01", Nothing, Nothing, Report.Crit("ADMIN"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                        Report.Day("2025-01-01"), Report.Day("2025-01-31"), Nothing)
            ' Unlike the other books, Edit takes the company object again, plus its code as a
            ' GBString.
            book.Edit(company, GUI.GReportViewer.DestinationEnum.eFile, g, g, g, New GBString("01"), True, True, New GBString(""), Nothing, EGraphicType.EGTNone)
            Dim printed = Report.Printed("FreeBook")
            Assert.Contains("FRHEditComp='Company 1 (01)'", printed)
            Assert.Contains("| DAY01 | Day pass | ADULT | 103 | 1 | STAFF", printed)
            ' a user criterion that excludes the only cashier leaves nothing
            Assert.True(book.Make(company, Nothing, Nothing, Report.Crit("ADMIN", False), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                                  Report.Day("2025-01-01"), Report.Day("2025-01-31"), Nothing, g, g, g, True, True, Report.Bar()), GB.Error.ToString())
            Assert.Empty(Report.Rows("SELECT * FROM FreeBook"))
        Finally
            ' This rebuild runs even when an assertion fails, so the FREE code set on the company
            ' does not reach later tests.
            Installation.Rebuild()
        End Try
    End Sub

End Class
