Imports GBasic

''' <summary>
''' The cash desk's session reports (GReportS*) over the sample's shift of 15 January 2025 (DB\01\20250115\01-ADMIN-M1-D1-1.mdb:
''' two day passes sold in cash, ticket 2 taken back and refunded, a day pass sold on account to HOTEL, one given free to
''' the staff, a key card recycled), under the session header GR.RSHeader; and the supervision sheet over its work tables.
''' </summary>
<Collection("Installation")>
Public Class SessionReportsTest

    ''' <summary>
    ''' Path of the shift file, relative to the installation root. Header loads its cash state from
    ''' here, and the empty-session test deletes rows straight out of this file.
    ''' </summary>
    Private Const Shift As String = "\DB\01\20250115\01-ADMIN-M1-D1-1.mdb"

    ''' <summary>
    ''' Loads the shift's cash state first and fails with the recorded error text if loading does
    ''' not succeed. It then narrows the session header to one company, user, cash desk model, desk
    ''' and position over a single accounting day. Make comes last, after every field is set.
    ''' Callers must disconnect the cash state afterwards, as both session tests do in Finally.
    ''' </summary>
    Private Shared Function Header() As GReport.GGReport
        Dim gr = Report.Start()
        Assert.True(GSale.GSLGlobal.GSL.GetSCashStateFromFile(GB.GPath & Shift), GB.Error.ToString())
        With gr.RSHeader
            ' Each criterion collection is created fresh and gets its single code, passed twice to
            ' Add.
            .CompanyCodes = New GCollectionString : .CompanyCodes.Add("01", "01")
            .UserCodes = New GCollectionString : .UserCodes.Add("ADMIN", "ADMIN")
            .CashDeskModelCodes = New GCollectionString : .CashDeskModelCodes.Add("M1", "M1")
            .CashDeskCodes = New GCollectionString : .CashDeskCodes.Add("D1", "D1")
            .PositionNumbers = New GCollectionString : .PositionNumbers.Add("1", "1")
            ' Begin and end are the same day, so the header covers exactly one accounting day.
            .AccountingBeginDate = Report.Day("2025-01-15")
            .AccountingEndDate = Report.Day("2025-01-15")
            .ConnectCompanyCode = New GBString("01")
            .MainCompanyName = "" : .MainUserName = "" : .MainCashDeskModelLabel = ""
            .Make()
        End With
        Return gr
    End Function

    <Fact>
    Public Sub MakeEditPrintTheSessionsRowsAndTheCashDeskReadsThemBack()
        ' The header is kept because the Get... methods below read the work tables back through
        ' it.
        Dim gr = Header()
        Dim company As New GData.GCompany
        Assert.True(GData.GDGlobal.GD.FindCompany(New GBString("01"), company))
        ' This changes the company only in memory. The same object is passed to the free book's
        ' Make and Edit below.
        company.FreeBookSaleDiscount_Code.Value = "FREE" ' the company's free-sale info, as in FreeBookTest
        ' Every Edit here writes to a file, so Report.Printed can read the output back under its
        ' layout name.
        Const E As Short = GUI.GReportViewer.DestinationEnum.eFile
        ' Try/Finally disconnects the cash state even when an assertion fails, so later tests in
        ' the collection do not inherit this shift.
        Try
            ' Make is False once rows were found
            Dim sale As New GReport.GReportSSaleBook
            Assert.False(sale.Make())
            ' the day passes per price: the sale (2), less the one taken back, plus the one on account; the free one apart
            Assert.Equal({"DAY1|1|0|0", "DAY1|2|20|40"}, Report.Rows("SELECT Ticket, Quantity, UnitPrice, Amount FROM RSSaleBook ORDER BY UnitPrice"))
            ' Edit prints the rows Make just wrote to RSSaleBook.
            sale.Edit(E, "Sales")
            Dim printed = Report.Printed("SSaleBookEuro")
            ' Header fields come out as Name='value'. The user name and model label still appear
            ' even though the Main... names were set empty in Header.
            Assert.Contains("FRHUser=' User            : Administrator (ADMIN)'", printed)
            Assert.Contains("FRHCashDeskModel=' Cash Desk Model : Model 1 (M1)'", printed)
            Assert.Contains("FGH1Ticket='Ticket'", printed)
            Assert.Contains("ADULT | DAY1 | Day pass | 2 | 20 | 40", printed)
            Dim sales As New List(Of GReport.GRSSaleBook)
            Assert.True(gr.GetReportSSaleBooks(sales))
            ' Each row is flattened to ticket:quantity:amount and sorted, so the check does not
            ' depend on the order GetReportSSaleBooks returns them. For example, DAY1:1:0 sorts
            ' before DAY1:2:40.
            Assert.Equal({"DAY1:1:0", "DAY1:2:40"}, sales.Select(Function(r) r.Ticket.Value & ":" & r.Quantity & ":" & r.Amount.Value).OrderBy(Function(x) x).ToArray())

            Dim cancel As New GReport.GReportSCancelBook
            Assert.False(cancel.Make())
            ' The one refund: ticket number 2, quantity 1, amount 20.
            Assert.Equal({"DAY1|2|1|20"}, Report.Rows("SELECT Ticket, NumTicket, Quantity, Amount FROM RSCancelBook"))
            cancel.Edit(E, "Cancellations")
            Assert.Contains("ADULT | DAY1 | Day pass | 2 | 1 | 20 | 20", Report.Printed("SCancelBookEuro"))

            Dim free As New GReport.GReportSFreeBook
            ' Make takes the company with its FREE code. It returns False, as the other books do,
            ' once a row is found.
            Assert.False(free.Make(company, True))
            ' The free pass is ticket number 4, carrying the info STAFF with its label.
            Assert.Equal({"DAY1|4|1|STAFF|Staff"}, Report.Rows("SELECT Ticket, NumTicket, InfoQte, Info, InfoLabel FROM RSFreeBook"))
            free.Edit(company, E, New GBString("01"), "Free", True)
            Assert.Contains("ADULT | DAY1 | Day pass | 4 | 1 | STAFF", Report.Printed("SFreeBookDetailedNoInfo"))
            Dim frees As New List(Of GReport.GRSFreeBook)
            Assert.True(gr.GetReportSFreeBooks(frees))
            Assert.Equal("STAFF", frees.Single().Info.Value)

            ' one row per payment, and the sale payment type without any
            Dim payments As New GReport.GReportSListPayment
            Assert.False(payments.Make())
            ' Ordering by code, then amount, fixes the order of the four rows. CASH appears twice:
            ' +40 for the sale and -20 for the refund.
            Assert.Equal({"CARD|0|0", "CASH|1|-20", "CASH|1|40", "TP|1|20"}, Report.Rows("SELECT PaymentTypeCode, NbOperation, Amount FROM RSListPayment ORDER BY PaymentTypeCode, Amount"))
            payments.Edit(E, "Payments")
            Assert.Contains("TP | Term payment | 1 | 20 | 0 |", Report.Printed("SListPaymentEuro"))
            Dim pays As New List(Of GReport.GRSListPayment)
            Assert.True(gr.GetReportSListPayments(pays))
            ' The read-back amounts add up as 40 - 20 + 20 + 0 = 40.
            Assert.Equal(40.0, pays.Sum(Function(p) p.Amount.Value))

            Dim terms As New GReport.GReportSListTerm
            Assert.False(terms.Make())
            ' The sale on account is the only term row: HOTEL, voucher V001, 20.
            Assert.Equal({"HOTEL|Hotel Alpina|V001|20"}, Report.Rows("SELECT ContractCustomerCode, ContractCustomerName, Voucher, Amount FROM RSListTerm"))
            terms.Edit(E, "Term payments")
            Assert.Contains("HOTEL | Hotel Alpina | V001 | 20", Report.Printed("SListTermEuro"))
            Dim termList As New List(Of GReport.GRSListTerm)
            Assert.True(gr.GetReportSListTerms(termList))
            Assert.Equal("V001", termList.Single().Voucher.Value)

            ' the customer's sale (its day, whatever this machine's date format) and its term payment, without the sale's ticket label
            Dim book As New GReport.GReportSTermBook
            Assert.False(book.Make())
            ' The payment row (type 2) has no sale date, so IFNULL turns it into the text NULL.
            ' Ordering by OperationType puts the sale row first.
            Assert.Equal({"1|DAY1|Day pass|2025-01-15|1|20|0", "2|||NULL|0|0|20"}, Report.Rows("SELECT OperationType, Ticket, TicketLabel, IFNULL(DATE(SaleDate), 'NULL'), Quantity, Amount, TermAmount FROM RSTermBook ORDER BY OperationType"))
            book.Edit(E, "Term book")
            Assert.Contains("FGF3Term='Term'", Report.Printed("STermBookEuro"))
            Dim termBook As New List(Of GReport.GRSTermBook)
            Assert.True(gr.GetReportSTermBooks(termBook))
            ' Only the payment row has a term amount: 0 + 20 = 20.
            Assert.Equal(20.0, termBook.Sum(Function(r) r.TermAmount.Value))

            Dim cards As New GReport.GReportSRecycledKeycard
            Assert.False(cards.Make())
            ' Unlike the other Edit calls in this test, this one takes a company code and returns
            ' a result, which is asserted.
            Assert.True(cards.Edit(E, New GBString("01"), "Key cards"))
            printed = Report.Printed("RecycledKeycard")
            Assert.Contains("PCompanyCode;Company 1;TRUE", printed)
            ' The printed recycling time is in month/day/year form.
            Assert.Contains("04A1B2C3 | 01/15/2025 11:30:00", printed)
            Dim cardList As New List(Of GReport.GRSRecycledKeycard)
            Assert.True(gr.GetReportSRecycledKeycards(cardList))
            Assert.Equal("04A1B2C3", cardList.Single().SerialNumber.Value)
        Finally
            ' This runs whether or not an assertion above failed.
            GSale.GSLGlobal.GSL.DisconnectSCashState()
        End Try
    End Sub

    ''' <summary>Make is True when nothing was found, and the work table is emptied all the same.</summary>
    <Fact>
    Public Sub MakeIsTrueWhenTheSessionHoldsNothingOfItsKind()
        ' The returned report is not needed. The call is made for its side effects: loading the
        ' cash state and making the header.
        Header()
        Dim db As New GMDBDAO
        Try
            ' The sample's recycled key card is still in the shift, so this first Make finds it
            ' and returns False.
            Assert.False(New GReport.GReportSRecycledKeycard().Make())
            ' AndAlso runs the delete only if Init succeeded. The delete changes the shift file
            ' itself, which is why Finally rebuilds the installation.
            Assert.True(db.Init(GB.GPath & Shift) AndAlso db.ExecuteQuery("DELETE FROM RecycledKeycard"))
            ' With the source table emptied, a new report's Make finds nothing and returns True.
            Assert.True(New GReport.GReportSRecycledKeycard().Make())
            Assert.Empty(Report.Rows("SELECT * FROM SRecycledKeycard"))
        Finally
            ' Releases the DAO's hold on the shift file before the cash state is disconnected and
            ' the installation is rebuilt.
            db.Dispose()
            GSale.GSLGlobal.GSL.DisconnectSCashState()
            Installation.Rebuild()
        End Try
    End Sub

    ''' <summary>The supervision sheet: its header and the cash desks and shift files the host put in its work tables.</summary>
    <Fact>
    Public Sub SupervisionPrintsItsHeaderOverItsWorkTables()
        ' Only Report.Start here: the supervision sheet is built from its own work tables, not
        ' from the session header.
        Report.Start()
        Dim company As New GData.GCompany
        Assert.True(GData.GDGlobal.GD.FindCompany(New GBString("01"), company))
        Dim desk As New GReport.GRSupervCashDesks
        Dim file As New GReport.GRSupervFiles
        Try
            ' And, not AndAlso, so both tables are cleared even if the first DeleteAll returns
            ' False.
            Assert.True(desk.DeleteAll(True) And file.DeleteAll(True))
            desk.CashDeskCode.Value = "D1" : desk.CashDeskLabel.Value = "Desk 1" : desk.HasFiles.Value = True
            ' FPositionNb and the two dates are assigned directly, while the other fields are set
            ' through .Value.
            file.CashDeskCode.Value = "D1" : file.FileName.Value = "01-ADMIN-M1-D1-1" : file.FUser.Value = "ADMIN" : file.FPositionNb = 1
            file.FStatus.Value = "Stopped" : file.FTurnover.Value = 40 : file.FAccountingDate = Report.Day("2025-01-15") : file.FCreationDate = Report.Day("2025-01-15")
            ' Again And, so both rows are added before the single check. The error text becomes
            ' the failure message.
            Assert.True(desk.AddNew(True) And file.AddNew(True), GB.Error.ToString())
            Dim sheet As New GReport.GReportSupervision
            ' The header strings are passed as they stand. The first one comes back as FRHT in the
            ' window text.
            sheet.Header(company, Report.Day("2025-01-15"), "40.00 EUR", "Current", "0", "Stopped", "1", "Transmitted", "0", "Accounted", "0", "Added", "0")
            sheet.Edit()
            ' Edit is called with no destination, so the sheet goes to the window, and
            ' Report.Window reads it back.
            Dim shown = Report.Window()
            Assert.Contains("FRHT='40.00 EUR'", shown)
            Assert.Contains("FPosLabel1='Pos1'", shown)
            Assert.Contains("D1 | Desk 1 | True", shown)
            Assert.Contains("D1 | 01-ADMIN-M1-D1-1 | ADMIN | 1 | Stopped | 40", shown)
        Finally
            ' Both work tables are cleared again so later tests do not see these rows.
            desk.DeleteAll(True) : file.DeleteAll(True)
        End Try
    End Sub

End Class
