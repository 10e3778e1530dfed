Imports GBasic
Imports GReport.GDeclaration

''' <summary>The payment books: payments by their extra information (MIPaymentBook) and the start cash of watched cashiers (StartBook).</summary>
<Collection("Installation")>
Public Class PaymentBooksTest

    ''' <summary>
    ''' Builds a one-value criterion through Report.Crit, then writes the info code into that single
    ''' item's Criteria and Label. The result selects one extra information (COUNT or MCOWN in these
    ''' tests) with a value such as "*" or "B". SaleBooksTest reuses it, which is why it is Friend.
    ''' </summary>
    Friend Shared Function Info(ByVal code As String, ByVal value As String) As GCollectionGCriteria
        Dim col = Report.Crit(value)
        col.Item(1).Criteria.Value = code
        col.Item(1).Label.Value = code
        Return col
    End Function

    ''' <summary>
    ''' Runs the extra-information payment book for company 01 over January 2025, grouped by user
    ''' and then by payment type. Only the info criterion changes between calls.
    ''' </summary>
    Private Shared Function MakeMI(ByVal book As GReport.GReportMIPaymentBook, ByVal infos As GCollectionGCriteria) As Boolean
        Return book.Make(New GBString("01"), infos, 1, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Report.Day("2025-01-01"), Report.Day("2025-01-31"),
                         ESaleBookGrpCriteria.ESBGCUser, ESaleBookGrpCriteria.ESBGCPaymentType, True, Nothing, Report.Bar())
    End Function

    <Fact>
    Public Sub MIPaymentBookShowsThePaymentsByCounterUserAndPaymentType()
        Report.Start()
        Dim book As New GReport.GReportMIPaymentBook
        Dim company As New GData.GCompany
        Assert.True(GData.GDGlobal.GD.FindCompany(New GBString("01"), company))
        ' the cash of the sale came in at counter A (the info list's label), the refund carries no counter
        Assert.True(MakeMI(book, Info("COUNT", "*")), GB.Error.ToString())
        ' Col1 carries the counter's label with its code in brackets, Col2 the user, and Col4 and
        ' Col5 the payment type's code and label.
        Assert.Equal({"Counter A (A)|ADMIN|CASH|Cash|40"}, Report.Rows("SELECT Col1, Col2, Col4, Col5, Amount FROM MIPaymentBook"))
        ' Header gets the same COUNT info criterion and January period as Make.
        book.Header(company, Info("COUNT", "*"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Report.Day("2025-01-01"), Report.Day("2025-01-31"), Nothing)
        book.Edit(GUI.GReportViewer.DestinationEnum.eFile, ESaleBookGrpCriteria.ESBGCUser, ESaleBookGrpCriteria.ESBGCPaymentType, True, New GBString(""), Nothing)
        ' shown in a window whatever the destination
        Dim shown = Report.Window()
        Assert.StartsWith("Payments by extra information", shown)
        ' The group header's amount caption appears among the formulas in the shown text.
        Assert.Contains("FGH1Amount='Amount'", shown)
        Assert.Contains("| ADMIN | Administrator  | CASH | Cash | 40", shown)
        ' an info value that no payment carries leaves nothing
        Assert.True(MakeMI(book, Info("COUNT", "B")), GB.Error.ToString())
        ' With value B in place of "*", no payment matches and the table comes out empty.
        Assert.Empty(Report.Rows("SELECT * FROM MIPaymentBook"))
    End Sub

    <Fact>
    Public Sub StartBookShowsTheStartCashOfTheWatchedCashiers()
        Report.Start()
        Dim book As New GReport.GReportStartBook
        Dim company As New GData.GCompany
        Assert.True(GData.GDGlobal.GD.FindCompany(New GBString("01"), company))
        ' Start book over January 2025 with no cashier or other criterion. The only row is ADMIN:
        ' initial start cash 100, position 1, start cash 100, remark Float.
        Assert.True(book.Make(New GBString("01"), Nothing, Nothing, Nothing, Report.Day("2025-01-01"), Report.Day("2025-01-31"), True, Report.Bar()), GB.Error.ToString())
        Assert.Equal({"ADMIN|100|1|100|Float"}, Report.Rows("SELECT UserCode, StartCashInitial, PositionNumber, StartCash, Remark FROM StartBook"))
        book.Header(company, "01", Nothing, Nothing, Nothing, Report.Day("2025-01-01"), Report.Day("2025-01-31"))
        book.Edit(GUI.GReportViewer.DestinationEnum.eFile, True, New GBString("Start cash"))
        Dim printed = Report.Printed("StartBook")
        Assert.StartsWith("Start cash book", printed)
        Assert.Contains("FRHEditComp='Company 1 (01)'", printed)
        ' The printed line puts ADMIN's name, then the initial 100, the date and time of the
        ' start, position 1, the start cash 100 and the remark.
        Assert.Contains("ADMIN | Administrator  | 100 | 01/15/2025 00:00:00 | 1 | 100 | Float", printed)
    End Sub

End Class
