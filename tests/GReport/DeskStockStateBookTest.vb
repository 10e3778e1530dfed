Imports GBasic

<Collection("Installation")>
Public Class DeskStockStateBookTest

    <Fact>
    Public Sub MakeHeaderEditPrintsThePaperUsedAndGivenPerDesk()
        Report.Start()
        Dim book As New GReport.GReportDeskStockStateBook
        Dim company As New GData.GCompany
        Assert.True(GData.GDGlobal.GD.FindCompany(New GBString("01"), company))
        ' the book counts from the season's start: the sample's season starts after its shift, so it starts earlier here
        Dim config = GData.GDGlobal.GD.GDConfig
        ' The season start of the shared GDConfig is saved here so that the Finally block can
        ' write it back. Update(True) stores the change, so it would otherwise outlast the test.
        Dim seasonStart As Date = config.StartDate.Value
        config.StartDate.Value = #1/1/2025#
        Assert.True(config.Update(True))
        Try
            ' Make takes only the company, the end date and the status bar. Counting starts from
            ' the season start set just above.
            Assert.True(book.Make(New GBString("01"), Report.Day("2025-01-31"), Report.Bar()), GB.Error.ToString())
            ' Two work tables come out. ModelStockStateBook holds the paper used (2, with stock
            ' value 0.5), and ModelStockStateBook2 holds the paper sent to desk D1 (100).
            Assert.Equal({"D1|P1|Ticket card|2|0.5"}, Report.Rows("SELECT Code, PaperCode, PaperLabel, QuantityUsed, StockValue FROM ModelStockStateBook"))
            Assert.Equal({"D1|P1|100"}, Report.Rows("SELECT Code, PaperCode, QuantitySend FROM ModelStockStateBook2"))
            book.Header(company, "01", Report.Day("2025-01-31"))
            book.Edit(GUI.GReportViewer.DestinationEnum.eFile)
            Dim printed = Report.Printed("DeskStockStateBook")
            Assert.Contains("FRHEditComp='Company 1 (01)'", printed)
            Assert.Contains("D1 | P1 | Ticket card | 2 | 0.5 | EUR", printed)
            ' Both tables appear in the one printed file: the used line with its EUR value, then
            ' the sent line with 100.
            Assert.Contains("D1 | P1 | Ticket card | 100", printed)
        Finally
            ' Restores the saved start date before the rebuild, whether or not an assertion
            ' failed.
            config.StartDate.Value = seasonStart
            config.Update(True)
            Installation.Rebuild()
        End Try
    End Sub

End Class
