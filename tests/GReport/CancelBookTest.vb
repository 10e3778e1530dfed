Imports GBasic
Imports GReport.GDeclaration

<Collection("Installation")>
Public Class CancelBookTest

    ''' <summary>
    ''' Only company 01, the ticket criterion, the January 2025 dates and one grouping used for all
    ''' three levels change between calls; the other parameters stay fixed.
    ''' </summary>
    Private Shared Function Make(ByVal book As GReport.GReportCancelBook, ByVal tickets As GCollectionGCriteria, ByVal g1 As ESaleBookGrpCriteria) As Boolean
        Return book.Make(New GBString("01"), Nothing, Nothing, Nothing, Nothing, Nothing, tickets, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                         Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Report.Day("2025-01-01"), Report.Day("2025-01-31"), Nothing, g1, g1, g1, True, True, Report.Bar())
    End Function

    <Fact>
    Public Sub MakeHeaderEditPrintsTheCancelledTicketsByUser()
        Report.Start()
        ' one of the two day passes of the sample's shift cancelled
        Run()
    End Sub

    ''' <summary>With a second currency in GData's config, the amounts are also given in it, at its rate to the main currency.</summary>
    <Fact>
    Public Sub WithASecondCurrencyTheAmountsAreConverted()
        Report.Start()
        Dim data As New GMDBDAO
        Assert.True(data.Init(GB.GPath & "\DB\GData.mdb"))
        ' CHF is given a rate of 0.5 and made the second currency; And runs both queries even if
        ' the first one fails.
        Assert.True(data.ExecuteQuery("INSERT INTO Currency (CompanyCode, Code, CodeAlpha, Label, Rate) VALUES ('01', 'CHF', 'CHF', 'Franc', 0.5)") And data.ExecuteQuery("UPDATE Config SET SecondCurrencyCode='CHF'"))
        ' The connection is closed before Make reads the same database.
        data.Dispose()
        Try
            Assert.True(Make(New GReport.GReportCancelBook, Nothing, ESaleBookGrpCriteria.ESBGCUser), GB.Error.ToString())
            ' 20 at a rate of 0.5 gives 10, both for the price and for the amount.
            Assert.Equal({"20|10|20|10"}, Report.Rows("SELECT Price, EuroPrice, Amount, EuroAmount FROM CancelBook"))
        Finally
            ' Rebuild removes the added currency so that later tests see the sample's data.
            Installation.Rebuild()
        End Try
    End Sub

    Private Sub Run()
        Dim book As New GReport.GReportCancelBook
        Dim company As New GData.GCompany
        Assert.True(GData.GDGlobal.GD.FindCompany(New GBString("01"), company))
        Assert.True(Make(book, Nothing, ESaleBookGrpCriteria.ESBGCUser), GB.Error.ToString())
        ' The one cancelled day pass is listed once, under user ADMIN, for an amount of 20.
        Assert.Equal({"ADMIN|DAY01|Day pass|1|20"}, Report.Rows("SELECT Col1, Ticket, Label, Quantity, Amount FROM CancelBook"))
        book.Header(company, "01", Nothing, Nothing, Nothing, Nothing, Nothing, Report.Crit("DAY"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                    Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Report.Day("2025-01-01"), Report.Day("2025-01-31"), Nothing)
        ' The report is sent to a file, and Report.Printed reads it back by the report's name.
        book.Edit(GUI.GReportViewer.DestinationEnum.eFile, ESaleBookGrpCriteria.ESBGCUser, ESaleBookGrpCriteria.ESBGCUser, ESaleBookGrpCriteria.ESBGCUser, True, True, New GBString("Cancellations"), Nothing, EGraphicType.EGTNone)
        Dim printed = Report.Printed("CancelBookEuro")
        Assert.StartsWith("Cancelled tickets", printed)
        Assert.Contains("FRHEditComp='Company 1 (01)'", printed)
        Assert.Contains("| DAY01 | Day pass | ADULT | 101 |", printed)
        ' a ticket criterion that excludes the day pass leaves nothing
        Assert.True(Make(book, Report.Crit("DAY", False), ESaleBookGrpCriteria.ESBGCUser), GB.Error.ToString())
        ' Make rebuilds the table, so a criterion that excludes DAY leaves it empty.
        Assert.Empty(Report.Rows("SELECT * FROM CancelBook"))
    End Sub

    <Fact>
    Public Sub TestRunsItsGroupingCombinationsIntoItsLog()
        Report.Start()
        Dim grps As New GCollectionGMessage
        For Each g In {ESaleBookGrpCriteria.ESBGCUser, ESaleBookGrpCriteria.ESBGCDate, ESaleBookGrpCriteria.ESBGCCashdesk}
            ' Each grouping is keyed by its enum value as text.
            grps.Add(New GMessage With {.Code = g}, CStr(CInt(g)))
        Next
        ' A unique temporary name keeps runs from sharing a log.
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "cancelbook-test-" & Guid.NewGuid().ToString("N") & ".log")
        Dim log As New GLogFile
        Assert.True(log.Init(path))
        Try
            Assert.True(New GReport.GReportCancelBook().Test(New GBString("01"), Report.Day("2025-01-01"), Report.Day("2025-01-31"), grps, log, Report.Bar()), GB.Error.ToString())
            ' The log is closed before its text is read.
            log.CloseLog()
            Dim text As String = IO.File.ReadAllText(path)
            Assert.Contains("ESBGCUser, ESBGCDate, ESBGCCashdesk", text)
            Assert.Contains("ESBGCCashdesk, ESBGCUser, ESBGCDate", text)
            ' Splitting on the end marker and taking one away counts its occurrences: three runs,
            ' two of whose grouping orders are checked above.
            Assert.Equal(3, text.Split({"Fin de traitement: True"}, StringSplitOptions.None).Length - 1)
        Finally
            ' The temporary log is deleted even when an assertion fails.
            IO.File.Delete(path)
        End Try
    End Sub

End Class
