Imports GBasic
Imports GReport.GDeclaration

<Collection("Installation")>
Public Class CheckTicketNumberTest

    <Fact>
    Public Sub MakeHeaderEditShowsAShiftNotStartingAtTicketOne()
        Report.Start()
        Dim check As New GReport.GReportCheckTicketNumber
        Dim company As New GData.GCompany
        Assert.True(GData.GDGlobal.GD.FindCompany(New GBString("01"), company))
        Dim g = ECheckTicketNumberGrpCriteria.ECTNGCUser
        ' Selects cashier ADMIN over January 2025 and groups by user. The two Nothing criteria
        ' leave the other filters open.
        Assert.True(check.Make(New GBString("01"), Report.Crit("ADMIN"), Nothing, Nothing, Report.Day("2025-01-01"), Report.Day("2025-01-31"), g, Report.Bar()), GB.Error.ToString())
        ' the user's first shift of the period starts at 101, not at 1: flagged with message (25, 21)
        Assert.Equal({"ADMIN|101|102|Value"}, Report.Rows("SELECT Usercode, NumFirstTicket, NumLastTicket, CheckNumber FROM CheckTicketNumber"))
        ' The header gets the same ADMIN criterion and January period that Make used.
        check.Header(company, "01", Report.Crit("ADMIN"), Nothing, Nothing, Report.Day("2025-01-01"), Report.Day("2025-01-31"))
        check.Edit(GUI.GReportViewer.DestinationEnum.eFile, g, New GBString(""))
        ' This report is checked through Report.Window, which reads the text of the last opened
        ' form and then closes it, although Edit was given the file destination.
        Dim shown = Report.Window()
        Assert.Contains("FRHEditComp='Company 1 (01)'", shown)
        ' The shown line puts the shift's identifiers before the first and last tickets, 101 and
        ' 102, and the check column.
        Assert.Contains("| ADMIN | M1 | D1 | 1 | 101 | 102 | Value", shown)
    End Sub

End Class
