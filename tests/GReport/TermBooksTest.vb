Imports GBasic
Imports GReport.GDeclaration

''' <summary>The term books: a contract customer's sales, orders and payments, and its term payments.</summary>
<Collection("Installation")>
Public Class TermBooksTest

    <Fact>
    Public Sub MakeHeaderEditPrintTheSampleTermCustomer()
        Report.Start()
        Dim company As New GData.GCompany
        Assert.True(GData.GDGlobal.GD.FindCompany(New GBString("01"), company))
        ' The file destination is used by both Edit calls, so Report.Printed can read the output
        ' back.
        Dim file As Short = GUI.GReportViewer.DestinationEnum.eFile
        Dim first As GBDate = Report.Day("2025-12-01"), last As GBDate = Report.Day("2025-12-31")

        ' HOTEL's day: its sale on voucher V100 (1), its payments on term and in cash (2), its order on V101 (3, with the detail)
        Dim book As New GReport.GReportTermBook
        ' Make takes the company object, not its code. The whole month is selected and every
        ' filter is Nothing.
        Assert.True(book.Make(company, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                              first, last, True, Nothing, Report.Bar()), GB.Error.ToString())
        ' Sorting on TermAmount last puts the cash payment (term 0, cash 20) before the term one
        ' (40). The sale's 3 × 20 = 60 is covered by 40 + 20.
        Assert.Equal({"HOTEL|V100|1|DAY01|3|60|0|0|0|0", "HOTEL|V100|2||0|0|0|0|0|20", "HOTEL|V100|2||0|0|0|0|40|0", "HOTEL|V101|3|DAY01|0|0|1|20|0|0"},
                     Report.Rows("SELECT ContractCustomerCode, Voucher, OperationType, Ticket, Quantity, Amount, OrderQuantity, OrderAmount, TermAmount, CashAmount FROM TermBook ORDER BY Voucher, OperationType, TermAmount"))
        ' HOTEL is given only to Header, for the printed criteria. Make was not filtered.
        book.Header(company, "01", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Report.Crit("HOTEL"), Nothing, Nothing, Nothing, first, last, Nothing)
        ' EGTNone asks for no graph. Compare the pie test below.
        book.Edit(company, file, True, True, New GBString(""), Nothing, EGraphicType.EGTNone)
        Dim text As String = Report.Printed("TermBookEuro")
        Assert.Contains("FGF3TotalVoucher='Total Voucher'", text)
        ' Quantity 3 at unit price 20 gives the 60 of the sale row.
        Assert.Contains("HOTEL | Hotel Alpina | V100 | 1 | DAY01 | Day pass | 12/20/2025 00:00:00 | 3 | 20 | 60", text)

        ' the term part of its payments, per day and cashier
        Dim payments As New GReport.GReportTermPayment
        Dim grp = EListPayGrpCriteria.ELPGCDateCashier
        ' Grouped per day and cashier. Only the term part is kept: 40, not the cash 20.
        Assert.True(payments.Make(New GBString("01"), Nothing, Nothing, Nothing, Nothing, Nothing, first, last, Nothing, grp, True, True, Report.Bar()), GB.Error.ToString())
        Assert.Equal({"HOTEL|Hotel Alpina|V100|ADMIN|Administrator|1|40"}, Report.Rows("SELECT ContractCustomerCode, ContractCustomerLabel, Voucher, CashierCode, CashierName, NbOperation, Amount FROM TermPayment"))
        payments.Header(company, "01", Nothing, Nothing, Nothing, Nothing, Report.Crit("HOTEL"), first, last, Nothing)
        payments.Edit(file, grp, True, True, New GBString(""), Nothing, EGraphicType.EGTNone)
        text = Report.Printed("ListPaymentTermEuro")
        Assert.Contains("FGrp='2'", text)
        Assert.Contains("HOTEL | Hotel Alpina | V100 | 12/20/2025 00:00:00 | ADMIN | 1 | 40", text)
    End Sub

    ''' <summary>With the company's term-book info, a sale splits into the quantity that carries each info and the rest.</summary>
    <Fact>
    Public Sub WithATermBookInfoASaleSplitsByItsInfo()
        Report.Start()
        Try
            ' SplitByInfo changes the company's term-book info, so Finally rebuilds the
            ' installation and initialises company 01's accounting again for the tests that
            ' follow.
            SplitByInfo()
        Finally
            Installation.Rebuild()
            Assert.True(GAccount.GA.Init(New GBString("01")))
        End Try
    End Sub

    ''' <summary>The same on a SQL Server accounting database, where the flagging UPDATE takes its joined table in FROM.</summary>
    <Fact>
    Public Sub OnSQLServerTheSaleSplitsToo()
        Report.Start()
        ' The SQL Server database name for company 01, used below as both the .mdf file name and
        ' the DSN's database.
        Dim name As String = GAccount.GA.SQLServerDBName("01", "S2025")
        Dim server As String = Installation.Use() & "/G7/SQLServer/(local)"
        IO.Directory.CreateDirectory(server)
        ' Copies the company's accounting file to an .mdf under the server folder, overwriting a
        ' copy left by an earlier run.
        IO.File.Copy(SqlStandIn.SqliteDb.NativePath(GAccount.GA.GetDSN("01").AccessDBQ), server & "/" & name & ".mdf", True)
        Dim source As New GDsn
        source.InitSQLServer("GAccount01", "(local)", name)
        ' And runs both, and the accounting database is initialised again so the next check can
        ' see the saved DSN.
        Assert.True(source.Save() And GAccount.GA.Init(New GBString("01")))
        ' The test stops here unless the driver really switched, so SplitByInfo runs against SQL
        ' Server.
        Assert.Equal(GDeclaration.EDBDriverType.ESQLServer, GAccount.GA.BaseType)
        Try
            SplitByInfo()
        Finally
            ' The rebuild and new Init restore the default accounting database even after a
            ' failure.
            Installation.Rebuild()
            Assert.True(GAccount.GA.Init(New GBString("01")))
        End Try
    End Sub

    ''' <summary>
    ''' Shared by both split tests. It sets the company's term-book info to 01/ROOM in memory, then
    ''' makes the book with False in place of the True used above.
    ''' </summary>
    Private Shared Sub SplitByInfo()
        Dim company As New GData.GCompany
        Assert.True(GData.GDGlobal.GD.FindCompany(New GBString("01"), company))
        company.TermBookInfo_CompanyCode.Value = "01"
        company.TermBookInfo_Code.Value = "ROOM"
        ' two of the three passes carry room 12
        Assert.True(New GReport.GReportTermBook().Make(company, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                    Nothing, Nothing, Report.Day("2025-12-01"), Report.Day("2025-12-31"), False, Nothing, Report.Bar()), GB.Error.ToString())
        ' DESC puts the 12 row before the empty one. Of three passes at 20, two carry room 12,
        ' giving 2 × 20 = 40; the remaining one gives 20.
        Assert.Equal({"12|2|40", "|1|20"}, Report.Rows("SELECT Info, Quantity, Amount FROM TermBook WHERE OperationType = 1 ORDER BY Info DESC"))
    End Sub

    ''' <summary>Edit keeps the detail flag and the validity-date caption beside the graph flag and the symbol place, and asks for the pie it is given.</summary>
    <Fact>
    Public Sub EditKeepsEveryFormulaAndDrawsThePie()
        Report.Start()
        Dim company As New GData.GCompany
        Assert.True(GData.GDGlobal.GD.FindCompany(New GBString("01"), company))
        Dim first As GBDate = Report.Day("2025-12-01"), last As GBDate = Report.Day("2025-12-31")
        Dim book As New GReport.GReportTermBook
        Assert.True(book.Make(company, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                              first, last, True, Nothing, Report.Bar()), GB.Error.ToString())
        book.Header(company, "01", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, first, last, Nothing)
        ' EGTPie is the only change from the printing test's Edit call.
        book.Edit(company, GUI.GReportViewer.DestinationEnum.eFile, True, True, New GBString(""), Nothing, EGraphicType.EGTPie)
        Dim text As String = Report.Printed("TermBookEuro")
        Assert.Contains("FDetailCmd='1'", text)
        Assert.Contains("FGH3ValidityDate=", text)
        Assert.Contains("FGraph='TRUE'", text)
        Assert.Contains("FSymbolPlace=", text)
        ' Reads the shared field GRI from GReport.GGlobal through reflection.
        Dim gri = GetType(GReport.GGReport).Assembly.GetType("GReport.GGlobal").GetField("GRI").GetValue(Nothing)
        ' Takes that object's non-public field CR as a GReportDoc, to reach the graph settings
        ' Edit left on it.
        Dim doc = CType(GetType(GReport.GGReport).GetField("CR", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(gri), GUI.GReportDoc)
        ' The pie passed to Edit shows up as the first graph type.
        Assert.Equal("REPORTHDR.0.4;0;PIE", doc.GraphType(0))
    End Sub

End Class
