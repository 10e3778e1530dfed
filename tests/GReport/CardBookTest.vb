Imports GBasic
Imports GReport.GDeclaration

''' <summary>
''' xUnit runs the tests of the Installation collection one after another, not in parallel. These
''' tests need that because they share the single GGReport that Report.Start keeps, and the same
''' installation files.
''' </summary>
<Collection("Installation")>
Public Class CardBookTest

    ''' <summary>
    ''' Runs the card book for company 01 over January 2025 on action cards, grouping by user on all
    ''' three levels. Only the card criterion changes between calls, and the empty table at the end
    ''' shows that a later call replaces the earlier rows.
    ''' </summary>
    Private Shared Function Make(ByVal book As GReport.GReportCardBook, ByVal cards As GCollectionGCriteria) As Boolean
        Dim g = ECardBookGrpCriteria.ECBGCUser
        Return book.Make(New GBString("01"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, cards,
                         Report.Day("2025-01-01"), Report.Day("2025-01-31"), ECardType.ECTAction, g, g, g, True, Report.Bar())
    End Function

    <Fact>
    Public Sub MakeHeaderEditPrintsTheSalesOnActionCardsByUser()
        Report.Start()
        Dim book As New GReport.GReportCardBook
        Dim company As New GData.GCompany
        Assert.True(GData.GDGlobal.GD.FindCompany(New GBString("01"), company))
        ' Nothing as the card criterion leaves cards unfiltered. The assertion message reports
        ' GB.Error, so a failing Make shows its reason.
        Assert.True(Make(book, Nothing), GB.Error.ToString())
        Assert.Equal({"ADMIN|DAY01|1234567|2|40"}, Report.Rows("SELECT Col1, Ticket, CardNumber, Quantity, Amount FROM CardBook"))
        ' Header runs between Make and Edit, with the card number 1234567 as its criterion and the
        ' same January dates that Make used.
        book.Header(True, company, "01", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Report.Crit("1234567"),
                    Report.Day("2025-01-01"), Report.Day("2025-01-31"))
        Dim g = ECardBookGrpCriteria.ECBGCUser
        ' The detail line expected from this print is quantity 2 at 20 each, giving 40, which
        ' matches the Quantity and Amount of the row Make wrote.
        book.Edit(GUI.GReportViewer.DestinationEnum.eFile, g, g, g, ECardType.ECTAction, True, New GBString(""))
        Dim printed = Report.Printed("CardBookAct")
        Assert.Contains("FRHEditComp='Company 1 (01)'", printed)
        Assert.Contains("| 1234567 | DAY01 | Day pass | 2 | 20 | 40", printed)
        ' a card number criterion that excludes the card leaves nothing
        Assert.True(Make(book, Report.Crit("1234567", False)), GB.Error.ToString())
        ' Crit with egal False builds an exclusion, so the card is filtered out here rather than
        ' simply never matched.
        Assert.Empty(Report.Rows("SELECT * FROM CardBook"))
    End Sub

End Class
