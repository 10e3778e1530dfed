''' <summary>
''' Builds a term-book report of contract-customer sales, orders and payments. Make queries the
''' operations for a date range or a set of calendar periods, filters each row, and stores it as a
''' GRTermBook row through AddNew. Make runs the sale query itself, calls MakeVoucher for orders
''' only when Detail is set, and calls MakePayment for payments; it returns False when a SELECT, a
''' currency conversion or a row write fails. When the company's term-book extra-info code resolves,
''' the sale and order queries first mark operations through BMoreInfo and then split quantities
''' into three parts: info-tagged quantities, the untagged remainder, and untagged operations.
''' Header resets the report object and fills formula slots 0 to 4, so it must run before Edit,
''' which fills slots from 6 upward and launches the report.
''' </summary>
Public Class GReportTermBook
    ''' <summary>
    ''' Widths given to GB.Tabul when padding the header captions. TABUC is for the company line,
    ''' TABUP for the end-date line, and TABU for the begin date and every filter line.
    ''' </summary>
    Private Const TABU As Short = 25
    Private Const TABUP As Short = 8
    Private Const TABUC As Short = 15

    Private Enum Label
        LTitle = 0
        LVoucher
        LSaleDate
        LQuantity
        LUnitPrice
        LAmount
        LTerm
        LCash
        LTotalVoucher
        LTotalCustomer
        LGeneral
        LEuroUnitPrice
        LEuroAmount
        LFrench
        ELHContractCustomer
        ELBeginDate
        ELEndDate
        ELHTicket
        ELHCompany
        ELHAccGrp
        ELHUser
        ELHCashDesk
        ELHCashDeskModel
        ELHtype
        LTotal
        LPriceGroup
        LNoInfo
        LMTotal
        LCashDesk
        ECalendar
        EYLabelGraph
        ELHTCC
        ELHTC
        ELHC
        ELHStats
        ELHUnit
        ELHProductType
        ELHCustomerType
        ELHValidity
        ELHShift
        LStartValidityDate
        LDepot
    End Enum

    ''' <summary>
    ''' Contract customers found by MakeContractCustomer. Make rebuilds this collection on each call
    ''' and looks up each row's trimmed customer code in it. The lookup gives the name shown on the
    ''' row, and rows whose customer is not present are dropped.
    ''' </summary>
    Private Clients As GCollectionGCustomer

    ''' <summary>
    ''' Starts with an empty collection, so Clients is never Nothing before the first Make.
    ''' </summary>
    Public Sub New()

        Clients = New GCollectionGCustomer()

    End Sub

    ''' <summary>
    ''' Steps run in a fixed order: resolve the extra-info code, build the calendar periods, empty
    ''' the GRTermBook rows, query sales, build the ticket list (Periods) and the customers
    ''' (Clients), and write the sale rows. Order rows follow when Detail is set, then payment rows.
    ''' A failed SELECT, conversion or AddNew ends the run with False and leaves the rows written so
    ''' far in place. The criteria collections become either SQL filter clauses or in-memory filter
    ''' lists.
    ''' </summary>
    Public Function Make(ByRef Company As GData.GCompany, ByRef Stats As GCollectionGCriteria, ByRef Shifts As GCollectionGCriteria, ByRef Users As GCollectionGCriteria, ByRef CDMs As GCollectionGCriteria, ByRef CDs As GCollectionGCriteria, ByRef Tickets As GCollectionGCriteria, ByRef Units As GCollectionGCriteria, ByRef ProductTypes As GCollectionGCriteria, ByRef CustomerTypes As GCollectionGCriteria, ByRef Validities As GCollectionGCriteria, ByRef Types As GCollectionGCriteria, ByRef Accs As GCollectionGCriteria, ByRef CCs As GCollectionGCriteria, ByRef TCCs As GCollectionGCriteria, ByRef TCs As GCollectionGCriteria, ByRef Cs As GCollectionGCriteria, ByRef DateDeb As GBasic.GBDate, ByRef DateEnd As GBasic.GBDate, ByRef Detail As Boolean, ByRef CalendarCode As GBasic.GBString, ByVal StatusBar As GUI.GStatusBar) As Boolean
        Dim ResultVoucher As GBasic.GMDBResultSet = Nothing
        Dim ResultTermPayment As GBasic.GMDBResultSet = Nothing
        Dim ResultCashPayment As GBasic.GMDBResultSet = Nothing
        Dim Client As GCustomer
        Dim FindClient As Boolean

        Dim nbrLine As New GBasic.GBString()
        Dim rtb As New GRTermBook
        Dim rtbt As New GRTermBook
        Dim rtbp As New GRTermBook
        ' Outputs of MainCurrency.Convert into the second currency. They are reused from row to
        ' row and copied into a row only when the conversion succeeds.
        Dim Euroamount, Eurotermamount, Eurocashamount, Euroorderamount As Double
        Dim request As String
        Dim myChar As New GBasic.GBString()
        Dim myNullChar As New GBasic.GBString()

        Dim toto As Boolean
        Dim Periods As New GBasic.GCollectionGBString()
        Dim OneDay As New GBasic.GBDate
        Dim OnePeriod As New GData.GPeriod
        Dim reqPeriods As String = String.Empty

        Dim CalendarValidity As Boolean
        Dim Infoic As New GData.GMoreInfo
        'Optim
        Dim optiNbrLine As Integer
        ' Values written to and compared with the BMoreInfo column. MIInfo (False) marks
        ' operations without an info row for the chosen code, and FromRest (True) marks those that
        ' have one.
        Dim MIInfo As New GBasic.GBBoolean
        Dim FromRest As New GBasic.GBBoolean
        Dim FindSalePeriod As Boolean

        Dim _Ticket As GData.GTicket
        Dim _TicketCode As Integer

        FromRest.Value = True
        MIInfo.Value = False
        Make = True
        ' Starts True, so without a calendar every row passes the period test. With a calendar it
        ' is recomputed for each row from that row's accounting date.
        FindSalePeriod = True

        nbrLine.Value = ""

        ' Periods are calculated between Date1 and Date2
        ' so List is build so we can now check if an Order is placed between Date1 and Date2

        Clients = New GCollectionGCustomer

        ' Infoic.Code stays empty unless the company names a term-book info and FindMoreInfo finds
        ' it. An empty code selects the single-query path below; a non-empty one selects the
        ' three-part UNION that splits quantities by info value.
        If Company.TermBookInfo_Code.Value <> "" Then
            CalendarValidity = GDataGDGlobal_definst.GD.FindMoreInfo(Company.TermBookInfo_CompanyCode, Company.TermBookInfo_Code, Infoic)

            If Not CalendarValidity Then
                Infoic.Code.Value = String.Empty
            End If
        Else
            Infoic.Code.Value = String.Empty
        End If

        ' With a calendar, MakeTMPPeriods returns in reqPeriods a WHERE fragment that replaces the
        ' DateDeb/DateEnd range in every query of this class. A failure here returns before any
        ' report rows are deleted.
        If CalendarCode IsNot Nothing Then
            Make = GGlobal.MakeTMPPeriods(Company.Code, CalendarCode, reqPeriods)

            If Not Make Then
                Return Make
            End If
        End If

        ' Empties the GRTermBook rows of a previous run, so the AddNew calls below start from an
        ' empty set.
        Make = GGlobal.MRTermBook.DeleteAllGRTermBook(True)

        ' Path without an info code. One grouped query returns a row per ticket, min unit, usage,
        ' price, customer, voucher, formatted sale date, validity start, price group, user, cash
        ' desk and model, plus the accounting date when a calendar is used. Each row carries the
        ' summed quantity and the summed Amount plus Difference.
        If Infoic.Code.Value = String.Empty Then
            StatusBar.State(1, GGlobal.MMessage.FindMessage(0, 0) & "...")
            request = " SELECT S.TicketCompanyCode,S.TicketCode,S.TicketMinUnit,S.TicketUsage"
            request = request + ",S.TicketPrice,S.ContractCustomerCode,S.Voucher"
            ' The sale date is grouped on its DATEFORM-formatted text. Several operations with the
            ' same customer, voucher and ticket on one formatted date therefore collapse into one
            ' row. The GROUP BY repeats the same expression, so both must change together.
            request = request + "," & GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(GAccountGAGlobal_definst.GA.BaseType, "S.OperationDate", DATEFORM) & " As OperationDate"
            request = request + ",S.StartValidityDate,S.PriceGroupCode,CS.UserCode,CS.CashDeskCode,CS.CashDeskModelCode"
            request = request + ", Sum(S.TicketQuantity) AS Quantity"
            request = request + ", Sum(S.Amount+S.Difference) AS SAmount"

            ' AccountingDate is selected, and grouped, only when a calendar is used. Only then
            ' does the read loop look up each row's sale period from it.
            If CalendarCode IsNot Nothing Then
                request = request + ", CS.AccountingDate as AccountingDate"
            End If
            request = request + " FROM SaleOperation AS S, CashState as CS"
            request = request + " WHERE CS.CompanyCode=S.CompanyCode"
            request = request + " AND CS.InternalRef=S.CashState_InternalRef"

            ' Both date bounds are inclusive. With a calendar, reqPeriods supplies the date
            ' restriction instead.
            If CalendarCode Is Nothing Then
                request = request + " AND CS.AccountingDate >=" & DateDeb.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
                request = request + " AND CS.AccountingDate <=" & DateEnd.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
            Else
                request = request + reqPeriods
            End If

            ' Only operations linked to a contract customer belong in the term book.
            request = request + " AND ContractCustomerCode IS NOT NULL"
            request = request + " AND S.TicketCompanyCode " & Company.Code.VBtoSQLEgal()
            ' The shift filter compares against one string built per cash state. It is the trimmed
            ' accounting date and a space, then cash desk, model, user and position number joined
            ' by hyphens: a date text followed by ' D1-M2-U3-1', for example. Shift criteria
            ' values are matched against that text.
            request = request + GGlobal.MakeLimit(Shifts, GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate")) + "+' '+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode") + "+'-'+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode") + "+'-'+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode") + "+'-'+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber")))
            ' Each MakeLimit, MakeTicketLimit or MakeCCLimit call returns text appended to the
            ' WHERE clause for one criteria collection and the named column. The same set is
            ' repeated in every query part, so all parts apply the same restrictions.
            request = request + GGlobal.MakeLimit(Users, "CS.UserCode")
            request = request + GGlobal.MakeLimit(CDs, "CS.CashDeskCode")
            request = request + GGlobal.MakeLimit(CDMs, "CS.CashDeskModelCode")
            request = request + GGlobal.MakeTicketLimit(Tickets)
            request = request + GGlobal.MakeCCLimit(CCs, "S.ContractCustomerCode")

            ' Every non-aggregated column of the SELECT list is repeated here. A selected column
            ' that is not also added to this list makes the query fail.
            request = request + " GROUP BY S.TicketCompanyCode,S.TicketCode,S.TicketMinUnit"
            request = request + ",S.TicketUsage,S.TicketPrice,S.ContractCustomerCode,S.Voucher"
            request = request + "," & GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(GAccountGAGlobal_definst.GA.BaseType, "S.OperationDate", DATEFORM)
            request = request + ",S.StartValidityDate,S.PriceGroupCode,CS.UserCode"
            request = request + ",CS.CashDeskCode,CS.CashDeskModelCode"

            If CalendarCode IsNot Nothing Then
                request = request + ", CS.AccountingDate"
            End If

            ' Sorted by ticket code, then min unit, both descending. The read loop handles each
            ' row on its own, so the order only sets the sequence in which rows are added.
            request = request + " ORDER BY S.TicketCode desc" + _
                                ",S.TicketMinUnit desc"
        Else
            ' Path with an info code. The operations are marked first, then three parts are joined
            ' by UNION: quantities carried by info rows, the remainder of tagged sales not covered
            ' by them, and sales with no info row at all.
            StatusBar.State(1, GGlobal.MMessage.FindMessage(0, 4) & "...")
            ' Resets BMoreInfo to False on every contract-customer sale, with no date filter. The
            ' next UPDATE then sets True on the sales that have an info row for this code. Part
            ' three of the UNION relies on this marking, so both statements must run before the
            ' SELECT.
            request = "UPDATE SaleOperation SET BMoreInfo=" & MIInfo.VBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
            request = request + " WHERE SaleOperation.ContractCustomerCode IS NOT NULL"
            toto = GAccountGAGlobal_definst.GA.ExecuteQuery(request)

            ' The join UPDATE is written per driver. Access takes both tables after UPDATE, while
            ' SQL Server takes the second table in a FROM clause. The shared WHERE below holds the
            ' join conditions for both forms.
            Select Case GAccountGAGlobal_definst.GA.BaseType
                Case GBasic.GDeclaration.EDBDriverType.EDTAccessADO
                    request = "UPDATE SaleOperation,SaleMoreInfo SET SaleOperation.BMoreInfo=" & FromRest.VBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
                Case GBasic.GDeclaration.EDBDriverType.EDTSQLClientADO
                    request = "UPDATE SaleOperation"
                    request = request + " SET SaleOperation.BMoreInfo=" & FromRest.VBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
                    request = request + " FROM SaleMoreInfo"
            End Select

            request = request + " WHERE SaleOperation.ContractCustomerCode IS NOT NULL"

            request = request + " AND SaleMoreInfo.MoreInfoCompanyCode " & Infoic.CompanyCode.VBtoSQLEgal()
            request = request + " AND SaleMoreInfo.MoreInfoCode " & Infoic.Code.VBtoSQLEgal()
            request = request + " AND SaleOperation.CompanyCode=SaleMoreInfo.SaleOperation_CompanyCode"
            request = request + " AND SaleOperation.CashState_InternalRef=SaleMoreInfo.SaleOperation_CashStateRef"
            request = request + " AND SaleOperation.InternalRef=SaleMoreInfo.SaleOperation_InternalRef"
            toto = GAccountGAGlobal_definst.GA.ExecuteQuery(request)

            StatusBar.State(1, GGlobal.MMessage.FindMessage(0, 0) & "...")
            ' Part one gives one row per group and upper-cased info value. The quantity comes from
            ' the info rows, and the amount is recomputed as quantity times ticket price. For
            ' example, info quantities 2 and 1 on a ticket at 12.50 give Quantity 3 and SAmount
            ' 37.50; the sale's own Amount and Difference play no part here.
            request = "( SELECT S.TicketCompanyCode,S.TicketCode,S.TicketMinUnit,S.TicketUsage"
            request = request + ",S.TicketPrice,S.ContractCustomerCode,S.Voucher"
            request = request + "," & GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(GAccountGAGlobal_definst.GA.BaseType, "S.OperationDate", DATEFORM) & " as OperationDate"
            request = request + ",S.StartValidityDate,S.PriceGroupCode,CS.UserCode,CS.CashDeskCode,CS.CashDeskModelCode"
            request = request + ",Sum(MI.Quantity) AS Quantity"
            request = request + ",Sum(MI.Quantity*S.TicketPrice) AS SAmount,"
            request = request + GBasicGBGlobal_definst.GB.SQLConverter.GUCase(GAccountGAGlobal_definst.GA.BaseType, "MI.Info") & " as MIInfo"

            If CalendarCode IsNot Nothing Then
                request = request + ", CS.AccountingDate as AccountingDate"
            End If

            ' SaleMoreInfo is joined on company, cash-state reference and internal reference, then
            ' restricted to the resolved info code.
            request = request + " FROM SaleOperation AS S, CashState as CS,SaleMoreInfo as MI"
            request = request + " WHERE CS.CompanyCode=S.CompanyCode"
            request = request + " AND CS.InternalRef=S.CashState_InternalRef"

            If CalendarCode Is Nothing Then
                request = request + " AND CS.AccountingDate >=" & DateDeb.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
                request = request + " AND CS.AccountingDate <=" & DateEnd.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
            Else
                request = request + reqPeriods
            End If

            request = request + " AND S.ContractCustomerCode IS NOT NULL"
            request = request + " AND S.CompanyCode=MI.SaleOperation_CompanyCode"
            request = request + " AND S.CashState_InternalRef=MI.SaleOperation_CashStateRef"
            request = request + " AND S.InternalRef=MI.SaleOperation_InternalRef"
            request = request + " AND MI.MoreInfoCompanyCode " & Infoic.CompanyCode.VBtoSQLEgal()
            request = request + " AND MI.MoreInfoCode " & Infoic.Code.VBtoSQLEgal()
            request = request + " AND S.TicketCompanyCode " & Company.Code.VBtoSQLEgal()
            request = request + GGlobal.MakeLimit(Shifts, GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate")) + "+' '+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode") + "+'-'+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode") + "+'-'+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode") + "+'-'+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber")))
            request = request + GGlobal.MakeLimit(Users, "CS.UserCode")
            request = request + GGlobal.MakeLimit(CDs, "CS.CashDeskCode")
            request = request + GGlobal.MakeLimit(CDMs, "CS.CashDeskModelCode")
            request = request + GGlobal.MakeTicketLimit(Tickets)
            request = request + GGlobal.MakeCCLimit(CCs, "S.ContractCustomerCode")
            request = request + " GROUP BY S.TicketCompanyCode,S.TicketCode,S.TicketMinUnit"
            request = request + ",S.TicketUsage,S.TicketPrice,S.ContractCustomerCode,S.Voucher"
            request = request + "," & GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(GAccountGAGlobal_definst.GA.BaseType, "S.OperationDate", DATEFORM)
            request = request + ",S.StartValidityDate,S.PriceGroupCode"
            request = request + "," & GBasicGBGlobal_definst.GB.SQLConverter.GUCase(GAccountGAGlobal_definst.GA.BaseType, "MI.Info")
            request = request + ",CS.UserCode,CS.CashDeskCode,CS.CashDeskModelCode"

            If CalendarCode IsNot Nothing Then
                request = request + ", CS.AccountingDate"
            End If

            request = request + " ) "

            ' Part two is the part of each tagged sale not covered by info rows: TicketQuantity
            ' minus Q from QSaleMoreInfo, priced at the ticket price, with MIInfo NULL. Sales
            ' where the two are equal are excluded. For example, 5 tickets with a Q of 3 at 12.50
            ' give Quantity 2 and SAmount 25.
            request = request + " UNION ( SELECT S.TicketCompanyCode,S.TicketCode,S.TicketMinUnit"
            request = request + ",S.TicketUsage,S.TicketPrice,S.ContractCustomerCode,S.Voucher"
            request = request + "," & GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(GAccountGAGlobal_definst.GA.BaseType, "S.OperationDate", DATEFORM) & " as OperationDate"
            request = request + ",S.StartValidityDate,S.PriceGroupCode,CS.UserCode,CS.CashDeskCode,CS.CashDeskModelCode"
            request = request + ",SUM(S.TicketQuantity-Q) AS Quantity"
            request = request + ",Sum((S.TicketQuantity-Q)*S.TicketPrice) AS SAmount,NULL as MIInfo"

            If CalendarCode IsNot Nothing Then
                request = request + ", CS.AccountingDate as AccountingDate"
            End If

            request = request + " FROM SaleOperation AS S, CashState as CS,QSaleMoreInfo"
            request = request + " WHERE CS.CompanyCode=S.CompanyCode"
            request = request + " AND CS.InternalRef=S.CashState_InternalRef"

            If CalendarCode Is Nothing Then
                request = request + " AND CS.AccountingDate >= " & DateDeb.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
                request = request + " AND CS.AccountingDate <= " & DateEnd.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
            Else
                request = request + reqPeriods
            End If

            request = request + " AND S.ContractCustomerCode IS NOT NULL"
            request = request + " AND S.CompanyCode=QSaleMoreInfo.CC"
            request = request + " AND S.CashState_InternalRef=QSaleMoreInfo.CI"
            request = request + " AND S.InternalRef=QSaleMoreInfo.I"
            request = request + " AND QSaleMoreInfo.MICC " & Infoic.CompanyCode.VBtoSQLEgal()
            request = request + " AND QSaleMoreInfo.MIC " & Infoic.Code.VBtoSQLEgal()
            request = request + " AND S.TicketQuantity <> Q"
            request = request + " AND S.TicketCompanyCode " & Company.Code.VBtoSQLEgal()
            request = request + GGlobal.MakeLimit(Shifts, GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate")) + "+' '+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode") + "+'-'+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode") + "+'-'+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode") + "+'-'+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber")))
            request = request + GGlobal.MakeLimit(Users, "CS.UserCode")
            request = request + GGlobal.MakeLimit(CDs, "CS.CashDeskCode")
            request = request + GGlobal.MakeLimit(CDMs, "CS.CashDeskModelCode")
            request = request + GGlobal.MakeTicketLimit(Tickets)
            request = request + GGlobal.MakeCCLimit(CCs, "S.ContractCustomerCode")
            request = request + " GROUP BY S.TicketCompanyCode,S.TicketCode,S.TicketMinUnit,S.TicketUsage"
            request = request + ",S.TicketPrice,S.ContractCustomerCode,S.Voucher"
            request = request + "," & GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(GAccountGAGlobal_definst.GA.BaseType, "S.OperationDate", DATEFORM)
            request = request + ",S.StartValidityDate,S.PriceGroupCode,CS.UserCode"
            request = request + ",CS.CashDeskCode,CS.CashDeskModelCode"

            If CalendarCode IsNot Nothing Then
                request = request + ", CS.AccountingDate"
            End If

            request = request + " ) "

            ' Part three covers sales whose BMoreInfo is still False after the two UPDATEs. They
            ' are taken whole, with the summed quantity and Amount plus Difference, and MIInfo
            ' NULL.
            request = request + " UNION  ( SELECT S.TicketCompanyCode,S.TicketCode,S.TicketMinUnit"
            request = request + ",S.TicketUsage,S.TicketPrice,S.ContractCustomerCode,S.Voucher"
            request = request + "," & GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(GAccountGAGlobal_definst.GA.BaseType, "S.OperationDate", DATEFORM) & " as OperationDate"
            request = request + ",S.StartValidityDate,S.PriceGroupCode,CS.UserCode,CS.CashDeskCode,CS.CashDeskModelCode"
            request = request + ",Sum(S.TicketQuantity) AS Quantity"
            request = request + ",Sum(S.Amount+ S.Difference) AS SAmount,NULL AS MIInfo"

            If CalendarCode IsNot Nothing Then
                request = request + ", CS.AccountingDate as AccountingDate"
            End If

            request = request + " FROM SaleOperation AS S, CashState as CS "
            request = request + " WHERE CS.CompanyCode=S.CompanyCode"
            request = request + " AND CS.InternalRef=S.CashState_InternalRef"

            If CalendarCode Is Nothing Then
                request = request + " AND CS.AccountingDate >=" & DateDeb.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
                request = request + " AND CS.AccountingDate <=" & DateEnd.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
            Else
                request = request + reqPeriods
            End If

            request = request + " AND S.ContractCustomerCode IS NOT NULL"
            ' Compares with the MIInfo value (False) written by the reset UPDATE.
            request = request + " AND S.BMoreInfo=" & MIInfo.VBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
            request = request + " AND S.TicketCompanyCode " & Company.Code.VBtoSQLEgal()
            request = request + GGlobal.MakeLimit(Shifts, GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate")) + "+' '+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode") + "+'-'+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode") + "+'-'+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode") + "+'-'+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber")))
            request = request + GGlobal.MakeLimit(Users, "CS.UserCode")
            request = request + GGlobal.MakeLimit(CDs, "CS.CashDeskCode")
            request = request + GGlobal.MakeLimit(CDMs, "CS.CashDeskModelCode")
            request = request + GGlobal.MakeTicketLimit(Tickets)
            request = request + GGlobal.MakeCCLimit(CCs, "S.ContractCustomerCode")
            request = request + " GROUP BY S.TicketCompanyCode,S.TicketCode,S.TicketMinUnit,S.TicketUsage,S.TicketPrice"
            request = request + ",S.ContractCustomerCode,S.Voucher"
            request = request + "," & GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(GAccountGAGlobal_definst.GA.BaseType, "S.OperationDate", DATEFORM)
            request = request + ",S.StartValidityDate,S.PriceGroupCode,CS.UserCode,CS.CashDeskCode,CS.CashDeskModelCode"

            If CalendarCode IsNot Nothing Then
                request = request + ", CS.AccountingDate"
            End If

            request = request + " ) "
            ' In a UNION, the ORDER BY sorts the combined result, so it stays after the last
            ' closing parenthesis.
            request = request + " ORDER BY S.TicketCode desc" + _
                                ",S.TicketMinUnit desc"
        End If
        ' ResultVoucher holds the sale rows for the first read loop. A failed query returns False
        ' before MakeTS or any row is written.
        Make = GAccountGAGlobal_definst.GA.ExecuteQueryWithResultNoNbr(request, ResultVoucher)

        If Make = False Then
            Return Make
        End If

        ' MakeTS fills Periods. The read loops look it up with the trimmed ticket company code,
        ' ticket code and min unit concatenated, such as 'C1', 'T5' and '2' giving 'C1T52'. Rows
        ' with no entry or an empty label are skipped, so tickets left out of Periods never reach
        ' the report.
        Make = MakeTS(Company.Code, Stats, Accs, Types, Tickets, Periods)

        If Make = False Then
            Return Make
        End If

        ' MakeContractCustomer fills Clients from the customer criteria. Its result is only tested
        ' at the If Make below, whose Else returns False, so the filter lists are still built when
        ' it fails.
        Make = MakeContractCustomer(Company.Code, Clients, TCCs, TCs, Cs, CCs)
        Dim pts As New System.Collections.Generic.List(Of String)
        Dim vpts As New System.Collections.Generic.List(Of String)
        ' GetCodesInCriterion turns each criteria collection into two lists. ValidateValueInFilter
        ' receives them later for the product type, customer type, unit and validity tests.
        Call GetCodesInCriterion(ProductTypes, pts, vpts)

        Dim cts As New System.Collections.Generic.List(Of String)
        Dim vcts As New System.Collections.Generic.List(Of String)
        Call GetCodesInCriterion(CustomerTypes, cts, vcts)

        Dim us As New System.Collections.Generic.List(Of String)
        Dim vus As New System.Collections.Generic.List(Of String)
        Call GetCodesInCriterion(Units, us, vus)

        Dim vals As New System.Collections.Generic.List(Of String)
        Dim vvals As New System.Collections.Generic.List(Of String)
        Call GetCodesInCriterion(Validities, vals, vvals)

        If Make = True Then
            If Not ResultVoucher.EOF Then
                ' The loop ends at EOF or at the first failure. On failure MoveNext is skipped,
                ' the order and payment passes are skipped, and the function returns False.
                While ResultVoucher.EOF = False And Make
                    rtb.Label = Periods.FindItem(GGlobal.TrimObj(ResultVoucher.rdoColumns("TicketCompanyCode").Value) & GGlobal.TrimObj(ResultVoucher.rdoColumns("TicketCode").Value) & GGlobal.TrimObj(ResultVoucher.rdoColumns("TicketMinUnit").Value))
                    ' Rows whose contract customer is missing from Clients are skipped; this is
                    ' how the customer-group criteria reach the sale rows.
                    Client = Clients.FindItem(GGlobal.TrimObj(ResultVoucher.rdoColumns("ContractCustomerCode").Value))

                    If Client Is Nothing Then
                        FindClient = False
                    Else
                        FindClient = True
                    End If

                    If rtb.Label IsNot Nothing Then
                        If rtb.Label.Value <> "" And FindClient Then
                            ' With a calendar, the row's accounting date picks the sale period,
                            ' and rows outside every period are dropped. Without one, OnePeriod
                            ' keeps its initial values, and those are copied into the row below.
                            If CalendarCode IsNot Nothing Then
                                OneDay.Value = ResultVoucher.rdoColumns("AccountingDate").Value
                                FindSalePeriod = GGlobal.FindSalePeriod(OneDay, OnePeriod)
                            End If

                            If FindSalePeriod = True Then
                                ' The ticket is loaded to read its product type, customer type and
                                ' unit codes. The four in-memory filters below, which the SQL does
                                ' not apply, use them.
                                _Ticket = GData.GDataProxy.GetTicket(New GBasic.GBString(GGlobal.TrimObj(ResultVoucher.rdoColumns("TicketCompanyCode").Value)), New GBasic.GBString(GGlobal.TrimObj(ResultVoucher.rdoColumns("TicketCode").Value)), GGlobal.TrimObj(ResultVoucher.rdoColumns("TicketMinUnit").Value))
                                ' TicketUsage is trimmed and stored as an Integer. It is used both
                                ' in the validity key and in the displayed ticket code.
                                _TicketCode = Trim(ResultVoucher.rdoColumns("TicketUsage").Value)

                                ' The filters run in turn, and each one is reached only if the
                                ' previous one accepted the row. All of them compare upper-cased
                                ' codes.
                                Dim bl = True

                                If bl Then
                                    bl = GGlobal.ValidateValueInFilter(_Ticket.ProductType_Code.Value.ToUpper(), pts, vpts)
                                End If

                                If bl Then
                                    bl = GGlobal.ValidateValueInFilter(_Ticket.CustomerType_Code.Value.ToUpper(), cts, vcts)
                                End If

                                If bl Then
                                    bl = GGlobal.ValidateValueInFilter(_Ticket.Unit_Code.Value.ToUpper(), us, vus)
                                End If

                                If bl Then
                                    ' The validity key is the unit code followed by the usage
                                    ' number, so unit 'DAY' with usage 3 is checked as 'DAY3'.
                                    bl = GGlobal.ValidateValueInFilter(_Ticket.Unit_Code.Value.ToUpper() + _TicketCode.ToString(), vals, vvals)
                                End If

                                If bl Then
                                    ' The same rtb object is reused for every sale row, so a field
                                    ' not assigned on this pass keeps the previous row's value.
                                    rtb.PeriodStartDate.Value = OnePeriod.StartDate.Value
                                    rtb.PeriodEndDate.Value = OnePeriod.EndDate.Value
                                    rtb.PeriodLabel.Value = OnePeriod.PeriodType_Code.Value
                                    rtb.CompanyCode.SQLToVB(ResultVoucher.rdoColumns("TicketCompanyCode").Value)
                                    ' The displayed ticket is the code plus the usage padded to
                                    ' two digits: 'T5' with usage 7 gives 'T507', and usage 12
                                    ' gives 'T512'.
                                    rtb.Ticket.Value = _Ticket.Code.Value + _TicketCode.ToString("00")
                                    rtb.Price.Value = ResultVoucher.rdoColumns("TicketPrice").Value
                                    ' A sale row fills Quantity and Amount and zeroes the order
                                    ' columns below. Order rows do the opposite, and payment rows
                                    ' fill only term or cash amounts, so each column can be
                                    ' totalled across all row kinds.
                                    rtb.Quantity = ResultVoucher.rdoColumns("Quantity").Value
                                    rtb.Amount.Value = ResultVoucher.rdoColumns("SAmount").Value
                                    rtb.ContractCustomerCode.SQLToVB(ResultVoucher.rdoColumns("ContractCustomerCode").Value)
                                    rtb.ContractCustomerName.Value = Client.Name.Value
                                    rtb.Voucher.SQLToVB(ResultVoucher.rdoColumns("Voucher").Value)
                                    rtb.SaleDate.Value = ResultVoucher.rdoColumns("OperationDate").Value
                                    rtb.OperationType = GDeclaration.EOperationType.EOTSale
                                    rtb.UserCode.SQLToVB(ResultVoucher.rdoColumns("UserCode").Value)
                                    rtb.CashDeskCode.SQLToVB(ResultVoucher.rdoColumns("CashDeskCode").Value)
                                    rtb.CashDeskModelCode.SQLToVB(ResultVoucher.rdoColumns("CashDeskModelCode").Value)
                                    rtb.StartValidityDate.SQLToVB(ResultVoucher.rdoColumns("StartValidityDate").Value)

                                    If GDataGDGlobal_definst.GD.SecondCurrency IsNot Nothing Then
                                        ' Price and amount are converted into the second currency.
                                        ' Make takes each conversion result, so a failed
                                        ' conversion ends the loop and the run with False.
                                        Make = GDataGDGlobal_definst.GD.MainCurrency.Convert(rtb.Price.Value, GDataGDGlobal_definst.GD.SecondCurrency, Eurocashamount)

                                        If Make Then
                                            rtb.EuroPrice.Value = Eurocashamount
                                        End If

                                        Make = GDataGDGlobal_definst.GD.MainCurrency.Convert(rtb.Amount.Value, GDataGDGlobal_definst.GD.SecondCurrency, Euroamount)

                                        If Make Then
                                            rtb.euroAmount.Value = Euroamount
                                        End If
                                    End If

                                    rtb.OrderQuantity = 0
                                    rtb.OrderAmount.Value = 0
                                    rtb.EuroOrderAmount.Value = 0
                                    rtb.PriceGroupCode.SQLToVB(ResultVoucher.rdoColumns("PriceGroupCode").Value)

                                    ' The MIInfo column exists only in the info-code query, so it
                                    ' is read only when an info code is set.
                                    If Infoic.Code.Value <> "" Then
                                        rtb.Info.SQLToVB(ResultVoucher.rdoColumns("MIInfo").Value)
                                    Else
                                        rtb.Info.Value = ""
                                    End If

                                    ' AddNew(True) stores the current field values as one report
                                    ' row. A False result stops all further processing.
                                    Make = rtb.AddNew(True)

                                    If Make Then
                                        ' optiNbrLine counts the rows written across all three
                                        ' passes. The status bar is refreshed at every multiple of
                                        ' 50 (50, 100, 150 and so on).
                                        optiNbrLine = optiNbrLine + 1

                                        If optiNbrLine Mod 50 = 0 Then
                                            StatusBar.State(1, GGlobal.MMessage.FindMessage(0, 1) + " (" & optiNbrLine & ")")
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                    If Make Then
                        ResultVoucher.MoveNext()
                    End If
                End While
            End If

            ' Orders are included only when Detail is set. MakeVoucher fills ResultCashPayment
            ' with grouped order rows, built the same way as the sale query.
            If Make And Detail Then
                StatusBar.State(1, GGlobal.MMessage.FindMessage(0, 2) & "...")
                Make = MakeVoucher(Infoic, ResultCashPayment, Company, Shifts, Users, CDMs, CDs, Tickets, Types, Accs, CCs, DateDeb, DateEnd, CalendarCode, reqPeriods)
            End If

            If Make And Detail Then
                If Not ResultCashPayment.EOF Then
                    While ResultCashPayment.EOF = False And Make
                        ' Same ticket-list and customer checks as for sales. The product type,
                        ' customer type, unit and validity filters are not applied to order rows.
                        rtbt.Label = Periods.FindItem(Trim(ResultCashPayment.rdoColumns("TicketCompanyCode").Value) & Trim(ResultCashPayment.rdoColumns("TicketCode").Value) & Trim(ResultCashPayment.rdoColumns("TicketMinUnit").Value))
                        Client = Clients.FindItem(Trim(ResultCashPayment.rdoColumns("ContractCustomerCode").Value))

                        If Client Is Nothing Then
                            FindClient = False
                        Else
                            FindClient = True
                        End If

                        If rtbt.Label IsNot Nothing Then
                            If rtbt.Label.Value <> "" And FindClient Then
                                If CalendarCode IsNot Nothing Then
                                    OneDay.Value = ResultCashPayment.rdoColumns("AccountingDate").Value
                                    FindSalePeriod = GGlobal.FindSalePeriod(OneDay, OnePeriod)
                                End If

                                If FindSalePeriod = True Then
                                    rtbt.PeriodStartDate.Value = OnePeriod.StartDate.Value
                                    rtbt.PeriodEndDate.Value = OnePeriod.EndDate.Value
                                    rtbt.PeriodLabel.Value = OnePeriod.PeriodType_Code.Value
                                    rtbt.CompanyCode.SQLToVB(ResultCashPayment.rdoColumns("TicketCompanyCode").Value)
                                    ' The trimmed code and the usage padded to two digits. For
                                    ' example, "T1" with usage 3 gives "T103", as for a sale.
                                    rtbt.Ticket.SQLToVB(Trim(ResultCashPayment.rdoColumns("TicketCode").Value) + CInt(Trim(ResultCashPayment.rdoColumns("TicketUsage").Value)).ToString("00"))
                                    rtbt.Price.Value = ResultCashPayment.rdoColumns("TicketPrice").Value
                                    ' Order rows fill OrderQuantity and OrderAmount and are typed
                                    ' EOTVoucher. Their sale columns are zeroed below.
                                    rtbt.OrderQuantity = ResultCashPayment.rdoColumns("Quantity").Value
                                    rtbt.OrderAmount.Value = ResultCashPayment.rdoColumns("SAmount").Value
                                    rtbt.ContractCustomerCode.SQLToVB(ResultCashPayment.rdoColumns("ContractCustomerCode").Value)
                                    rtbt.ContractCustomerName.Value = Client.Name.Value
                                    rtbt.Voucher.SQLToVB(ResultCashPayment.rdoColumns("Voucher").Value)
                                    rtbt.SaleDate.Value = ResultCashPayment.rdoColumns("OperationDate").Value
                                    rtbt.UserCode.SQLToVB(ResultCashPayment.rdoColumns("UserCode").Value)
                                    rtbt.CashDeskCode.SQLToVB(ResultCashPayment.rdoColumns("CashDeskCode").Value)
                                    rtbt.CashDeskModelCode.SQLToVB(ResultCashPayment.rdoColumns("CashDeskModelCode").Value)
                                    rtbt.OperationType = GDeclaration.EOperationType.EOTVoucher
                                    rtbt.StartValidityDate.SQLToVB(ResultCashPayment.rdoColumns("StartValidityDate").Value)

                                    If GDataGDGlobal_definst.GD.SecondCurrency IsNot Nothing Then
                                        Make = GDataGDGlobal_definst.GD.MainCurrency.Convert(rtbt.Price.Value, GDataGDGlobal_definst.GD.SecondCurrency, Eurocashamount)

                                        If Make Then
                                            rtbt.EuroPrice.Value = Eurocashamount
                                        End If

                                        ' Here the order amount, not the sale amount, is
                                        ' converted, into EuroOrderAmount.
                                        Make = GDataGDGlobal_definst.GD.MainCurrency.Convert(rtbt.OrderAmount.Value, GDataGDGlobal_definst.GD.SecondCurrency, Euroorderamount)

                                        If Make Then
                                            rtbt.EuroOrderAmount.Value = Euroorderamount
                                        End If
                                    End If

                                    rtbt.Quantity = 0
                                    rtbt.Amount.Value = 0
                                    rtbt.euroAmount.Value = 0
                                    rtbt.PriceGroupCode.SQLToVB(ResultCashPayment.rdoColumns("PriceGroupCode").Value)

                                    If Infoic.Code.Value <> "" Then
                                        rtbt.Info.SQLToVB(ResultCashPayment.rdoColumns("MIInfo").Value)
                                    Else
                                        rtbt.Info.Value = ""
                                    End If

                                    Make = rtbt.AddNew(True)

                                    If Make Then
                                        optiNbrLine = optiNbrLine + 1

                                        If optiNbrLine Mod 50 = 0 Then
                                            StatusBar.State(1, GGlobal.MMessage.FindMessage(0, 1) + " (" & optiNbrLine & ")")
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        If Make Then
                            ResultCashPayment.MoveNext()
                        End If
                    End While
                End If
            End If

            If Make Then
                StatusBar.State(1, GGlobal.MMessage.FindMessage(0, 3) & "...")
                ' Payments are read whenever the earlier steps succeeded, whatever the value of
                ' Detail. MakePayment fills ResultTermPayment.
                Make = MakePayment(ResultTermPayment, Company, Users, CDMs, CDs, Tickets, Types, Accs, CCs, DateDeb, DateEnd, CalendarCode, reqPeriods)
            End If

            If Make Then
                If Not ResultTermPayment.EOF Then
                    While ResultTermPayment.EOF = False And Make
                        ' Payment rows are not checked against Periods or any ticket filter. Only
                        ' the customer and, with a calendar, the sale period decide whether a
                        ' payment row is kept.
                        Client = Clients.FindItem(Trim(ResultTermPayment.rdoColumns("ContractCustomerCode").Value))

                        If Client Is Nothing Then
                            FindClient = False
                        Else
                            FindClient = True
                        End If

                        If CalendarCode IsNot Nothing Then
                            OneDay.Value = ResultTermPayment.rdoColumns("AccountingDate").Value
                            FindSalePeriod = GGlobal.FindSalePeriod(OneDay, OnePeriod)
                        End If

                        If FindSalePeriod = True And FindClient Then
                            rtbp.PeriodStartDate.Value = OnePeriod.StartDate.Value
                            rtbp.PeriodEndDate.Value = OnePeriod.EndDate.Value
                            rtbp.PeriodLabel.Value = OnePeriod.PeriodType_Code.Value
                            ' Payment rows take their company from ContractCustomerCompanyCode,
                            ' have no sale date and are typed EOTPayment.
                            rtbp.CompanyCode.SQLToVB(ResultTermPayment.rdoColumns("ContractCustomerCompanyCode").Value)
                            rtbp.ContractCustomerCode.SQLToVB(ResultTermPayment.rdoColumns("ContractCustomerCode").Value)
                            rtbp.ContractCustomerName.Value = Client.Name.Value
                            rtbp.Voucher.SQLToVB(ResultTermPayment.rdoColumns("Voucher").Value)
                            rtbp.SaleDate.SetDateNull()
                            rtbp.OperationType = GDeclaration.EOperationType.EOTPayment

                            ' PTC holds the payment type from MakePayment's first query part and
                            ' the literal 'ee' from its second. Rows whose trimmed PTC equals the
                            ' configured term payment code fill TermAmount, and all others fill
                            ' CashAmount. For example, a 40.00 term payment gives TermAmount 40
                            ' and CashAmount 0.
                            If Trim(ResultTermPayment.rdoColumns("PTC").Value) = GDataGDGlobal_definst.GD.GDConfig.TermPayment_Code.Value Then
                                rtbp.TermAmount.Value = ResultTermPayment.rdoColumns("SAmount").Value

                                If GDataGDGlobal_definst.GD.SecondCurrency IsNot Nothing Then
                                    ' To be optimized 50% of time for 100 lines
                                    Make = GDataGDGlobal_definst.GD.MainCurrency.Convert(rtbp.TermAmount.Value, GDataGDGlobal_definst.GD.SecondCurrency, Eurotermamount)

                                    If Make Then
                                        rtbp.EuroTermAmount.Value = Eurotermamount
                                    End If
                                End If

                                rtbp.CashAmount.Value = 0
                                rtbp.EuroCashAmount.Value = 0
                            Else
                                rtbp.CashAmount.Value = ResultTermPayment.rdoColumns("SAmount").Value

                                If GDataGDGlobal_definst.GD.SecondCurrency IsNot Nothing Then
                                    Make = GDataGDGlobal_definst.GD.MainCurrency.Convert(rtbp.CashAmount.Value, GDataGDGlobal_definst.GD.SecondCurrency, Eurocashamount)

                                    If Make Then
                                        rtbp.EuroCashAmount.Value = Eurocashamount
                                    End If
                                End If

                                rtbp.TermAmount.Value = 0
                                rtbp.EuroTermAmount.Value = 0
                            End If

                            ' Quantity, sale and order columns are set to zero on every payment
                            ' row.
                            rtbp.Quantity = 0
                            rtbp.Amount.Value = 0
                            rtbp.euroAmount.Value = 0
                            rtbp.OrderQuantity = 0
                            rtbp.OrderAmount.Value = 0
                            rtbp.EuroOrderAmount.Value = 0
                            Make = rtbp.AddNew(True)

                            If Make Then
                                optiNbrLine = optiNbrLine + 1

                                If optiNbrLine Mod 50 = 0 Then
                                    StatusBar.State(1, GGlobal.MMessage.FindMessage(0, 1) + " (" & optiNbrLine & ")")
                                End If
                            End If
                        End If

                        If Make Then
                            ResultTermPayment.MoveNext()
                        End If
                    End While
                End If
            End If

            ' Reached after all three passes. The result is True only if every SELECT, conversion
            ' and AddNew succeeded.
            Return Make
        Else
            ' Reached when MakeContractCustomer failed. No row was written, but the GRTermBook
            ' rows had already been emptied.
            Return False
        End If
    End Function

#Region "make SQL request"

    ''' <summary>
    ''' Builds and runs the order query into the ByRef ResultVoucher, on OrderOperation,
    ''' OrderMoreInfo and QOrderMoreInfo, in the same shape as the sale query in Make. IC is the
    ''' info resolved by Make, so an empty code selects the single query and any other code selects
    ''' the marking UPDATEs and the three-part UNION. The value returned is the result of the final
    ''' SELECT.
    ''' </summary>
    Private Function MakeVoucher(ByRef IC As GData.GMoreInfo, ByRef ResultVoucher As GBasic.GMDBResultSet, ByRef Company As GData.GCompany, ByRef Shifts As GCollectionGCriteria, ByRef Users As GCollectionGCriteria, ByRef CDMs As GCollectionGCriteria, ByRef CDs As GCollectionGCriteria, ByRef Tickets As GCollectionGCriteria, ByRef Types As GCollectionGCriteria, ByRef Accs As GCollectionGCriteria, ByRef CCs As GCollectionGCriteria, ByRef DateDeb As GBasic.GBDate, ByRef DateEnd As GBasic.GBDate, ByRef CalendarCode As GBasic.GBString, ByRef reqPeriods As String) As Boolean
        Dim request As String
        Dim Test As Boolean
        Dim myChar As New GBasic.GBString()
        Dim myNullChar As New GBasic.GBString()
        Dim FromRest As New GBasic.GBBoolean
        Dim MIInfo As New GBasic.GBBoolean
        FromRest.Value = True
        MIInfo.Value = False
        Test = True

        ' Without an info code, one grouped query runs over OrderOperation. It uses the same
        ' columns, filters and grouping as the sale query and sums TicketQuantity and Amount plus
        ' Difference.
        If IC.Code.Value = String.Empty Then
            request = " SELECT S.TicketCompanyCode,S.TicketCode,S.TicketMinUnit"
            request = request + ",S.TicketUsage,S.TicketPrice,S.ContractCustomerCode,S.Voucher"
            request = request + "," & GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(GAccountGAGlobal_definst.GA.BaseType, "S.OperationDate", DATEFORM) & " As OperationDate"
            request = request + ",S.StartValidityDate,S.PriceGroupCode, CS.UserCode,CS.CashDeskCode,CS.CashDeskModelCode"
            request = request + ",Sum(S.TicketQuantity) AS Quantity"
            request = request + ",Sum(S.Amount+S.Difference) AS SAmount"

            If CalendarCode IsNot Nothing Then
                request = request + ", CS.AccountingDate as AccountingDate"
            End If

            request = request + " FROM OrderOperation AS S, CashState as CS"
            request = request + " WHERE CS.CompanyCode=S.CompanyCode"
            request = request + " AND CS.InternalRef=S.CashState_InternalRef"

            If CalendarCode Is Nothing Then
                request = request + " AND CS.AccountingDate >= " & DateDeb.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
                request = request + " AND CS.AccountingDate <= " & DateEnd.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
            Else
                request = request + reqPeriods
            End If

            request = request + " AND ContractCustomerCode IS NOT NULL"
            request = request + " AND S.TicketCompanyCode " & Company.Code.VBtoSQLEgal()
            request = request + GGlobal.MakeLimit(Shifts, GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate")) + "+' '+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode") + "+'-'+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode") + "+'-'+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode") + "+'-'+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber")))
            request = request + GGlobal.MakeLimit(Users, "CS.UserCode")
            request = request + GGlobal.MakeLimit(CDs, "CS.CashDeskCode")
            request = request + GGlobal.MakeLimit(CDMs, "CS.CashDeskModelCode")
            request = request + GGlobal.MakeTicketLimit(Tickets)
            request = request + GGlobal.MakeCCLimit(CCs, "S.ContractCustomerCode")
            request = request + " GROUP BY S.TicketCompanyCode,S.TicketCode,S.TicketMinUnit,S.TicketUsage"
            request = request + ",S.TicketPrice,S.ContractCustomerCode,S.Voucher"
            request = request + "," & GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(GAccountGAGlobal_definst.GA.BaseType, "S.OperationDate", DATEFORM)
            request = request + ",S.StartValidityDate,S.PriceGroupCode,CS.UserCode,CS.CashDeskCode,CS.CashDeskModelCode"

            If CalendarCode IsNot Nothing Then
                request = request + ", CS.AccountingDate"
            End If

            request = request + " ORDER BY S.TicketCode desc" + _
                                ",S.TicketMinUnit desc"
        Else
            ' Resets, then sets, BMoreInfo on orders as is done for sales, through OrderMoreInfo.
            ' This happens before the UNION reads the flag in part three.
            request = "UPDATE OrderOperation set BMoreInfo=" & MIInfo.VBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
            request = request + " WHERE OrderOperation.ContractCustomerCode IS NOT NULL"
            Test = GAccountGAGlobal_definst.GA.ExecuteQuery(request)

            Select Case GAccountGAGlobal_definst.GA.BaseType
                Case GBasic.GDeclaration.EDBDriverType.EDTAccessADO
                    request = "UPDATE OrderOperation,OrderMoreInfo set OrderOperation.BMoreInfo=" & FromRest.VBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
                Case GBasic.GDeclaration.EDBDriverType.EDTSQLClientADO
                    request = "UPDATE OrderOperation"
                    request = request + " SET OrderOperation.BMoreInfo=" & FromRest.VBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
                    request = request + " FROM OrderMoreInfo"
            End Select

            request = request + " WHERE OrderOperation.ContractCustomerCode IS NOT NULL"
            request = request + " AND OrderMoreInfo.MoreInfoCompanyCode " & IC.CompanyCode.VBtoSQLEgal()
            request = request + " AND OrderMoreInfo.MoreInfoCode " & IC.Code.VBtoSQLEgal()
            request = request + " AND OrderOperation.CompanyCode=OrderMoreInfo.OrderOperation_CompanyCode"
            request = request + " AND OrderOperation.CashState_InternalRef=OrderMoreInfo.OrderOperation_CashStateRef"
            request = request + " AND OrderOperation.InternalRef=OrderMoreInfo.OrderOperation_InternalRef"
            Test = GAccountGAGlobal_definst.GA.ExecuteQuery(request)
            ' Part one covers quantities carried by OrderMoreInfo rows for the info code. They are
            ' priced at the ticket price and grouped per upper-cased Info value, so info quantity
            ' 2 at 8.00 gives SAmount 16.
            request = "( SELECT S.TicketCompanyCode,S.TicketCode,S.TicketMinUnit,S.TicketUsage"
            request = request + ",S.TicketPrice,S.ContractCustomerCode,S.Voucher"
            request = request + "," & GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(GAccountGAGlobal_definst.GA.BaseType, "S.OperationDate", DATEFORM) & " As OperationDate"
            request = request + ",S.StartValidityDate,S.PriceGroupCode,CS.UserCode,CS.CashDeskCode,CS.CashDeskModelCode"
            request = request + ",Sum(MI.Quantity) AS Quantity"
            request = request + ",Sum(MI.Quantity*S.TicketPrice) AS SAmount"
            request = request + "," & GBasicGBGlobal_definst.GB.SQLConverter.GUCase(GAccountGAGlobal_definst.GA.BaseType, "MI.Info") & " as MIInfo"

            If CalendarCode IsNot Nothing Then
                request = request + ", CS.AccountingDate as AccountingDate"
            End If

            request = request + " FROM OrderOperation AS S, CashState as CS,OrderMoreInfo as MI"
            request = request + " WHERE CS.CompanyCode=S.CompanyCode"
            request = request + " AND CS.InternalRef=S.CashState_InternalRef"

            If CalendarCode Is Nothing Then
                request = request + " AND CS.AccountingDate >= " & DateDeb.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
                request = request + " AND CS.AccountingDate <= " & DateEnd.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
            Else
                request = request + reqPeriods
            End If

            request = request + " AND S.ContractCustomerCode IS NOT NULL "
            request = request + " AND S.CompanyCode=MI.OrderOperation_CompanyCode"
            request = request + " AND S.CashState_InternalRef=MI.OrderOperation_CashStateRef"
            request = request + " AND S.InternalRef=MI.OrderOperation_InternalRef"
            request = request + " AND MI.MoreInfoCompanyCode " & IC.CompanyCode.VBtoSQLEgal()
            request = request + " AND MI.MoreInfoCode " & IC.Code.VBtoSQLEgal()
            request = request + " AND S.TicketCompanyCode " & Company.Code.VBtoSQLEgal()
            request = request + GGlobal.MakeLimit(Shifts, GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate")) + "+' '+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode") + "+'-'+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode") + "+'-'+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode") + "+'-'+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber")))
            request = request + GGlobal.MakeLimit(Users, "CS.UserCode")
            request = request + GGlobal.MakeLimit(CDs, "CS.CashDeskCode")
            request = request + GGlobal.MakeLimit(CDMs, "CS.CashDeskModelCode")
            request = request + GGlobal.MakeTicketLimit(Tickets)
            request = request + GGlobal.MakeCCLimit(CCs, "S.ContractCustomerCode")
            request = request + " GROUP BY S.TicketCompanyCode,S.TicketCode,S.TicketMinUnit,S.TicketUsage"
            request = request + ",S.TicketPrice,S.ContractCustomerCode,S.Voucher"
            request = request + "," & GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(GAccountGAGlobal_definst.GA.BaseType, "S.OperationDate", DATEFORM)
            request = request + ",S.StartValidityDate,S.PriceGroupCode"
            request = request + "," & GBasicGBGlobal_definst.GB.SQLConverter.GUCase(GAccountGAGlobal_definst.GA.BaseType, "MI.Info")
            request = request + ",CS.UserCode,CS.CashDeskCode,CS.CashDeskModelCode"

            If CalendarCode IsNot Nothing Then
                request = request + ", CS.AccountingDate"
            End If

            request = request + " ) "

            ' Part two is the remainder, TicketQuantity minus Q from QOrderMoreInfo, taken only
            ' where the two differ. For example, 4 ordered with a Q of 1 gives Quantity 3 at the
            ' ticket price.
            request = request + " UNION ( SELECT S.TicketCompanyCode,S.TicketCode,S.TicketMinUnit"
            request = request + ",S.TicketUsage,S.TicketPrice,S.ContractCustomerCode,S.Voucher"
            request = request + "," & GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(GAccountGAGlobal_definst.GA.BaseType, "S.OperationDate", DATEFORM) & " As OperationDate"
            request = request + ",S.StartValidityDate,S.PriceGroupCode,CS.UserCode,CS.CashDeskCode,CS.CashDeskModelCode"
            request = request + ",Sum(S.TicketQuantity-Q) AS Quantity"
            request = request + ",Sum((S.TicketQuantity-Q)*S.TicketPrice) AS SAmount,NULL AS MIInfo"

            If CalendarCode IsNot Nothing Then
                request = request + ", CS.AccountingDate as AccountingDate"
            End If

            request = request + " FROM OrderOperation AS S, CashState as CS,QOrderMoreInfo"
            request = request + " WHERE CS.CompanyCode=S.CompanyCode"
            request = request + " AND CS.InternalRef=S.CashState_InternalRef"

            If CalendarCode Is Nothing Then
                request = request + " AND CS.AccountingDate >= " & DateDeb.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
                request = request + " AND CS.AccountingDate <= " & DateEnd.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
            Else
                request = request + reqPeriods
            End If

            request = request + " AND S.ContractCustomerCode IS NOT NULL "
            request = request + " AND S.CompanyCode=QOrderMoreInfo.CC "
            request = request + " AND S.CashState_InternalRef=QOrderMoreInfo.CI "
            request = request + " AND S.InternalRef=QOrderMoreInfo.I "
            request = request + " AND QOrderMoreInfo.MICC " & IC.CompanyCode.VBtoSQLEgal()
            request = request + " AND QOrderMoreInfo.MIC " & IC.Code.VBtoSQLEgal()
            request = request + " AND S.TicketQuantity <> Q "
            request = request + " AND S.TicketCompanyCode " & Company.Code.VBtoSQLEgal()
            request = request + GGlobal.MakeLimit(Shifts, GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate")) + "+' '+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode") + "+'-'+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode") + "+'-'+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode") + "+'-'+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber")))
            request = request + GGlobal.MakeLimit(Users, "CS.UserCode")
            request = request + GGlobal.MakeLimit(CDs, "CS.CashDeskCode")
            request = request + GGlobal.MakeLimit(CDMs, "CS.CashDeskModelCode")
            request = request + GGlobal.MakeTicketLimit(Tickets)
            request = request + GGlobal.MakeCCLimit(CCs, "S.ContractCustomerCode")
            request = request + " GROUP BY S.TicketCompanyCode,S.TicketCode,S.TicketMinUnit,S.TicketUsage"
            request = request + ",S.TicketPrice,S.ContractCustomerCode,S.Voucher"
            request = request + "," & GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(GAccountGAGlobal_definst.GA.BaseType, "S.OperationDate", DATEFORM)
            request = request + ",S.StartValidityDate,S.PriceGroupCode,CS.UserCode,CS.CashDeskCode,CS.CashDeskModelCode"

            If CalendarCode IsNot Nothing Then
                request = request + ", CS.AccountingDate"
            End If

            request = request + " ) "

            ' Part three covers orders whose BMoreInfo is still False after the UPDATEs. They are
            ' taken whole, with Amount plus Difference.
            request = request + " UNION ( SELECT S.TicketCompanyCode,S.TicketCode,S.TicketMinUnit"
            request = request + ",S.TicketUsage,S.TicketPrice,S.ContractCustomerCode,S.Voucher"
            request = request + "," & GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(GAccountGAGlobal_definst.GA.BaseType, "S.OperationDate", DATEFORM) & " As OperationDate"
            request = request + ",S.StartValidityDate,S.PriceGroupCode,CS.UserCode,CS.CashDeskCode,CS.CashDeskModelCode"
            request = request + ",Sum(S.TicketQuantity) AS Quantity"
            request = request + ",Sum(S.Amount+ S.Difference) AS SAmount, NULL AS MIInfo"

            If CalendarCode IsNot Nothing Then
                request = request + ", CS.AccountingDate as AccountingDate"
            End If

            request = request + " FROM OrderOperation AS S, CashState as CS"
            request = request + " WHERE CS.CompanyCode=S.CompanyCode"
            request = request + " AND CS.InternalRef=S.CashState_InternalRef"

            If CalendarCode Is Nothing Then
                request = request + " AND CS.AccountingDate >= " & DateDeb.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
                request = request + " AND CS.AccountingDate <= " & DateEnd.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
            Else
                request = request + reqPeriods
            End If

            request = request + " AND S.ContractCustomerCode IS NOT NULL "
            request = request + " AND S.BMoreInfo=" & MIInfo.VBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
            request = request + " AND S.TicketCompanyCode " & Company.Code.VBtoSQLEgal()
            request = request + GGlobal.MakeLimit(Shifts, GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate")) + "+' '+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode") + "+'-'+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode") + "+'-'+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode") + "+'-'+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber")))
            request = request + GGlobal.MakeLimit(Users, "CS.UserCode")
            request = request + GGlobal.MakeLimit(CDs, "CS.CashDeskCode")
            request = request + GGlobal.MakeLimit(CDMs, "CS.CashDeskModelCode")
            request = request + GGlobal.MakeTicketLimit(Tickets)
            request = request + GGlobal.MakeCCLimit(CCs, "S.ContractCustomerCode")
            request = request + " GROUP BY S.TicketCompanyCode,S.TicketCode,S.TicketMinUnit,S.TicketUsage,S.TicketPrice"
            request = request + ",S.ContractCustomerCode,S.Voucher"
            request = request + "," & GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(GAccountGAGlobal_definst.GA.BaseType, "S.OperationDate", DATEFORM)
            request = request + ",S.StartValidityDate,S.PriceGroupCode,CS.UserCode,CS.CashDeskCode,CS.CashDeskModelCode"

            If CalendarCode IsNot Nothing Then
                request = request + ",  CS.AccountingDate"
            End If

            request = request + " ) "
            request = request + " ORDER BY S.TicketCode desc" + _
                                ",S.TicketMinUnit desc "
        End If
        ' The rows reach Make's order loop through the ByRef ResultVoucher.
        Test = GAccountGAGlobal_definst.GA.ExecuteQueryWithResultNoNbr(request, ResultVoucher)
        MakeVoucher = Test
    End Function
#End Region

#Region "Graph and Report functions"


    ''' <summary>
    ''' Sets the report formulas from slot 6 upward, the graph options and the report file, then
    ''' launches the report through GRI. Header must already have run, because its Reset would clear
    ''' everything set here.
    ''' </summary>
    Public Sub Edit(ByVal Company As GData.GCompany, ByVal destination As Short, ByVal Detail As Boolean, ByVal DetailGroup As Boolean, ByVal RTitle As GBasic.GBString, ByVal CalendarCode As GBasic.GBString, ByVal Graph As GDeclaration.EGraphicType)
        Dim report As String = String.Empty
        Dim res As Integer
        Dim request As String
        Dim CurrencyRate As GBasic.GBDouble = New GBasic.GBDouble
        Dim result As GBasic.GMDBResultSet = Nothing
        Dim x As Short
        Dim ret As Boolean = True
        Dim symbol As String

        ' An empty title falls back to message (11, 0), and the window title is set to the same
        ' text.
        If RTitle.Value = String.Empty Then
            GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(11, 0)
        Else
            GGlobal.GRI.CR.ReportTitle = RTitle.Value
        End If

        GGlobal.GRI.CR.WindowTitle = GGlobal.GRI.CR.ReportTitle
        ' x is the base slot for this method's formulas, which use x+0 to x+26. Slots x+17 to x+19
        ' are written only when a second-currency rate is found.
        x = 6
        GGlobal.GRI.CR.FFormulas(x + 0) = "FGH3Voucher='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(11, 1)) & "'"
        GGlobal.GRI.CR.FFormulas(x + 1) = "FGH3SaleDate='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(11, 2)) & "'"
        GGlobal.GRI.CR.FFormulas(x + 2) = "FGH3Quantity='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(11, 3)) & "'"
        GGlobal.GRI.CR.FFormulas(x + 3) = "FGH3UnitPrice='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(11, 4)) & "'"
        GGlobal.GRI.CR.FFormulas(x + 4) = "FGH3Amount='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(11, 5)) & "'"
        GGlobal.GRI.CR.FFormulas(x + 5) = "FGF3Term='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(11, 6)) & "'"
        GGlobal.GRI.CR.FFormulas(x + 6) = "FGF3Cash='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(11, 7)) & "'"
        GGlobal.GRI.CR.FFormulas(x + 7) = "FGF3TotalVoucher='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(11, 8)) & "'"
        GGlobal.GRI.CR.FFormulas(x + 8) = "FGF3Total='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(11, 24)) & "'"
        GGlobal.GRI.CR.FFormulas(x + 9) = "FGF2TotalCustomer='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(11, 9)) & "'"
        GGlobal.GRI.CR.FFormulas(x + 10) = "FRFGeneral='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(11, 10)) & "'"
        ' The currency symbol gets a space on the side facing the amount when WithBlank is set.
        ' With CodeAlpha 'CHF', SymbolFirst gives 'CHF ', and otherwise ' CHF'.
        symbol = GDataGDGlobal_definst.GD.MainCurrency.CodeAlpha.VBtoCR
        If GDataGDGlobal_definst.GD.MainCurrency.WithBlank.Value Then
            If GDataGDGlobal_definst.GD.MainCurrency.SymbolFirst.Value Then
                symbol = symbol & " "
            Else
                symbol = " " & symbol
            End If
        End If
        GGlobal.GRI.CR.FFormulas(x + 11) = "FCodeAlpha='" & symbol & "'"
        GGlobal.GRI.CR.FFormulas(x + 12) = "FFormat='" & GDataGDGlobal_definst.GD.MainCurrency.CFormat.VBtoCR & "'" 'amount
        GGlobal.GRI.CR.FFormulas(x + 13) = "FGH3PriceGroup='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(11, 25)) & "'"
        GGlobal.GRI.CR.FFormulas(x + 14) = "FTotal='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(11, 27)) & "'"
        GGlobal.GRI.CR.FFormulas(x + 15) = "FGH3CashDesk='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(11, 28)) & "'"
        ' Looks up the label of the company's term-book info. Exactly one row (res = 1) puts that
        ' label in FGH3Moreinfo; any other row count uses message (11, 26) instead.
        request = "SELECT label FROM MoreInfo"
        request = request + " WHERE Code " + Company.TermBookInfo_Code.VBtoSQLEgal()
        request = request + " AND CompanyCode " + Company.TermBookInfo_CompanyCode.VBtoSQLEgal()
        ret = GDataGDGlobal_definst.GD.ExecuteQueryWithResult(request, result, res)

        If res = 1 Then
            GGlobal.GRI.CR.FFormulas(x + 16) = "FGH3Moreinfo='" & GBasicGBGlobal_definst.GB.VBtoCR(result.rdoColumns("label").Value & "") & "'"
        Else
            GGlobal.GRI.CR.FFormulas(x + 16) = "FGH3Moreinfo='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(11, 26)) & "'"
        End If

        If GDataGDGlobal_definst.GD.SecondCurrency IsNot Nothing Then
            ' The second-currency formulas are set only when FindConvertRateIn succeeds. The rate
            ' is rounded to 8 decimals, and the code text keeps a leading space.
            ret = GDataGDGlobal_definst.GD.MainCurrency.FindConvertRateIn(GDataGDGlobal_definst.GD.SecondCurrency, CurrencyRate)

            If ret Then
                GGlobal.GRI.CR.FFormulas(x + 17) = "FSecondCodeAlpha=' " & GDataGDGlobal_definst.GD.SecondCurrency.CodeAlpha.VBtoCR & "'"
                GGlobal.GRI.CR.FFormulas(x + 18) = "FSecondFormat='" & GDataGDGlobal_definst.GD.SecondCurrency.CFormat.VBtoCR & "'"
                GGlobal.GRI.CR.FFormulas(x + 19) = "FSecondRate='" & GBasicGBGlobal_definst.GB.RoundDouble(CurrencyRate.Value, 8) & "'"
            End If
        End If

        ' FCalendarCode is left empty when no calendar is used.
        If CalendarCode IsNot Nothing Then
            GGlobal.GRI.CR.FFormulas(x + 21) = "FCalendarCode='" & CalendarCode.Value & "'"
        Else
            GGlobal.GRI.CR.FFormulas(x + 21) = "FCalendarCode=''"
        End If

        ' IIf turns the two flags into 1 or 0 inside the formula text.
        GGlobal.GRI.CR.FFormulas(x + 22) = "FDetailGroup='" & IIf(DetailGroup, 1, 0) & "'"
        GGlobal.GRI.CR.FFormulas(x + 23) = "FDetailCmd='" & IIf(Detail, 1, 0) & "'"
        GGlobal.GRI.CR.FFormulas(x + 24) = "FGH3ValidityDate='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(11, 40)) & "'"
        GGlobal.GRI.CR.FFormulas(x + 25) = "FDepot='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(11, 41)) & "'"
        ' The report file name comes from the ReportEuro entry of the ReportTermBook configuration
        ' section. If it cannot be read, the method exits before the graph settings, file name and
        ' launch, so no report is shown.
        ret = GGlobal.Config.ReadString("ReportTermBook", "ReportEuro", String.Empty, report, False)
        If Not ret Then Exit Sub

        ' Graph options go into report header section 0.4. With a graph, the report footer gets a
        ' section format and FGraph is TRUE; otherwise only FGraph is set, to FALSE.
        If Graph <> GDeclaration.EGraphicType.EGTNone Then
            Select Case Graph
                Case GDeclaration.EGraphicType.EGTBars
                    GGlobal.GRI.CR.GraphType(0) = "REPORTHDR.0.4;0;SIDEBYSIDE"
                Case GDeclaration.EGraphicType.EGTPie
                    GGlobal.GRI.CR.GraphType(0) = "REPORTHDR.0.4;0;PIE"
            End Select

            GGlobal.GRI.CR.SectionFormat(0) = "REPORTFTR.0.0;F;;;;;;;;"
            GGlobal.GRI.CR.FFormulas(x + 20) = "FGraph='TRUE'"
            GGlobal.GRI.CR.GraphText(0) = "REPORTHDR.0.4;0;;;;;;;" + GGlobal.MMessage.FindMessage(11, 30) + ";"
        Else
            GGlobal.GRI.CR.FFormulas(x + 20) = "FGraph='FALSE'"
        End If

        ' FSymbolPlace restates SymbolFirst as the text Before or After.
        GGlobal.GRI.CR.FFormulas(x + 26) = "FSymbolPlace='" & IIf(GDataGDGlobal_definst.GD.MainCurrency.SymbolFirst.Value = True, "Before", "After") & "'"
        ' The report file sits directly under GB.G7Path, and destination is passed through
        ' unchanged.
        GGlobal.GRI.CR.ReportFileName = GBasicGBGlobal_definst.GB.G7Path + "\" + report
        GGlobal.GRI.CR.Destination = destination
        GGlobal.GRI.CR.WindowState = System.Windows.Forms.FormWindowState.Maximized
        ' InitCR runs after every property is set, and Action = 1 is assigned last.
        GGlobal.GRI.InitCR()
        GGlobal.GRI.CR.Action = 1
    End Sub


    ''' <summary>
    ''' Resets the report object, then fills the heading formulas: print time and season, company,
    ''' date range or calendar, and one filter line per criteria collection. The companys text is
    ''' shown trimmed.
    ''' </summary>
    Public Sub Header(ByRef Company As GData.GCompany, ByRef companys As String, ByRef Stats As GCollectionGCriteria, ByRef Shifts As GCollectionGCriteria, ByRef Users As GCollectionGCriteria, ByRef CDMs As GCollectionGCriteria, ByRef CDs As GCollectionGCriteria, ByRef Tickets As GCollectionGCriteria, ByRef Units As GCollectionGCriteria, ByRef ProductTypes As GCollectionGCriteria, ByRef CustomerTypes As GCollectionGCriteria, ByRef Validities As GCollectionGCriteria, ByRef Types As GCollectionGCriteria, ByRef Accs As GCollectionGCriteria, ByRef CCs As GCollectionGCriteria, ByRef TCCs As GCollectionGCriteria, ByRef TCs As GCollectionGCriteria, ByRef Cs As GCollectionGCriteria, ByRef DateDeb As GBasic.GBDate, ByRef DateEnd As GBasic.GBDate, ByRef CalendarCode As GBasic.GBString)
        GGlobal.GRI.CR.Reset()
        ' Now is read at call time, so the heading shows when Header ran.
        GGlobal.GRI.CR.FFormulas(0) = "FRHNow='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(1, 0)) & " " & Now & " - " & GBasicGBGlobal_definst.GB.VBtoCR(GBasicGBGlobal_definst.GB.ActiveSeasonLabel) & "'"
        GGlobal.GRI.CR.FFormulas(1) = "FRHEditComp='" & Company.Name.VBtoCR &
                    " (" & Company.Code.VBtoCR & ")'"
        ' Company caption padded to TABUC, then the text passed in companys.
        GGlobal.GRI.CR.FFormulas(2) = "FRHCompany='" & GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(11, 18), GReportTermBook.TABUC) & ": " & GBasicGBGlobal_definst.GB.VBtoCR(Trim(companys)) & "'"

        ' Without a calendar, the heading shows both dates. With one, it shows the calendar code
        ' and slot 4 is emptied.
        If CalendarCode Is Nothing Then
            GGlobal.GRI.CR.FFormulas(3) = "FRHBeginDate='" & GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(11, 15), GReportTermBook.TABU) & ": " & DateDeb.DateFormatString() & "'"
            GGlobal.GRI.CR.FFormulas(4) = "FRHEndDate='" & GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(11, 16), GReportTermBook.TABUP) & ": " & DateEnd.DateFormatString() & "'"
        Else
            GGlobal.GRI.CR.FFormulas(3) = "FRHBeginDate='" & GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(11, 29), GReportTermBook.TABU) & ": " & CalendarCode.Value & "'"
            GGlobal.GRI.CR.FFormulas(4) = String.Empty
        End If

        ' ClearReportFilter runs first, so filter lines from an earlier report do not remain.
        ' MakeReportFilter is then called once per collection, in the order the lines are built,
        ' each with a caption padded to TABU; only the TCs call passes True.
        ClearReportFilter()
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(11, 39), GReportTermBook.TABU) & ": ", Shifts, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(11, 20), GReportTermBook.TABU) & ": ", Users, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(11, 22), GReportTermBook.TABU) & ": ", CDMs, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(11, 21), GReportTermBook.TABU) & ": ", CDs, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(11, 14), GReportTermBook.TABU) & ": ", CCs, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(11, 31), GReportTermBook.TABU) & ": ", TCCs, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(11, 32), GReportTermBook.TABU) & ": ", TCs, True)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(11, 33), GReportTermBook.TABU) & ": ", Cs, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(11, 17), GReportTermBook.TABU) & ": ", Tickets, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(11, 36), GReportTermBook.TABU) & ": ", ProductTypes, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(11, 37), GReportTermBook.TABU) & ": ", CustomerTypes, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(11, 35), GReportTermBook.TABU) & ": ", Units, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(11, 38), GReportTermBook.TABU) & ": ", Validities, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(11, 19), GReportTermBook.TABU) & ": ", Accs, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(11, 23), GReportTermBook.TABU) & ": ", Types, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(11, 34), GReportTermBook.TABU) & ": ", Stats, False)
    End Sub


#End Region
    ''' <summary>
    ''' Builds and runs the payment query into the ByRef myResult. It is a two-part UNION of
    ''' contract-customer PaymentOperation rows for the company, grouped by customer and voucher.
    ''' The first part keeps PaymentTypeCode as PTC, and the second gives every row the type 'ee',
    ''' which Make's payment loop files as cash. Only the user, cash desk, model and customer
    ''' filters are appended.
    ''' </summary>
    Private Function MakePayment(ByRef myResult As GBasic.GMDBResultSet, ByRef Company As GData.GCompany, ByRef Users As GCollectionGCriteria, ByRef CDMs As GCollectionGCriteria, ByRef CDs As GCollectionGCriteria, ByRef Tickets As GCollectionGCriteria, ByRef Types As GCollectionGCriteria, ByRef Accs As GCollectionGCriteria, ByRef CCs As GCollectionGCriteria, ByRef DateDeb As GBasic.GBDate, ByRef DateEnd As GBasic.GBDate, ByRef CalendarCode As GBasic.GBString, ByRef reqPeriods As String) As Boolean
        Dim request As String
        Dim Test As Boolean
        Dim myChar As New GBasic.GBString()
        Dim myNullChar As New GBasic.GBString()
        Test = True
        request = " SELECT S.ContractCustomerCompanyCode,S.ContractCustomerCode"
        request = request + ",S.Voucher,S.PaymentTypeCode as PTC"
        request = request + ",Sum(S.Amount+S.Difference) AS SAmount"

        If CalendarCode IsNot Nothing Then
            request = request + ", CS.AccountingDate as AccountingDate"
        End If

        request = request + " FROM PaymentOperation AS S, CashState as CS"
        request = request + " WHERE CS.CompanyCode=S.CompanyCode"
        request = request + " AND CS.InternalRef=S.CashState_InternalRef"

        If CalendarCode Is Nothing Then
            request = request + " AND CS.AccountingDate >= " & DateDeb.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
            request = request + " AND CS.AccountingDate <= " & DateEnd.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
        Else
            request = request + reqPeriods
        End If

        ' The first part is limited by the VBtoSQLEgal condition on the configured term payment
        ' code, and the second by the VBtoSQLDiff condition on the same code.
        request = request + " AND PaymentTypeCode " & GDataGDGlobal_definst.GD.GDConfig.TermPayment_Code.VBtoSQLEgal()
        request = request + " AND S.ContractCustomerCode IS NOT NULL "
        ' Payments are matched on the contract customer's company, not on a ticket company as
        ' sales and orders are.
        request = request + " AND S.ContractCustomerCompanyCode " & Company.Code.VBtoSQLEgal()
        request = request + GGlobal.MakeLimit(Users, "CS.UserCode")
        request = request + GGlobal.MakeLimit(CDs, "CS.CashDeskCode")
        request = request + GGlobal.MakeLimit(CDMs, "CS.CashDeskModelCode")
        request = request + GGlobal.MakeCCLimit(CCs, "S.ContractCustomerCode")
        ' The first part also groups by PaymentTypeCode, so its rows keep their own type in PTC.
        request = request + " GROUP BY S.ContractCustomerCompanyCode,S.ContractCustomerCode,S.Voucher,S.PaymentTypeCode"

        If CalendarCode IsNot Nothing Then
            request = request + ", CS.AccountingDate"
        End If

        ' Every row of the second part carries the literal 'ee' in PTC. All its payments for one
        ' customer and voucher (and accounting date, with a calendar) therefore add up into one
        ' row.
        request = request + " UNION SELECT S.ContractCustomerCompanyCode,S.ContractCustomerCode,S.Voucher,'ee' as PTC,"
        request = request + " Sum(S.Amount+S.Difference) AS SAmount"

        If CalendarCode IsNot Nothing Then
            ' AccountingDate is not aliased here; in a UNION the column names come from the first
            ' SELECT, where it is.
            request = request + ", CS.AccountingDate"
        End If

        request = request + " FROM PaymentOperation AS S, CashState as CS "
        request = request + " WHERE CS.CompanyCode=S.CompanyCode"
        request = request + " AND CS.InternalRef=S.CashState_InternalRef"

        If CalendarCode Is Nothing Then
            request = request + " AND CS.AccountingDate >= " & DateDeb.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
            request = request + " AND CS.AccountingDate <= " & DateEnd.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
        Else
            request = request + reqPeriods
        End If

        request = request + " AND PaymentTypeCode " & GDataGDGlobal_definst.GD.GDConfig.TermPayment_Code.VBtoSQLDiff()
        request = request + " AND S.ContractCustomerCode IS NOT NULL"
        request = request + " AND S.ContractCustomerCompanyCode " & Company.Code.VBtoSQLEgal()
        request = request + GGlobal.MakeLimit(Users, "CS.UserCode")
        request = request + GGlobal.MakeLimit(CDs, "CS.CashDeskCode")
        request = request + GGlobal.MakeLimit(CDMs, "CS.CashDeskModelCode")
        request = request + GGlobal.MakeCCLimit(CCs, "S.ContractCustomerCode")
        request = request + " GROUP BY S.ContractCustomerCompanyCode,S.ContractCustomerCode,S.Voucher"

        If CalendarCode IsNot Nothing Then
            request = request + ", CS.AccountingDate"
        End If

        ' The rows reach Make's payment loop through myResult.
        Test = GAccountGAGlobal_definst.GA.ExecuteQueryWithResultNoNbr(request, myResult)
        MakePayment = Test
    End Function
End Class
