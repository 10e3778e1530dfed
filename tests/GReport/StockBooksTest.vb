Imports GBasic
Imports GReport.GDeclaration

''' <summary>The paper stock books (per model, printed and sent at the desks, stock state, used against printed) and the recycled key cards.</summary>
<Collection("Installation")>
Public Class StockBooksTest

    <Fact>
    Public Sub MakeHeaderEditPrintTheSamplePaperAndKeyCards()
        ' Each test starts from Report.Start's fresh state.
        Report.Start()
        Dim company As New GData.GCompany
        Assert.True(GData.GDGlobal.GD.FindCompany(New GBString("01"), company))
        ' The file destination is used by every Edit in this test, so Report.Printed can read each
        ' book back.
        Dim file As Short = GUI.GReportViewer.DestinationEnum.eFile
        ' the books of the season's paper count from its start (Config): the sample's shift of 20 December 2025
        Dim day As GBDate = Report.Day("2025-12-31")
        Dim model As New GReport.GReportModelStockStateBook
        ' Make gets the company code and the closing day. It passes the error text on failure.
        Assert.True(model.Make(New GBString("01"), day, Report.Bar()), GB.Error.ToString())
        ' 100 total less 3 used gives 97 unused. Both stock values in this test fit a unit value
        ' of 0.5: 97 × 0.5 = 48.5 here, and 997 × 0.5 = 498.5 below.
        Assert.Equal({"M1|P1|100|3|97|50|48.5"}, Report.Rows("SELECT Code, PaperCode, QuantityTotal, QuantityUsed, QuantityUnused, QuantitySend, StockValue FROM ModelStockStateBook"))
        model.Header(company, "01", day)
        model.Edit(file)
        Assert.Contains("M1 | P1 | Ticket card | 100 | 3 | 97 | 50 | 48.5 | EUR", Report.Printed("ModelStockStateBook"))

        Dim printed As New GReport.GReportPrintedOnDesk
        Assert.True(printed.Make(New GBString("01"), day, Report.Bar()), GB.Error.ToString())
        ' Three tickets printed at desk D1, numbered 201 to 203: 203 - 201 + 1 = 3.
        Assert.Equal({"D1|P1|3|0|201|203"}, Report.Rows("SELECT Code, PaperCode, Quantity, QuantityUnprinted, StartNum, EndNum FROM StockOnDeskBook"))
        printed.Header(company, "01", day)
        printed.Edit(file)
        Assert.Contains("FLibTotal=", Report.Printed("PrintedOnDeskBook"))

        Dim sent As New GReport.GReportSendOnDesk
        Assert.True(sent.Make(New GBString("01"), day, Report.Bar()), GB.Error.ToString())
        ' The sent book writes to the same StockOnDeskBook table as the printed book, and only its
        ' one row is left. Numbers 201 to 250 give 250 - 201 + 1 = 50 cards.
        Assert.Equal({"D1|P1|50|201|250"}, Report.Rows("SELECT Code, PaperCode, Quantity, StartNum, EndNum FROM StockOnDeskBook"))
        sent.Header(company, "01", day)
        sent.Edit(file)
        ' The sending day prints in month/day/year form with a midnight time.
        Assert.Contains("D1 | P1 | Ticket card | 12/20/2025 00:00:00 | 201 | 250 | 50", Report.Printed("StockOnDeskBook"))

        ' the paper stock (1000) less what the season used
        Dim state As New GReport.GReportStockStateBook
        Assert.True(state.Make(New GBString("01"), day, Report.Bar()), GB.Error.ToString())
        ' 1000 in stock less 3 used gives 997 unused.
        Assert.Equal({"P1|1000|3|997|100|498.5"}, Report.Rows("SELECT PaperCode, QuantityTotal, QuantityUsed, QuantityUnused, QuantitySend, StockValue FROM StockStateBook"))
        state.Header(company, "01", day)
        state.Edit(file)
        Assert.Contains("FRHEditComp='Company 1 (01)'", Report.Printed("StockStateBook"))

        ' January's shift: used 2 cards (one not printed) and printed 1 ticket, per user and shift
        day = Report.Day("2025-01-31")
        Dim control As New GReport.GReportStockControlBook
        Dim g1 = ESaleBookGrpCriteria.ESBGCUser, g2 = ESaleBookGrpCriteria.ESBGCShift
        ' The range runs over January, grouped by user, then by shift. Every other filter is
        ' Nothing.
        Assert.True(control.Make(New GBString("01"), New GBString("01"), Nothing, Nothing, Nothing, Nothing, Nothing, Report.Day("2025-01-01"), day, g1, g2, True, True, Report.Bar()), GB.Error.ToString())
        ' NPrQty is the used quantity less the printed one: 2 - 1 = 1.
        Assert.Equal({"ADMIN|20250115 ADMIN-M1-D1-1|P1|2|1|1"}, Report.Rows("SELECT Col1, Col3, PaperCode, QuantityUsed, QuantityPrinted, NPrQty FROM StockControlBook"))
        control.Header(company, "01", Report.Crit("P1"), Nothing, Nothing, Nothing, Nothing, Report.Day("2025-01-01"), day)
        control.Edit(file, g1, g2, True, True, New GBString(""))
        Dim text = Report.Printed("StockControlBook")
        ' FNbGrp matches the two grouping levels passed to Make and Edit.
        Assert.Contains("FNbGrp='2'", text)
        Assert.Contains("ADMIN | Administrator  | 20250115 ADMIN-M1-D1-1 | 01/15/2025 ADMIN-M1-D1-1 | P1 | Ticket card | 2 | 1 | 1", text)

        Dim keycards As New GReport.GReportRecycledKeycard
        Dim k1 = ESaleBookGrpCriteria.ESBGCUser, k2 = ESaleBookGrpCriteria.ESBGCSerialNumber, k3 = ESaleBookGrpCriteria.ESBGCRecycledDate
        ' Three grouping levels: user, serial number and recycling date. Make's filters are all
        ' Nothing.
        Assert.True(keycards.Make(New GBString("01"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Report.Day("2025-01-01"), day, k1, k2, k3, Report.Bar()), GB.Error.ToString())
        ' one line a card, by user, serial number and recycling time
        Assert.Equal({"ADMIN|KC0001|2025-01-15 11:00:00|1", "ADMIN|KC0002|2025-01-15 11:05:00|1"}, Report.Rows("SELECT Col1, Col3, Col5, NbOfTimes FROM RecycledKeycard ORDER BY Col3"))
        ' Only Header receives the KC* criterion. Make above ran without it.
        keycards.Header(company, "01", Nothing, Nothing, Nothing, Report.Crit("KC*"), Nothing, Report.Day("2025-01-01"), day, Nothing)
        keycards.Edit(file, k1, k2, k3, New GBString(""), Nothing)
        text = Report.Printed("RecycledKeycardAccount")
        ' FNbGrp is 3 here, one for each of the three grouping levels.
        Assert.Contains("FNbGrp='3'", text)
        Assert.Contains("ADMIN | Administrator  | KC0002 |  | 2025-01-15 11:05:00 | 01/15/2025 11:05:00 | KC0002", text)
    End Sub

    ''' <summary>The stock control book with a paper and a cash desk left out: January's row stays.</summary>
    <Fact>
    Public Sub StockControlBookLeavesOutAPaperAndADesk()
        Report.Start()
        Dim control As New GReport.GReportStockControlBook
        Dim g1 = ESaleBookGrpCriteria.ESBGCUser, g2 = ESaleBookGrpCriteria.ESBGCShift
        ' The False criteria leave out desk D9 and paper P9. The sample has neither, so the result
        ' equals the unfiltered Make in the previous test.
        Assert.True(control.Make(New GBString("01"), New GBString("01"), Nothing, Report.Crit("D9", False), Nothing, Report.Crit("P9", False), Nothing, Report.Day("2025-01-01"), Report.Day("2025-01-31"), g1, g2, True, True, Report.Bar()), GB.Error.ToString())
        Assert.Equal({"ADMIN|20250115 ADMIN-M1-D1-1|P1|2|1|1"}, Report.Rows("SELECT Col1, Col3, PaperCode, QuantityUsed, QuantityPrinted, NPrQty FROM StockControlBook"))
    End Sub

End Class
