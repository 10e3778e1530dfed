Imports GBasic
Imports GReport.GDeclaration

''' <summary>The books in reference units (skier-days): the ski book by day and price group, the reference unit book by user and ticket.</summary>
<Collection("Installation")>
Public Class SkiRefUnitBookTest

    <Fact>
    Public Sub SkiBookCountsTheSkierDaysOfEachDay()
        Report.Start()
        Dim book As New GReport.GReportSkiBook
        Dim company As New GData.GCompany
        Assert.True(GData.GDGlobal.GD.FindCompany(New GBString("01"), company))
        Assert.True(book.Make(New GBString("01"), 0, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Report.Day("2025-01-01"), Report.Day("2025-01-31"),
                              ESkiBookGrpCriteria.ESkiBGCDate, ESkiBookGrpCriteria.ESkiBGCPriceGroup, False, "", "", "", Report.Bar()), GB.Error.ToString())
        ' one row a day of January and price group; on the 15th 2 sold - 1 refunded + 1 free, one day's unit each
        Assert.Equal(31, Report.Rows("SELECT * FROM SkiBook").Count)
        Assert.Equal({"20250115|ADULT|Adult|2"}, Report.Rows("SELECT col1, col2, col2label, Count FROM SkiBook WHERE Count <> 0"))
        book.Header(company, "01", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, "Skier days", Report.Day("2025-01-01"), Report.Day("2025-01-31"))
        book.Edit(GUI.GReportViewer.DestinationEnum.eFile, ESkiBookGrpCriteria.ESkiBGCDate, ESkiBookGrpCriteria.ESkiBGCPriceGroup, False, New GBString(""))
        Dim shown = Report.Window()
        Assert.StartsWith("Skier days", shown)
        Assert.Contains("PGrp;1;TRUE", shown)
        Assert.Contains("20250115 |  | ADULT | Adult | 2 | 0 | 0 | 0", shown)
    End Sub

    ''' <summary>With the AM/PM split, a pass of the morning unit counts in the morning column only; by price group, then day.</summary>
    <Fact>
    Public Sub SkiBookSplitsTheMorningPasses()
        Report.Start()
        Dim g1 = ESkiBookGrpCriteria.ESkiBGCPriceGroup, g2 = ESkiBookGrpCriteria.ESkiBGCDate
        Assert.True(New GReport.GReportSkiBook().Make(New GBString("01"), 0, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Report.Day("2025-01-14"),
                                                     Report.Day("2025-01-16"), g1, g2, True, "D", "PM", "S", Report.Bar()), GB.Error.ToString())
        ' the price group's three days, once it is seen
        Assert.Equal({"ADULT|Adult|20250114|0|0|0|0", "ADULT|Adult|20250115|2|2|0|0", "ADULT|Adult|20250116|0|0|0|0"},
                     Report.Rows("SELECT col1, col1label, col2, Count, CountAM, CountPM, CountSeason FROM SkiBook ORDER BY col2"))
    End Sub

    <Fact>
    Public Sub RefUnitBookCountsTheReferenceUnitsByUserAndTicket()
        Report.Start()
        Dim book As New GReport.GReportRefUnitBook
        Dim company As New GData.GCompany
        Dim g = ESaleBookGrpCriteria.ESBGCUser, t = ESaleBookGrpCriteria.ESBGCTicket
        Assert.True(GData.GDGlobal.GD.FindCompany(New GBString("01"), company))
        Assert.True(book.Make(New GBString("01"), 0, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                              Nothing, Nothing, Nothing, Nothing, Nothing, Report.Day("2025-01-01"), Report.Day("2025-01-31"), Nothing, g, t, t, True, True, Report.Bar()), GB.Error.ToString())
        ' the free pass (price 0) and the paid ones less the refund (price 20): one skier-day each
        Assert.Equal({"ADMIN|DAY01|0|1|0|1", "ADMIN|DAY01|20|1|20|1"}, Report.Rows("SELECT Col1, Col3, Price, Quantity, Amount, Count FROM RefUnitBook ORDER BY Price"))
        book.Header(company, "01", "Skier days", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 
                    Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Report.Day("2025-01-01"), Report.Day("2025-01-31"), Nothing)
        book.Edit(GUI.GReportViewer.DestinationEnum.eFile, g, t, t, True, True, New GBString(""), Nothing)
        Dim printed = Report.Printed("RefUnitBook")
        Assert.StartsWith("Reference units book", printed)
        Assert.Contains("FGH1RefUnit=' Skier days'", printed)
        Assert.Contains("| DAY01 | Day pass | ADULT | 1 | 20 | 20 | 1", printed)
    End Sub

End Class
