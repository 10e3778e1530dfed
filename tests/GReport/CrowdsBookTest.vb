Imports GBasic
Imports GReport.GDeclaration

<Collection("Installation")>
Public Class CrowdsBookTest

    <Fact>
    Public Sub MakeHeaderEditPrintsTheTransactionsPerHourByUser()
        Report.Start()
        Dim book As New GReport.GReportCrowdsBook
        Dim company As New GData.GCompany
        Assert.True(GData.GDGlobal.GD.FindCompany(New GBString("01"), company))
        Dim g = ESaleBookGrpCriteria.ESBGCUser
        ' frq, unit and first are held in variables so that Make and Edit receive the same values.
        ' first starts empty.
        Dim frq As Short = 1, unit As Short = 17, first As String = ""
        Assert.True(book.Make(New GBString("01"), Report.Crit("ADMIN"), Nothing, Nothing, Report.Day("2025-01-01"), Report.Day("2025-01-31"), Nothing, g, g, g, True, True, Report.Bar(), frq, unit, first), GB.Error.ToString())
        ' the day's transactions at 09:10 and 09:30 counted in the hour ending at 10:00, that at 10:00 in the next
        Assert.Equal({"25/01/15 10:00|ADMIN|2", "25/01/15 11:00|ADMIN|1"}, Report.Rows("SELECT CrowdsTime, CrowdsCol1, CrowdsNbTrans FROM CrowdsBook"))
        book.Header(company, Report.Crit("ADMIN"), Nothing, Nothing, Report.Day("2025-01-01"), Report.Day("2025-01-31"), Nothing)
        ' Edit repeats Make's three user groupings and both flags, asks for no graph (EGTNone) and
        ' passes frq and unit again.
        book.Edit(GUI.GReportViewer.DestinationEnum.eFile, g, g, g, True, True, New GBString(""), Nothing, EGraphicType.EGTNone, frq, unit)
        Dim printed = Report.Printed("CrowdsBook")
        Assert.Contains("FRHEditComp='Company 1 (01)'", printed)
        Assert.Contains("ADMIN | Administrator  | 25/01/15 10:00 | 2", printed)
        ' a user criterion that excludes the only cashier leaves nothing
        Assert.True(book.Make(New GBString("01"), Report.Crit("ADMIN", False), Nothing, Nothing, Report.Day("2025-01-01"), Report.Day("2025-01-31"), Nothing, g, g, g, True, True, Report.Bar(), frq, unit, first), GB.Error.ToString())
        Assert.Empty(Report.Rows("SELECT * FROM CrowdsBook"))
    End Sub

End Class
