Imports GBasic
Imports GReport.GDeclaration

<Collection("Installation")>
Public Class AnomaliesBookTest

    <Fact>
    Public Sub MakeHeaderEditPrintsTheAnomaliesOfThePeriodGroupedByUser()
        Dim gr = Report.Start()
        Dim book As New GReport.GReportAnomaliesBook
        Dim company As New GData.GCompany
        Assert.True(GData.GDGlobal.GD.FindCompany(New GBString("01"), company))
        ' All three grouping levels are by user.
        Dim g1 = ESaleBookGrpCriteria.ESBGCUser, g2 = ESaleBookGrpCriteria.ESBGCUser, g3 = ESaleBookGrpCriteria.ESBGCUser
        ' The run covers company 01, user ADMIN and January 2025, with no calendar.
        Assert.True(book.Make(New GBString("01"), Report.Crit("ADMIN"), Nothing, Nothing, Nothing, Nothing, Report.Day("2025-01-01"), Report.Day("2025-01-31"), Nothing, g1, g2, g3, Report.Bar()), GB.Error.ToString())
        ' Each row comes back with its columns joined by a bar: user, error code, error label and
        ' ticket number.
        Assert.Equal({"ADMIN|3|Ticket not printed|102"}, Report.Rows("SELECT Col1, ErrorCode, ErrorLabel, TicketNumber FROM AnomaliesBook"))
        book.Header(company, "01", Report.Crit("ADMIN"), Nothing, Nothing, Nothing, Nothing, Report.Day("2025-01-01"), Report.Day("2025-01-31"), Nothing)
        ' Edit shows the report, and Report.Window returns the shown text checked below.
        book.Edit(0, g1, g2, g3, New GBString(""), Nothing)
        Dim shown = Report.Window()
        Assert.Contains("FRHEditComp='Company 1 (01)'", shown)
        Assert.Contains("FRHEndDate='End Date: 01/31/2025'", shown)
        Assert.Contains("| 3 | Ticket not printed | ADMIN | D1 | 102", shown)
        Assert.Contains("| ADMIN (ADMIN)", shown)
        ' a user criterion that excludes the only cashier leaves nothing
        Assert.True(book.Make(New GBString("01"), Report.Crit("ADMIN", False), Nothing, Nothing, Nothing, Nothing, Report.Day("2025-01-01"), Report.Day("2025-01-31"), Nothing, g1, g2, g3, Report.Bar()), GB.Error.ToString())
        ' Make rebuilds the table on each run, so the rows of the first run are gone.
        Assert.Empty(Report.Rows("SELECT * FROM AnomaliesBook"))
    End Sub

    <Fact>
    Public Sub MakeOverACalendarPutsEachRowInItsPeriod()
        Report.Start()
        Dim book As New GReport.GReportAnomaliesBook
        Dim g = ESaleBookGrpCriteria.ESBGCUser
        ' no dates: the periods of calendar C1 (January 2025) bound the run
        Assert.True(book.Make(New GBString("01"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, New GBString("C1"), g, g, g, Report.Bar()), GB.Error.ToString())
        ' Each row carries the label of the calendar period its date falls in.
        Assert.Equal({"January|3"}, Report.Rows("SELECT PeriodLabel, ErrorCode FROM AnomaliesBook"))
        Assert.Equal({"January"}, Report.Rows("SELECT Label FROM TMP_Periods"))
    End Sub

End Class
