''' <summary>
''' Builds and prints a report that compares, for one company and an accounting-date range, the
''' credits recorded in CreditTemposki against the sales of the ticket code configured in
''' ManagementModel, grouped by up to three chosen criteria. Make reads that ticket code and
''' rebuilds the work tables SendTempo and ReceiveTempo. It merges them into one result set and
''' writes each merged row as a GRTempoBook record, turning codes into labels through the LibUsers,
''' LibCDs, LibCDMs and LibCompanys caches filled by the Load methods. Header resets the report
''' engine and writes the company, date and criteria header. Edit then sets the title, the detail
''' and grouping parameters and the column captions, and opens the report file named in the
''' configuration. The three grouping arguments decide, in the same order throughout, which key
''' columns each work table holds, how rows are grouped and matched, and which pair of report
''' columns each key fills.
''' </summary>
Public Class GReportTempoBook
    ''' <summary>
    ''' Width passed to GB.Tabul in Header, to which the company, begin-date and criteria labels are
    ''' padded before their ': ' separator.
    ''' </summary>
    Private Const TABU As Short = 15
    ''' <summary>
    ''' Shorter padding width, used in Header only for the end-date label.
    ''' </summary>
    Private Const TABUP As Short = 8
    ''' <summary>
    ''' Values already met by FindColDate, each stored under its own string value; FindColDate adds
    ''' every new value here.
    ''' </summary>
    Private coldate As New GBasic.GCollectionGBString
    ''' <summary>
    ''' Code-to-label caches for users, cash desks, cash-desk models and companies, read by
    ''' findUser, FindCD, FindCDM and findCompany while Make turns result rows into report records.
    ''' Keys are trimmed codes. The matching Load method adds to each cache on every Make run
    ''' without clearing it first.
    ''' </summary>
    Private LibUsers As New GBasic.GCollectionString
    Private LibCDs As New GBasic.GCollectionString
    Private LibCDMs As New GBasic.GCollectionString
    Private LibCompanys As New GBasic.GCollectionString

    ''' <summary>
    ''' Rebuilds the GRTempoBook records for the given company, date range and criteria, and returns
    ''' False as soon as a work table cannot be created or filled or the merged query fails. grp1 is
    ''' always used; grp2 and grp3 are used only when GGlobal.GiveNbGrp reports more than one or two
    ''' groups. With Detail, each credit and each sale line becomes its own row, keyed also by card
    ''' number; without it, quantities and amounts are summed per group. SendTempo and ReceiveTempo
    ''' are left in place at the end and are dropped at the start of the next run.
    ''' </summary>
    Public Function Make(ByRef Company As GBasic.GBString, ByRef Users As GCollectionGCriteria, ByRef PVs As GCollectionGCriteria, ByRef CDs As GCollectionGCriteria, ByRef CardCompanys As GCollectionGCriteria, ByRef CardNumbers As GCollectionGCriteria, ByRef DateDeb As GBasic.GBDate, ByRef DateEnd As GBasic.GBDate, ByRef grp1 As GDeclaration.ETempoBookGrpCriteria, ByRef grp2 As GDeclaration.ETempoBookGrpCriteria, ByRef grp3 As GDeclaration.ETempoBookGrpCriteria, ByRef Detail As Boolean) As Boolean
        Dim bOK As Boolean
        Dim sSQL As String
        Dim OK As Boolean
        Dim cp As New GData.GCompany
        Dim receiveTempoBookDocs As GBasic.GMDBResultSet = Nothing
        Dim TempoBookDoc As New GReport.GRTempoBook
        Dim tempnamefield As New GBasic.GBString
        Dim thedate As New GBasic.GBDate
        Dim gTemp As GTempo.GGTEMPO = GTempo.GTempoGlobal.GetCardComponent
        Dim CreateOrder As String
        Dim InsertSelectOder As String
        Dim Code As String
        Dim Label As String = String.Empty
        Dim InfoCardNumber As New GBasic.GBString
        Dim nbrGrp As Integer
        ' Number of active grouping levels. Every '> 1' and '> 2' test below uses it, so grp2 and
        ' grp3 are ignored entirely when the count is lower, whatever their values.
        nbrGrp = GGlobal.GiveNbGrp(grp1, grp2, grp3)
        ' Clears the previous run's GRTempoBook records first, so the records added in the loop at
        ' the end are the only ones present. Its result is overwritten on the next line without
        ' being checked.
        bOK = GGlobal.MRTempoBook.DeleteAllGRTempoBook(True)

        'REPORT 
        bOK = gTemp.Init

        ' ManagementModel supplies the ticket code whose sales count as receipts; the receive
        ' query below filters SaleOperation.TicketCode on it.
        sSQL = "SELECT CompanyCode,Ticket_code,Ticket_usage"
        sSQL = sSQL & " FROM ManagementModel"

        Dim Tickets As GBasic.GMDBResultSet = Nothing
        Dim nbrDoc As Integer

        ' nbrDoc receives the row count. The ticket code is read from the first row whenever there
        ' is at least one row, but the report is built only when there is exactly one.
        bOK = gTemp.ExecuteQueryWithResult(sSQL, Tickets, nbrDoc)
        If bOK AndAlso nbrDoc > 0 Then
            InfoCardNumber.SQLToVB(Tickets.rdoColumns("Ticket_Code").Value)
        End If
        ' The result set is closed on every path, before any work table is touched.
        If Not Tickets Is Nothing Then
            Tickets.Close()
        End If

        ' If the query failed, or returned no ManagementModel row or more than one, nothing below
        ' runs, no records are added, and Make returns the query's success value. Otherwise
        ' ReceiveTempo is dropped with the result ignored, so a first run where the table does not
        ' exist still goes on. The table is then recreated with one column per active grouping
        ' level, followed by the value columns.
        If bOK And nbrDoc = 1 Then

            'TRANSPOSE SendDoc IN LAST MOUV
            OK = GAccountGAGlobal_definst.GA.ExecuteQuery("DROP TABLE ReceiveTempo")

            'BOOK
            'Receive table
            '----------------
            sSQL = "CREATE TABLE ReceiveTempo ("

            'grp 1
            Select Case grp1
                ' Group columns are written in grp1, grp2, grp3 order, and only the first has no
                ' leading comma. Every INSERT ... SELECT below lists its columns in this same
                ' order with no column list, so positions, not names, must match. Example: grp1 =
                ' user, grp2 = date, two groups, no detail gives 'CREATE TABLE ReceiveTempo (
                ' UserCode varchar(5), AccountingDate datetime, quantity float null, Receive float
                ' null)'.
                Case ETempoBookGrpCriteria.ETBGCCashdesk
                    sSQL = sSQL & " CashDeskCode varchar(5)"
                Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                    sSQL = sSQL & " CashDeskModelCode varchar(5)"
                Case ETempoBookGrpCriteria.ETBGCUser
                    sSQL = sSQL & " UserCode varchar(5)"
                Case ETempoBookGrpCriteria.ETBGCDate
                    sSQL = sSQL & " AccountingDate datetime"
                Case ETempoBookGrpCriteria.ETBGCCompany
                    sSQL = sSQL & " CompanyCode varchar(5)"
                Case ETempoBookGrpCriteria.ETBGCCardNumber
                    sSQL = sSQL & " CardNumber varchar(7)"
            End Select
            'grp2
            If nbrGrp > 1 Then
                ' Second and third key columns exist only for active grouping levels. The same
                ' guard is repeated for every key list below, so all lists keep the same length
                ' and order.
                Select Case grp2
                    Case ETempoBookGrpCriteria.ETBGCCashdesk
                        sSQL = sSQL & ", CashDeskCode varchar(5)"
                    Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                        sSQL = sSQL & ", CashDeskModelCode varchar(5)"
                    Case ETempoBookGrpCriteria.ETBGCUser
                        sSQL = sSQL & ", UserCode varchar(5)"
                    Case ETempoBookGrpCriteria.ETBGCDate
                        sSQL = sSQL & ", AccountingDate datetime"
                    Case ETempoBookGrpCriteria.ETBGCCompany
                        sSQL = sSQL & ", CompanyCode  varchar(5)"
                    Case ETempoBookGrpCriteria.ETBGCCardNumber
                        sSQL = sSQL & ", CardNumber varchar(7)"
                End Select
            End If
            'grp3
            If nbrGrp > 2 Then
                Select Case grp3
                    Case ETempoBookGrpCriteria.ETBGCCashdesk
                        sSQL = sSQL & ", CashDeskCode varchar(5)"
                    Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                        sSQL = sSQL & ", CashDeskModelCode varchar(5)"
                    Case ETempoBookGrpCriteria.ETBGCUser
                        sSQL = sSQL & ", UserCode varchar(5)"
                    Case ETempoBookGrpCriteria.ETBGCDate
                        sSQL = sSQL & ", AccountingDate datetime"
                    Case ETempoBookGrpCriteria.ETBGCCompany
                        sSQL = sSQL & ", CompanyCode  varchar(5)"
                    Case ETempoBookGrpCriteria.ETBGCCardNumber
                        sSQL = sSQL & ", CardNumber varchar(7)"
                End Select
            End If
            ' In detail mode the card number gets its own InfoCardDet column, placed before the
            ' value columns to match the select list of the receive INSERT.
            If Detail Then
                sSQL = sSQL & ", InfoCardDet varchar(7)"
                sSQL = sSQL & ", quantity float null"
                sSQL = sSQL & ", Receive float null"
            Else
                sSQL = sSQL & ", quantity float null"
                sSQL = sSQL & ", Receive float null"
            End If
            sSQL = sSQL & ")"

            ' A failed CREATE stops Make with False before any data is inserted.
            OK = GAccountGAGlobal_definst.GA.ExecuteQuery(sSQL)
            If Not OK Then
                Return False
            End If

            ' SendTempo is rebuilt the same way, with the DROP result ignored. It gets the same
            ' key columns in the same order, so the merge query can compare ReceiveTempo and
            ' SendTempo key by key.
            OK = GAccountGAGlobal_definst.GA.ExecuteQuery("DROP TABLE SendTempo")
            sSQL = "CREATE TABLE SendTempo ("
            'grp 1
            Select Case grp1
                Case ETempoBookGrpCriteria.ETBGCCashdesk
                    sSQL = sSQL & " CashDeskCode varchar(5)"
                Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                    sSQL = sSQL & " CashDeskModelCode varchar(5)"
                Case ETempoBookGrpCriteria.ETBGCUser
                    sSQL = sSQL & " UserCode varchar(5)"
                Case ETempoBookGrpCriteria.ETBGCDate
                    sSQL = sSQL & " AccountingDate datetime"
                Case ETempoBookGrpCriteria.ETBGCCompany
                    sSQL = sSQL & " CompanyCode varchar(5)"
                Case ETempoBookGrpCriteria.ETBGCCardNumber
                    sSQL = sSQL & " CardNumber  varchar(7)"
            End Select
            'grp2
            If nbrGrp > 1 Then
                Select Case grp2
                    Case ETempoBookGrpCriteria.ETBGCCashdesk
                        sSQL = sSQL & ", CashDeskCode varchar(5)"
                    Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                        sSQL = sSQL & ", CashDeskModelCode varchar(5)"
                    Case ETempoBookGrpCriteria.ETBGCUser
                        sSQL = sSQL & ", UserCode varchar(5)"
                    Case ETempoBookGrpCriteria.ETBGCDate
                        sSQL = sSQL & ", AccountingDate datetime"
                    Case ETempoBookGrpCriteria.ETBGCCompany
                        sSQL = sSQL & ", CompanyCode  varchar(5)"
                    Case ETempoBookGrpCriteria.ETBGCCardNumber
                        sSQL = sSQL & ", CardNumber  varchar(7)"
                End Select
            End If
            'grp3
            If nbrGrp > 2 Then
                Select Case grp3
                    Case ETempoBookGrpCriteria.ETBGCCashdesk
                        sSQL = sSQL & ", CashDeskCode varchar(5)"
                    Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                        sSQL = sSQL & ", CashDeskModelCode varchar(5)"
                    Case ETempoBookGrpCriteria.ETBGCUser
                        sSQL = sSQL & ", UserCode varchar(5)"
                    Case ETempoBookGrpCriteria.ETBGCDate
                        sSQL = sSQL & ", AccountingDate datetime"
                    Case ETempoBookGrpCriteria.ETBGCCompany
                        sSQL = sSQL & ", CompanyCode  varchar(5)"
                    Case ETempoBookGrpCriteria.ETBGCCardNumber
                        sSQL = sSQL & ", CardNumber  varchar(7)"
                End Select
            End If
            If Detail Then
                sSQL = sSQL & ", infoCardDet varchar(7)"
            End If
            ' Quantity and Send follow the optional infoCardDet column, matching the order of the
            ' send SELECT below.
            sSQL = sSQL & ", Quantity float null"
            sSQL = sSQL & ", Send float null"
            sSQL = sSQL & ")"

            ' A failure here returns False with ReceiveTempo already created and still empty.
            OK = GAccountGAGlobal_definst.GA.ExecuteQuery(sSQL)
            If Not OK Then
                Return False
            End If

            'SENDED DOCUMENT
            '---------------               

            CreateOrder = "INSERT INTO SendTempo SELECT  "

            'grp 1
            Select Case grp1
                ' Send side: each key comes from CashState (CS), except company and card number,
                ' which come from the CreditTemposki row (CT). The AccountingDate alias keeps the
                ' column name identical in both work tables.
                Case ETempoBookGrpCriteria.ETBGCCashdesk
                    CreateOrder = CreateOrder & " CS.CashDeskCode"
                Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                    CreateOrder = CreateOrder & " CS.CashDeskModelCode"
                Case ETempoBookGrpCriteria.ETBGCUser
                    CreateOrder = CreateOrder & " CS.UserCode"
                Case ETempoBookGrpCriteria.ETBGCDate
                    CreateOrder = CreateOrder & " CS.AccountingDate as AccountingDate"
                Case ETempoBookGrpCriteria.ETBGCCompany
                    ' The company key here is the credit row's CompanyCode, the same column the
                    ' CardCompanys criteria restrict below. It is not CashState's company, which
                    ' the WHERE clause fixes to the edited company.
                    CreateOrder = CreateOrder & " CT.CompanyCode "
                Case ETempoBookGrpCriteria.ETBGCCardNumber
                    CreateOrder = CreateOrder & " CT.CardNumber "
            End Select
            'grp2
            If nbrGrp > 1 Then
                Select Case grp2
                    Case ETempoBookGrpCriteria.ETBGCCashdesk
                        CreateOrder = CreateOrder & ", CS.CashDeskCode"
                    Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                        CreateOrder = CreateOrder & ", CS.CashDeskModelCode"
                    Case ETempoBookGrpCriteria.ETBGCUser
                        CreateOrder = CreateOrder & ", CS.UserCode"
                    Case ETempoBookGrpCriteria.ETBGCDate
                        CreateOrder = CreateOrder & ",CS.AccountingDate as AccountingDate"
                    Case ETempoBookGrpCriteria.ETBGCCompany
                        CreateOrder = CreateOrder & ", CT.CompanyCode "
                    Case ETempoBookGrpCriteria.ETBGCCardNumber
                        CreateOrder = CreateOrder & ", CT.CardNumber "
                End Select
            End If
            'grp3
            If nbrGrp > 2 Then
                Select Case grp3
                    Case ETempoBookGrpCriteria.ETBGCCashdesk
                        CreateOrder = CreateOrder & ", CS.CashDeskCode"
                    Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                        CreateOrder = CreateOrder & ", CS.CashDeskModelCode"
                    Case ETempoBookGrpCriteria.ETBGCUser
                        CreateOrder = CreateOrder & ", CS.UserCode"
                    Case ETempoBookGrpCriteria.ETBGCDate
                        CreateOrder = CreateOrder & ", CS.AccountingDate as AccountingDate"
                    Case ETempoBookGrpCriteria.ETBGCCompany
                        CreateOrder = CreateOrder & ", CT.CompanyCode "
                    Case ETempoBookGrpCriteria.ETBGCCardNumber
                        CreateOrder = CreateOrder & ", CT.CardNumber "
                End Select
            End If
            If Detail Then
                ' Detail: one row per credit, with quantity fixed at '1', the credit as its amount
                ' and the card number in infoCardDet. No aggregate is used, so no GROUP BY
                ' follows.
                CreateOrder = CreateOrder & ", CT.CardNumber as infoCardDet,'1' as quantity, CT.Credit as send"
            Else
                ' Summary: count and sum of CT.Credit per group. COUNT skips null credits, so the
                ' quantity counts only credits that have a value.
                CreateOrder = CreateOrder & ", count(ct.credit) as quantity,sum(CT.Credit) as send"
            End If

            'FROM
            CreateOrder = CreateOrder & " FROM CreditTemposki as CT, CashState as CS "

            'WHERE
            CreateOrder = CreateOrder & " WHERE ( CS.AccountingDate>=" & DateDeb.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
            ' The accounting-date range is inclusive at both ends. Each bound is rendered by
            ' DateTimeVBtoSQL for the database type of the GA connection.
            CreateOrder = CreateOrder & " AND CS.AccountingDate<=" & DateEnd.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
            CreateOrder = CreateOrder & " )"

            ' Only cash states of the edited company count. Each credit is tied to its own cash
            ' state through CashState_InternalRef; without this condition every credit would pair
            ' with every cash state in the range.
            CreateOrder = CreateOrder & " AND CS.CompanyCode " & Company.VBtoSQLEgal
            CreateOrder = CreateOrder & " AND CS.InternalRef=CT.CashState_InternalRef"
            ' Each MakeLimit call appends the restriction built from one criteria collection for
            ' the column it is given. The receive query below applies the same five collections to
            ' the receive-side columns.
            CreateOrder = CreateOrder & MakeLimit(Users, "CS.UserCode")
            CreateOrder = CreateOrder & MakeLimit(CDs, "CS.CashDeskCode")
            CreateOrder = CreateOrder & MakeLimit(PVs, "CS.CashDeskModelCode")
            CreateOrder = CreateOrder & MakeLimit(CardCompanys, "CT.CompanyCode")
            ' The card-number criteria are compared against CT.CardNumber wrapped by
            ' SQLConverter.GCStr for the connection's database type, whereas the receive side
            ' compares SMCard.Info directly.
            CreateOrder = CreateOrder & MakeLimit(CardNumbers, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CT.CardNumber"))

            'GROUP BY
            If Detail = False Then
                ' Without detail, rows are grouped by exactly the key columns selected above, in
                ' the same order, so each key combination yields one SendTempo row.
                CreateOrder = CreateOrder & " group By "
                'grp1
                Select Case grp1
                    Case ETempoBookGrpCriteria.ETBGCCashdesk
                        CreateOrder = CreateOrder & " CS.CashDeskCode"
                    Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                        CreateOrder = CreateOrder & " CS.CashDeskModelCode"
                    Case ETempoBookGrpCriteria.ETBGCUser
                        CreateOrder = CreateOrder & " CS.UserCode"
                    Case ETempoBookGrpCriteria.ETBGCDate
                        CreateOrder = CreateOrder & " CS.AccountingDate"
                    Case ETempoBookGrpCriteria.ETBGCCompany
                        CreateOrder = CreateOrder & " CT.CompanyCode"
                    Case ETempoBookGrpCriteria.ETBGCCardNumber
                        CreateOrder = CreateOrder & " CT.CardNumber"
                End Select
                'grp2
                If nbrGrp > 1 Then
                    Select Case grp2
                        Case ETempoBookGrpCriteria.ETBGCCashdesk
                            CreateOrder = CreateOrder & ",CS.CashDeskCode"
                        Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                            CreateOrder = CreateOrder & ",CS.CashDeskModelCode"
                        Case ETempoBookGrpCriteria.ETBGCUser
                            CreateOrder = CreateOrder & ",CS.UserCode"
                        Case ETempoBookGrpCriteria.ETBGCDate
                            CreateOrder = CreateOrder & ",CS.AccountingDate"
                        Case ETempoBookGrpCriteria.ETBGCCompany
                            CreateOrder = CreateOrder & ",CT.CompanyCode"
                        Case ETempoBookGrpCriteria.ETBGCCardNumber
                            CreateOrder = CreateOrder & ",CT.CardNumber"
                    End Select
                End If
                'grp 3
                If nbrGrp > 2 Then
                    Select Case grp3
                        Case ETempoBookGrpCriteria.ETBGCCashdesk
                            CreateOrder = CreateOrder & ",CS.CashDeskCode"
                        Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                            CreateOrder = CreateOrder & ",CS.CashDeskModelCode"
                        Case ETempoBookGrpCriteria.ETBGCUser
                            CreateOrder = CreateOrder & ",CS.UserCode"
                        Case ETempoBookGrpCriteria.ETBGCDate
                            CreateOrder = CreateOrder & ",CS.AccountingDate"
                        Case ETempoBookGrpCriteria.ETBGCCompany
                            CreateOrder = CreateOrder & ",CT.CompanyCode"
                        Case ETempoBookGrpCriteria.ETBGCCardNumber
                            CreateOrder = CreateOrder & ",CT.CardNumber"
                    End Select
                End If
            End If

            ' A failed insert returns False, leaving both work tables in place.
            bOK = GAccountGAGlobal_definst.GA.ExecuteQuery(CreateOrder)

            If Not bOK Then
                Return False
            End If

            'RECEIVE DOCUMENT
            '----------------
            InsertSelectOder = "INSERT INTO ReceiveTempo SELECT "

            'grp 1
            Select Case grp1
                ' Receive side: keys come from CashState, except company and card number, which
                ' come from two SaleMoreInfo rows attached to the sale and are aliased to the
                ' column names used in SendTempo.
                Case ETempoBookGrpCriteria.ETBGCCashdesk
                    InsertSelectOder = InsertSelectOder & " CS.CashDeskCode"
                Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                    InsertSelectOder = InsertSelectOder & " CS.CashDeskModelCode"
                Case ETempoBookGrpCriteria.ETBGCUser
                    InsertSelectOder = InsertSelectOder & " CS.UserCode"
                Case ETempoBookGrpCriteria.ETBGCDate
                    InsertSelectOder = InsertSelectOder & " CS.AccountingDate as AccountingDate"
                Case ETempoBookGrpCriteria.ETBGCCompany
                    ' The company key is the Info text of the 'MCOWN' SaleMoreInfo row, aliased
                    ' CompanyCode so that it lines up with CT.CompanyCode on the send side.
                    InsertSelectOder = InsertSelectOder & " SMCompany.Info as CompanyCode"
                Case ETempoBookGrpCriteria.ETBGCCardNumber
                    InsertSelectOder = InsertSelectOder & " SMCard.Info as CardNumber"
            End Select
            'grp2
            If nbrGrp > 1 Then
                Select Case grp2
                    Case ETempoBookGrpCriteria.ETBGCCashdesk
                        InsertSelectOder = InsertSelectOder & ", CS.CashDeskCode"
                    Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                        InsertSelectOder = InsertSelectOder & ", CS.CashDeskModelCode"
                    Case ETempoBookGrpCriteria.ETBGCUser
                        InsertSelectOder = InsertSelectOder & ", CS.UserCode"
                    Case ETempoBookGrpCriteria.ETBGCDate
                        InsertSelectOder = InsertSelectOder & ",CS.AccountingDate as AccountingDate"
                    Case ETempoBookGrpCriteria.ETBGCCompany
                        InsertSelectOder = InsertSelectOder & ", SMCompany.Info as CompanyCode"
                    Case ETempoBookGrpCriteria.ETBGCCardNumber
                        InsertSelectOder = InsertSelectOder & ", SMCard.Info as CardNumber"
                End Select
            End If
            'grp3
            If nbrGrp > 2 Then
                Select Case grp3
                    Case ETempoBookGrpCriteria.ETBGCCashdesk
                        InsertSelectOder = InsertSelectOder & ", CS.CashDeskCode"
                    Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                        InsertSelectOder = InsertSelectOder & ", CS.CashDeskModelCode"
                    Case ETempoBookGrpCriteria.ETBGCUser
                        InsertSelectOder = InsertSelectOder & ", CS.UserCode"
                    Case ETempoBookGrpCriteria.ETBGCDate
                        InsertSelectOder = InsertSelectOder & ", CS.AccountingDate as AccountingDate"
                    Case ETempoBookGrpCriteria.ETBGCCompany
                        InsertSelectOder = InsertSelectOder & ", SMCompany.Info as CompanyCode"
                    Case ETempoBookGrpCriteria.ETBGCCardNumber
                        InsertSelectOder = InsertSelectOder & ", SMCard.Info as CardNumber"
                End Select
            End If
            If Detail Then
                ' Detail: one row per sale line with its ticket quantity and amount, plus the card
                ' number in infoCardDet.
                InsertSelectOder = InsertSelectOder & ", SMCard.Info as infoCardDet, so.TicketQuantity as quantity, SO.amount as receive"
            Else
                ' Summary: ticket quantities and amounts summed per group.
                InsertSelectOder = InsertSelectOder & ", sum(so.TicketQuantity) as quantity, sum(SO.amount) as receive"
            End If

            'FROM
            InsertSelectOder = InsertSelectOder & " FROM SaleOperation as SO,  CashState as CS" _
            & " , SaleMoreInfo as SMCompany, SalemoreInfo as SMCard"
            'WHERE
            InsertSelectOder = InsertSelectOder & " WHERE SO.CompanyCode " & Company.VBtoSQLEgal
            ' Same inclusive accounting-date range as the send query, applied to the cash state
            ' the sale belongs to.
            InsertSelectOder = InsertSelectOder & " AND ( CS.AccountingDate>=" & DateDeb.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
            InsertSelectOder = InsertSelectOder & " AND CS.AccountingDate<=" & DateEnd.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
            InsertSelectOder = InsertSelectOder & " )"
            ' A sale is tied to its cash state through both the company and CashState_InternalRef.
            InsertSelectOder = InsertSelectOder & " AND CS.CompanyCode=SO.CompanyCode"
            InsertSelectOder = InsertSelectOder & " AND CS.InternalRef=SO.CashState_InternalRef"
            ' Only sales of the ticket code read from ManagementModel are counted.
            InsertSelectOder = InsertSelectOder & " AND SO.TicketCode=" & InfoCardNumber.VBtoSQL
            ' SMCompany and SMCard are two aliases of SaleMoreInfo, each matched to the sale on
            ' company, cash-state reference and sale reference. These are inner joins, so a sale
            ' missing either info row is left out of ReceiveTempo.
            InsertSelectOder = InsertSelectOder & " AND SO.CompanyCode=SMCompany.SaleOperation_CompanyCode"
            InsertSelectOder = InsertSelectOder & " AND SO.CashState_internalRef=SMCompany.SaleOperation_CashStateRef"
            InsertSelectOder = InsertSelectOder & " AND SO.InternalRef=SMCompany.SaleOperation_internalRef"
            InsertSelectOder = InsertSelectOder & " AND SO.CompanyCode=SMCard.SaleOperation_CompanyCode"
            InsertSelectOder = InsertSelectOder & " AND SO.CashState_internalRef=SMCard.SaleOperation_CashStateRef"
            InsertSelectOder = InsertSelectOder & " AND SO.InternalRef=SMCard.SaleOperation_internalRef"
            ' The info code picks which SaleMoreInfo row each alias stands for. The company alias
            ' feeds CompanyCode, and the card alias feeds CardNumber and InfoCardDet.
            InsertSelectOder = InsertSelectOder & " AND SMCompany.MoreInfoCode = 'MCOWN'"
            InsertSelectOder = InsertSelectOder & " AND SMCard.MoreInfoCode = 'MCNUM'"
            ' Same restrictions as the send query; card company and card number are applied to the
            ' SaleMoreInfo values rather than to CreditTemposki columns.
            InsertSelectOder = InsertSelectOder & MakeLimit(Users, "CS.UserCode")
            InsertSelectOder = InsertSelectOder & MakeLimit(CDs, "CS.CashDeskCode")
            InsertSelectOder = InsertSelectOder & MakeLimit(PVs, "CS.CashDeskModelCode")
            InsertSelectOder = InsertSelectOder & MakeLimit(CardCompanys, "SMCompany.Info")
            InsertSelectOder = InsertSelectOder & MakeLimit(CardNumbers, "SMCard.Info")

            'GROUP BY
            If Detail = False Then
                ' Grouped by the same keys in the same order as the select list, so in summary
                ' mode each key combination yields one ReceiveTempo row.
                InsertSelectOder = InsertSelectOder & " GROUP BY "
                'grp1
                Select Case grp1
                    Case ETempoBookGrpCriteria.ETBGCCashdesk
                        InsertSelectOder = InsertSelectOder & " CS.CashDeskCode"
                    Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                        InsertSelectOder = InsertSelectOder & " CS.CashDeskModelCode"
                    Case ETempoBookGrpCriteria.ETBGCUser
                        InsertSelectOder = InsertSelectOder & " CS.UserCode"
                    Case ETempoBookGrpCriteria.ETBGCDate
                        InsertSelectOder = InsertSelectOder & " CS.AccountingDate"
                    Case ETempoBookGrpCriteria.ETBGCCompany
                        InsertSelectOder = InsertSelectOder & " SMCompany.Info"
                    Case ETempoBookGrpCriteria.ETBGCCardNumber
                        InsertSelectOder = InsertSelectOder & " SMCard.Info"
                End Select
                'grp2
                If nbrGrp > 1 Then
                    Select Case grp2
                        Case ETempoBookGrpCriteria.ETBGCCashdesk
                            InsertSelectOder = InsertSelectOder & ",CS.CashDeskCode"
                        Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                            InsertSelectOder = InsertSelectOder & ",CS.CashDeskModelCode"
                        Case ETempoBookGrpCriteria.ETBGCUser
                            InsertSelectOder = InsertSelectOder & ",CS.UserCode"
                        Case ETempoBookGrpCriteria.ETBGCDate
                            InsertSelectOder = InsertSelectOder & ",CS.AccountingDate"
                        Case ETempoBookGrpCriteria.ETBGCCompany
                            InsertSelectOder = InsertSelectOder & ",SMCompany.Info"
                        Case ETempoBookGrpCriteria.ETBGCCardNumber
                            InsertSelectOder = InsertSelectOder & ",SMCard.Info"
                    End Select
                End If
                'grp3
                If nbrGrp > 2 Then
                    Select Case grp3
                        Case ETempoBookGrpCriteria.ETBGCCashdesk
                            InsertSelectOder = InsertSelectOder & ",CS.CashDeskCode"
                        Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                            InsertSelectOder = InsertSelectOder & ",CS.CashDeskModelCode"
                        Case ETempoBookGrpCriteria.ETBGCUser
                            InsertSelectOder = InsertSelectOder & ",CS.UserCode"
                        Case ETempoBookGrpCriteria.ETBGCDate
                            InsertSelectOder = InsertSelectOder & ",CS.AccountingDate"
                        Case ETempoBookGrpCriteria.ETBGCCompany
                            InsertSelectOder = InsertSelectOder & ",SMCompany.Info"
                        Case ETempoBookGrpCriteria.ETBGCCardNumber
                            InsertSelectOder = InsertSelectOder & ",SMCard.Info"
                    End Select
                End If
            End If

            ' A failure here returns False with SendTempo already filled.
            bOK = GAccountGAGlobal_definst.GA.ExecuteQuery(InsertSelectOder)
            If Not bOK Then
                Return False
            End If

            ' The merged query is a UNION ALL. Every branch lists QuantityR, Receive, QuantityS
            ' and Send, then InfoCardDet in detail mode, then the key columns in grp1, grp2, grp3
            ' order. UNION ALL matches columns by position and takes their names from the first
            ' branch, which is why the loop below can read every row by those names. Without
            ' detail, this first branch pairs each ReceiveTempo row with the SendTempo row of
            ' equal keys; both tables hold one row per key combination, so each pair yields one
            ' row that carries both sides.
            If Detail = False Then
                'ET CREATION TABLE BOOK
                '------------------------
                sSQL = " (SELECT "
                sSQL = sSQL & " R.Quantity as QuantityR, Receive, S.Quantity as QuantityS, Send "
                If Detail Then
                    'detail -> CHAMP INFOCARDDET
                    sSQL = sSQL & ",R.InfoCardDet "
                End If
                'Col1
                Select Case grp1
                    Case ETempoBookGrpCriteria.ETBGCCashdesk
                        sSQL = sSQL & ", R.CashDeskCode"
                    Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                        sSQL = sSQL & ", R.CashDeskModelCode"
                    Case ETempoBookGrpCriteria.ETBGCUser
                        sSQL = sSQL & ", R.UserCode"
                    Case ETempoBookGrpCriteria.ETBGCDate
                        sSQL = sSQL & ", R.AccountingDate"
                    Case ETempoBookGrpCriteria.ETBGCCompany
                        sSQL = sSQL & ", R.CompanyCode"
                    Case ETempoBookGrpCriteria.ETBGCCardNumber
                        sSQL = sSQL & ", R.CardNumber"
                End Select
                'Col2
                If nbrGrp > 1 Then
                    Select Case grp2
                        Case ETempoBookGrpCriteria.ETBGCCashdesk
                            sSQL = sSQL & ", R.CashDeskCode"
                        Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                            sSQL = sSQL & ", R.CashDeskModelCode"
                        Case ETempoBookGrpCriteria.ETBGCUser
                            sSQL = sSQL & ", R.UserCode"
                        Case ETempoBookGrpCriteria.ETBGCDate
                            sSQL = sSQL & ", R.AccountingDate"
                        Case ETempoBookGrpCriteria.ETBGCCompany
                            sSQL = sSQL & ", R.CompanyCode"
                        Case ETempoBookGrpCriteria.ETBGCCardNumber
                            sSQL = sSQL & ", R.CardNumber"
                    End Select
                End If
                'Col3
                If nbrGrp > 2 Then
                    Select Case grp3
                        Case ETempoBookGrpCriteria.ETBGCCashdesk
                            sSQL = sSQL & ", R.CashDeskCode"
                        Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                            sSQL = sSQL & ", R.CashDeskModelCode"
                        Case ETempoBookGrpCriteria.ETBGCUser
                            sSQL = sSQL & ", R.UserCode"
                        Case ETempoBookGrpCriteria.ETBGCDate
                            sSQL = sSQL & ", R.AccountingDate"
                        Case ETempoBookGrpCriteria.ETBGCCompany
                            sSQL = sSQL & ", R.CompanyCode"
                        Case ETempoBookGrpCriteria.ETBGCCardNumber
                            sSQL = sSQL & ", R.CardNumber"
                    End Select
                End If

                ' Plain join on all active keys. A key combination present on only one side is
                ' dropped here and is picked up by the NOT EXISTS branches appended after this If.
                sSQL = sSQL & " FROM ReceiveTempo as R , SendTempo as S "
                sSQL = sSQL & "WHERE "

                Select Case grp1
                    Case ETempoBookGrpCriteria.ETBGCCashdesk
                        sSQL = sSQL & " R.CashDeskCode = S.CashDeskCode"
                    Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                        sSQL = sSQL & " R.CashDeskModelCode = S.CashDeskModelCode"
                    Case ETempoBookGrpCriteria.ETBGCUser
                        sSQL = sSQL & " R.UserCode = S.UserCode"
                    Case ETempoBookGrpCriteria.ETBGCDate
                        sSQL = sSQL & " R.AccountingDate = S.AccountingDate"
                    Case ETempoBookGrpCriteria.ETBGCCompany
                        sSQL = sSQL & " R.CompanyCode = S.CompanyCode"
                    Case ETempoBookGrpCriteria.ETBGCCardNumber
                        sSQL = sSQL & " R.CardNumber = S.CardNumber"
                End Select
                If nbrGrp > 1 Then
                    Select Case grp2
                        Case ETempoBookGrpCriteria.ETBGCCashdesk
                            sSQL = sSQL & " AND R.CashDeskCode = S.CashDeskCode"
                        Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                            sSQL = sSQL & " AND R.CashDeskModelCode = S.CashDeskModelCode"
                        Case ETempoBookGrpCriteria.ETBGCUser
                            sSQL = sSQL & " AND R.UserCode = S.UserCode"
                        Case ETempoBookGrpCriteria.ETBGCDate
                            sSQL = sSQL & " AND R.AccountingDate = S.AccountingDate"
                        Case ETempoBookGrpCriteria.ETBGCCompany
                            sSQL = sSQL & " AND R.CompanyCode = S.CompanyCode"
                        Case ETempoBookGrpCriteria.ETBGCCardNumber
                            sSQL = sSQL & " AND R.CardNumber = S.CardNumber"
                    End Select
                End If
                If nbrGrp > 2 Then
                    Select Case grp3
                        Case ETempoBookGrpCriteria.ETBGCCashdesk
                            sSQL = sSQL & " AND R.CashDeskCode = S.CashDeskCode"
                        Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                            sSQL = sSQL & " AND R.CashDeskModelCode = S.CashDeskModelCode"
                        Case ETempoBookGrpCriteria.ETBGCUser
                            sSQL = sSQL & " AND R.UserCode = S.UserCode"
                        Case ETempoBookGrpCriteria.ETBGCDate
                            sSQL = sSQL & " AND R.AccountingDate = S.AccountingDate"
                        Case ETempoBookGrpCriteria.ETBGCCompany
                            sSQL = sSQL & " AND R.CompanyCode = S.CompanyCode"
                        Case ETempoBookGrpCriteria.ETBGCCardNumber
                            sSQL = sSQL & " AND R.CardNumber = S.CardNumber"
                    End Select
                End If

            Else

                'DETAIL : WE ONLY TAKE COMMUN INFOCARD
                sSQL = " (SELECT "
                ' In detail mode the work tables hold one row per credit or sale line, so a join
                ' would multiply rows. Instead, each ReceiveTempo row that has a SendTempo row
                ' with equal keys and card number is emitted once with zero send, and the next
                ' branch emits each such SendTempo row once with zero receive. Example: for one
                ' card, two sales and three credits give five rows instead of six pairs.
                sSQL = sSQL & " R.Quantity as QuantityR, Receive, 0 as QuantityS, 0 as Send "
                If Detail Then
                    'detail -> CHAMP INFOCARDDET
                    sSQL = sSQL & ",R.InfoCardDet "
                End If
                'Col1
                Select Case grp1
                    Case ETempoBookGrpCriteria.ETBGCCashdesk
                        sSQL = sSQL & ", R.CashDeskCode"
                    Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                        sSQL = sSQL & ", R.CashDeskModelCode"
                    Case ETempoBookGrpCriteria.ETBGCUser
                        sSQL = sSQL & ", R.UserCode"
                    Case ETempoBookGrpCriteria.ETBGCDate
                        sSQL = sSQL & ", R.AccountingDate"
                    Case ETempoBookGrpCriteria.ETBGCCompany
                        sSQL = sSQL & ", R.CompanyCode"
                    Case ETempoBookGrpCriteria.ETBGCCardNumber
                        sSQL = sSQL & ", R.CardNumber"
                End Select
                'Col2
                If nbrGrp > 1 Then
                    Select Case grp2
                        Case ETempoBookGrpCriteria.ETBGCCashdesk
                            sSQL = sSQL & ", R.CashDeskCode"
                        Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                            sSQL = sSQL & ", R.CashDeskModelCode"
                        Case ETempoBookGrpCriteria.ETBGCUser
                            sSQL = sSQL & ", R.UserCode"
                        Case ETempoBookGrpCriteria.ETBGCDate
                            sSQL = sSQL & ", R.AccountingDate"
                        Case ETempoBookGrpCriteria.ETBGCCompany
                            sSQL = sSQL & ", R.CompanyCode"
                        Case ETempoBookGrpCriteria.ETBGCCardNumber
                            sSQL = sSQL & ", R.CardNumber"
                    End Select
                End If
                'Col3
                If nbrGrp > 2 Then
                    Select Case grp3
                        Case ETempoBookGrpCriteria.ETBGCCashdesk
                            sSQL = sSQL & ", R.CashDeskCode"
                        Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                            sSQL = sSQL & ", R.CashDeskModelCode"
                        Case ETempoBookGrpCriteria.ETBGCUser
                            sSQL = sSQL & ", R.UserCode"
                        Case ETempoBookGrpCriteria.ETBGCDate
                            sSQL = sSQL & ", R.AccountingDate"
                        Case ETempoBookGrpCriteria.ETBGCCompany
                            sSQL = sSQL & ", R.CompanyCode"
                        Case ETempoBookGrpCriteria.ETBGCCardNumber
                            sSQL = sSQL & ", R.CardNumber"
                    End Select
                End If

                ' EXISTS keeps only the receive rows that have at least one send row matching on
                ' every active key and on InfoCardDet. The rows without a match are added by the
                ' receive-only branch further down.
                sSQL = sSQL & " FROM ReceiveTempo as R WHERE EXISTS (SELECT * FROM SendTempo as S"
                sSQL = sSQL & " WHERE "
                Select Case grp1
                    Case ETempoBookGrpCriteria.ETBGCCashdesk
                        sSQL = sSQL & " R.CashDeskCode = S.CashDeskCode"
                    Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                        sSQL = sSQL & " R.CashDeskModelCode = S.CashDeskModelCode"
                    Case ETempoBookGrpCriteria.ETBGCUser
                        sSQL = sSQL & " R.UserCode = S.UserCode"
                    Case ETempoBookGrpCriteria.ETBGCDate
                        sSQL = sSQL & " R.AccountingDate = S.AccountingDate"
                    Case ETempoBookGrpCriteria.ETBGCCompany
                        sSQL = sSQL & " R.CompanyCode = S.CompanyCode"
                    Case ETempoBookGrpCriteria.ETBGCCardNumber
                        sSQL = sSQL & " R.CardNumber = S.CardNumber"
                End Select

                If nbrGrp > 1 Then
                    Select Case grp2
                        Case ETempoBookGrpCriteria.ETBGCCashdesk
                            sSQL = sSQL & " AND R.CashDeskCode = S.CashDeskCode"
                        Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                            sSQL = sSQL & " AND R.CashDeskModelCode = S.CashDeskModelCode"
                        Case ETempoBookGrpCriteria.ETBGCUser
                            sSQL = sSQL & " AND R.UserCode = S.UserCode"
                        Case ETempoBookGrpCriteria.ETBGCDate
                            sSQL = sSQL & " AND R.AccountingDate = S.AccountingDate"
                        Case ETempoBookGrpCriteria.ETBGCCompany
                            sSQL = sSQL & " AND R.CompanyCode = S.CompanyCode"
                        Case ETempoBookGrpCriteria.ETBGCCardNumber
                            sSQL = sSQL & " AND R.CardNumber = S.CardNumber"
                    End Select
                End If
                If nbrGrp > 2 Then
                    Select Case grp3
                        Case ETempoBookGrpCriteria.ETBGCCashdesk
                            sSQL = sSQL & " AND R.CashDeskCode = S.CashDeskCode"
                        Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                            sSQL = sSQL & " AND R.CashDeskModelCode = S.CashDeskModelCode"
                        Case ETempoBookGrpCriteria.ETBGCUser
                            sSQL = sSQL & " AND R.UserCode = S.UserCode"
                        Case ETempoBookGrpCriteria.ETBGCDate
                            sSQL = sSQL & " AND R.AccountingDate = S.AccountingDate"
                        Case ETempoBookGrpCriteria.ETBGCCompany
                            sSQL = sSQL & " AND R.CompanyCode = S.CompanyCode"
                        Case ETempoBookGrpCriteria.ETBGCCardNumber
                            sSQL = sSQL & " AND R.CardNumber = S.CardNumber"
                    End Select
                End If
                'and InfoCardDet in both table
                sSQL = sSQL & " AND R.InfoCardDet = S.InfoCardDet)"

                'UNION : send desk but no receive desk
                sSQL = sSQL & ") UNION ALL (SELECT "
                ' The key columns come from S. They are equal to R's in the EXISTS, so the row
                ' lands under the same group as its receive row.
                sSQL = sSQL & " 0 , 0 ,  S.Quantity , Send "
                If Detail Then
                    'detail -> CHAMP INFOCARDDET
                    sSQL = sSQL & ",S.InfoCardDet "
                End If
                'Col1
                Select Case grp1
                    Case ETempoBookGrpCriteria.ETBGCCashdesk
                        sSQL = sSQL & ", S.CashDeskCode"
                    Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                        sSQL = sSQL & ", S.CashDeskModelCode"
                    Case ETempoBookGrpCriteria.ETBGCUser
                        sSQL = sSQL & ", S.UserCode"
                    Case ETempoBookGrpCriteria.ETBGCDate
                        sSQL = sSQL & ", S.AccountingDate"
                    Case ETempoBookGrpCriteria.ETBGCCompany
                        sSQL = sSQL & ", S.CompanyCode"
                    Case ETempoBookGrpCriteria.ETBGCCardNumber
                        sSQL = sSQL & ", S.CardNumber"
                End Select
                'Col2
                If nbrGrp > 1 Then
                    Select Case grp2
                        Case ETempoBookGrpCriteria.ETBGCCashdesk
                            sSQL = sSQL & ", S.CashDeskCode"
                        Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                            sSQL = sSQL & ", S.CashDeskModelCode"
                        Case ETempoBookGrpCriteria.ETBGCUser
                            sSQL = sSQL & ", S.UserCode"
                        Case ETempoBookGrpCriteria.ETBGCDate
                            sSQL = sSQL & ", S.AccountingDate"
                        Case ETempoBookGrpCriteria.ETBGCCompany
                            sSQL = sSQL & ", S.CompanyCode"
                        Case ETempoBookGrpCriteria.ETBGCCardNumber
                            sSQL = sSQL & ", S.CardNumber"
                    End Select
                End If
                'Col3
                If nbrGrp > 2 Then
                    Select Case grp3
                        Case ETempoBookGrpCriteria.ETBGCCashdesk
                            sSQL = sSQL & ", S.CashDeskCode"
                        Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                            sSQL = sSQL & ", S.CashDeskModelCode"
                        Case ETempoBookGrpCriteria.ETBGCUser
                            sSQL = sSQL & ", S.UserCode"
                        Case ETempoBookGrpCriteria.ETBGCDate
                            sSQL = sSQL & ", S.AccountingDate"
                        Case ETempoBookGrpCriteria.ETBGCCompany
                            sSQL = sSQL & ", S.CompanyCode"
                        Case ETempoBookGrpCriteria.ETBGCCardNumber
                            sSQL = sSQL & ", S.CardNumber"
                    End Select
                End If

                ' Mirror of the branch above: send rows that have at least one matching receive
                ' row. Together with the send-only branch, this makes every send row appear
                ' exactly once.
                sSQL = sSQL & " FROM SendTempo as S WHERE EXISTS (SELECT * FROM ReceiveTempo as R "
                sSQL = sSQL & "WHERE "
                Select Case grp1
                    Case ETempoBookGrpCriteria.ETBGCCashdesk
                        sSQL = sSQL & " R.CashDeskCode = S.CashDeskCode"
                    Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                        sSQL = sSQL & " R.CashDeskModelCode = S.CashDeskModelCode"
                    Case ETempoBookGrpCriteria.ETBGCUser
                        sSQL = sSQL & " R.UserCode = S.UserCode"
                    Case ETempoBookGrpCriteria.ETBGCDate
                        sSQL = sSQL & " R.AccountingDate = S.AccountingDate"
                    Case ETempoBookGrpCriteria.ETBGCCompany
                        sSQL = sSQL & " R.CompanyCode = S.CompanyCode"
                    Case ETempoBookGrpCriteria.ETBGCCardNumber
                        sSQL = sSQL & " R.CardNumber = S.CardNumber"
                End Select
                If nbrGrp > 1 Then
                    Select Case grp2
                        Case ETempoBookGrpCriteria.ETBGCCashdesk
                            sSQL = sSQL & " AND R.CashDeskCode = S.CashDeskCode"
                        Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                            sSQL = sSQL & " AND R.CashDeskModelCode = S.CashDeskModelCode"
                        Case ETempoBookGrpCriteria.ETBGCUser
                            sSQL = sSQL & " AND R.UserCode = S.UserCode"
                        Case ETempoBookGrpCriteria.ETBGCDate
                            sSQL = sSQL & " AND R.AccountingDate = S.AccountingDate"
                        Case ETempoBookGrpCriteria.ETBGCCompany
                            sSQL = sSQL & " AND R.CompanyCode = S.CompanyCode"
                        Case ETempoBookGrpCriteria.ETBGCCardNumber
                            sSQL = sSQL & " AND R.CardNumber = S.CardNumber"
                    End Select
                End If
                If nbrGrp > 2 Then
                    Select Case grp3
                        Case ETempoBookGrpCriteria.ETBGCCashdesk
                            sSQL = sSQL & " AND R.CashDeskCode = S.CashDeskCode"
                        Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                            sSQL = sSQL & " AND R.CashDeskModelCode = S.CashDeskModelCode"
                        Case ETempoBookGrpCriteria.ETBGCUser
                            sSQL = sSQL & " AND R.UserCode = S.UserCode"
                        Case ETempoBookGrpCriteria.ETBGCDate
                            sSQL = sSQL & " AND R.AccountingDate = S.AccountingDate"
                        Case ETempoBookGrpCriteria.ETBGCCompany
                            sSQL = sSQL & " AND R.CompanyCode = S.CompanyCode"
                        Case ETempoBookGrpCriteria.ETBGCCardNumber
                            sSQL = sSQL & " AND R.CardNumber = S.CardNumber"
                    End Select
                End If
                'and InfoCardDet in both table
                sSQL = sSQL & " and R.InfoCardDet = S.InfoCardDet)"

            End If

            'UNION 
            'if send but no receive
            sSQL = sSQL & ") UNION ALL ( SELECT  "
            ' Send-only branch, shared by both modes: SendTempo rows with no ReceiveTempo row of
            ' equal keys (and, in detail mode, of equal card number), with zero receive quantity
            ' and amount.
            sSQL = sSQL & " 0 , 0, S.Quantity as QuantityS, Send "
            If Detail Then
                'detail -> CHAMP INFOCARDDET
                sSQL = sSQL & ",S.InfoCardDet "
            End If
            'Col1
            Select Case grp1
                Case ETempoBookGrpCriteria.ETBGCCashdesk
                    sSQL = sSQL & ", S.CashDeskCode"
                Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                    sSQL = sSQL & ", S.CashDeskModelCode"
                Case ETempoBookGrpCriteria.ETBGCUser
                    sSQL = sSQL & ", S.UserCode"
                Case ETempoBookGrpCriteria.ETBGCDate
                    sSQL = sSQL & ", S.AccountingDate"
                Case ETempoBookGrpCriteria.ETBGCCompany
                    sSQL = sSQL & ", S.CompanyCode"
                Case ETempoBookGrpCriteria.ETBGCCardNumber
                    sSQL = sSQL & ", S.CardNumber"
            End Select
            'Col2
            If nbrGrp > 1 Then
                Select Case grp2
                    Case ETempoBookGrpCriteria.ETBGCCashdesk
                        sSQL = sSQL & ", S.CashDeskCode"
                    Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                        sSQL = sSQL & ", S.CashDeskModelCode"
                    Case ETempoBookGrpCriteria.ETBGCUser
                        sSQL = sSQL & ", S.UserCode"
                    Case ETempoBookGrpCriteria.ETBGCDate
                        sSQL = sSQL & ", S.AccountingDate"
                    Case ETempoBookGrpCriteria.ETBGCCompany
                        sSQL = sSQL & ", S.CompanyCode"
                    Case ETempoBookGrpCriteria.ETBGCCardNumber
                        sSQL = sSQL & ", S.CardNumber"
                End Select
            End If
            'Col3
            If nbrGrp > 2 Then
                Select Case grp3
                    Case ETempoBookGrpCriteria.ETBGCCashdesk
                        sSQL = sSQL & ", S.CashDeskCode"
                    Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                        sSQL = sSQL & ", S.CashDeskModelCode"
                    Case ETempoBookGrpCriteria.ETBGCUser
                        sSQL = sSQL & ", S.UserCode"
                    Case ETempoBookGrpCriteria.ETBGCDate
                        sSQL = sSQL & ", S.AccountingDate"
                    Case ETempoBookGrpCriteria.ETBGCCompany
                        sSQL = sSQL & ", S.CompanyCode"
                    Case ETempoBookGrpCriteria.ETBGCCardNumber
                        sSQL = sSQL & ", S.CardNumber"
                End Select
            End If

            sSQL = sSQL & " FROM SendTempo as S "
            ' Inside this subquery the unqualified names resolve to ReceiveTempo, the only table
            ' in its FROM, while the S. names refer to the outer SendTempo row.
            sSQL = sSQL & " WHERE NOT EXISTS ( SELECT * FROM ReceiveTempo WHERE"
            Select Case grp1
                Case ETempoBookGrpCriteria.ETBGCCashdesk
                    sSQL = sSQL & " CashDeskCode = S.CashDeskCode"
                Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                    sSQL = sSQL & " CashDeskModelCode = S.CashDeskModelCode"
                Case ETempoBookGrpCriteria.ETBGCUser
                    sSQL = sSQL & " UserCode = S.UserCode"
                Case ETempoBookGrpCriteria.ETBGCDate
                    sSQL = sSQL & " AccountingDate = S.AccountingDate"
                Case ETempoBookGrpCriteria.ETBGCCompany
                    sSQL = sSQL & " CompanyCode = S.CompanyCode"
                Case ETempoBookGrpCriteria.ETBGCCardNumber
                    sSQL = sSQL & " CardNumber = S.CardNumber"
            End Select
            If nbrGrp > 1 Then
                Select Case grp2
                    Case ETempoBookGrpCriteria.ETBGCCashdesk
                        sSQL = sSQL & " AND CashDeskCode = S.CashDeskCode"
                    Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                        sSQL = sSQL & " AND CashDeskModelCode = S.CashDeskModelCode"
                    Case ETempoBookGrpCriteria.ETBGCUser
                        sSQL = sSQL & " AND UserCode = S.UserCode"
                    Case ETempoBookGrpCriteria.ETBGCDate
                        sSQL = sSQL & " AND AccountingDate = S.AccountingDate"
                    Case ETempoBookGrpCriteria.ETBGCCompany
                        sSQL = sSQL & " AND CompanyCode = S.CompanyCode"
                    Case ETempoBookGrpCriteria.ETBGCCardNumber
                        sSQL = sSQL & " AND CardNumber = S.CardNumber"
                End Select
            End If
            If nbrGrp > 2 Then
                Select Case grp3
                    Case ETempoBookGrpCriteria.ETBGCCashdesk
                        sSQL = sSQL & " AND CashDeskCode = S.CashDeskCode"
                    Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                        sSQL = sSQL & " AND CashDeskModelCode = S.CashDeskModelCode"
                    Case ETempoBookGrpCriteria.ETBGCUser
                        sSQL = sSQL & " AND UserCode = S.UserCode"
                    Case ETempoBookGrpCriteria.ETBGCDate
                        sSQL = sSQL & " AND AccountingDate = S.AccountingDate"
                    Case ETempoBookGrpCriteria.ETBGCCompany
                        sSQL = sSQL & " AND CompanyCode = S.CompanyCode"
                    Case ETempoBookGrpCriteria.ETBGCCardNumber
                        sSQL = sSQL & " AND CardNumber = S.CardNumber"
                End Select
            End If
            'and InfoCardDet not in both table
            If Detail Then
                ' In detail mode the card number is part of the match. A card with credits but no
                ' sales under the same keys therefore lands here, even if other cards of that
                ' group have sales.
                sSQL = sSQL & " and InfoCardDet = S.InfoCardDet"
            End If

            'if receive but no send
            sSQL = sSQL & " ) ) UNION ALL ( SELECT  "
            ' Receive-only branch: ReceiveTempo rows with no SendTempo row of equal keys (and card
            ' number in detail mode), with zero send quantity and amount. The match tests of each
            ' branch and its NOT EXISTS counterpart are complementary, so in both modes each
            ' work-table row feeds exactly one result row.
            sSQL = sSQL & " R.Quantity as QuantityR, Receive, 0, 0 "
            If Detail Then
                'detail -> CHAMP INFOCARDDET
                sSQL = sSQL & ",R.InfoCardDet "
            End If
            'Col1
            Select Case grp1
                Case ETempoBookGrpCriteria.ETBGCCashdesk
                    sSQL = sSQL & ", R.CashDeskCode"
                Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                    sSQL = sSQL & ", R.CashDeskModelCode"
                Case ETempoBookGrpCriteria.ETBGCUser
                    sSQL = sSQL & ", R.UserCode"
                Case ETempoBookGrpCriteria.ETBGCDate
                    sSQL = sSQL & ", R.AccountingDate"
                Case ETempoBookGrpCriteria.ETBGCCompany
                    sSQL = sSQL & ", R.CompanyCode"
                Case ETempoBookGrpCriteria.ETBGCCardNumber
                    sSQL = sSQL & ", R.CardNumber"
            End Select
            'Col2
            If nbrGrp > 1 Then
                Select Case grp2
                    Case ETempoBookGrpCriteria.ETBGCCashdesk
                        sSQL = sSQL & ", R.CashDeskCode"
                    Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                        sSQL = sSQL & ", R.CashDeskModelCode"
                    Case ETempoBookGrpCriteria.ETBGCUser
                        sSQL = sSQL & ", R.UserCode"
                    Case ETempoBookGrpCriteria.ETBGCDate
                        sSQL = sSQL & ", R.AccountingDate"
                    Case ETempoBookGrpCriteria.ETBGCCompany
                        sSQL = sSQL & ", R.CompanyCode"
                    Case ETempoBookGrpCriteria.ETBGCCardNumber
                        sSQL = sSQL & ", R.CardNumber"
                End Select
            End If
            'Col3
            If nbrGrp > 2 Then
                Select Case grp3
                    Case ETempoBookGrpCriteria.ETBGCCashdesk
                        sSQL = sSQL & ", R.CashDeskCode"
                    Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                        sSQL = sSQL & ", R.CashDeskModelCode"
                    Case ETempoBookGrpCriteria.ETBGCUser
                        sSQL = sSQL & ", R.UserCode"
                    Case ETempoBookGrpCriteria.ETBGCDate
                        sSQL = sSQL & ", R.AccountingDate"
                    Case ETempoBookGrpCriteria.ETBGCCompany
                        sSQL = sSQL & ", R.CompanyCode"
                    Case ETempoBookGrpCriteria.ETBGCCardNumber
                        sSQL = sSQL & ", R.CardNumber"
                End Select
            End If

            sSQL = sSQL & " FROM ReceiveTempo as R "
            ' Unqualified names here resolve to SendTempo, while the R. names refer to the outer
            ' ReceiveTempo row.
            sSQL = sSQL & " WHERE NOT EXISTS ( SELECT * FROM SendTempo WHERE"
            Select Case grp1
                Case ETempoBookGrpCriteria.ETBGCCashdesk
                    sSQL = sSQL & " CashDeskCode = R.CashDeskCode"
                Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                    sSQL = sSQL & " CashDeskModelCode = R.CashDeskModelCode"
                Case ETempoBookGrpCriteria.ETBGCUser
                    sSQL = sSQL & " UserCode = R.UserCode"
                Case ETempoBookGrpCriteria.ETBGCDate
                    sSQL = sSQL & " AccountingDate = R.AccountingDate"
                Case ETempoBookGrpCriteria.ETBGCCompany
                    sSQL = sSQL & " CompanyCode = R.CompanyCode"
                Case ETempoBookGrpCriteria.ETBGCCardNumber
                    sSQL = sSQL & " CardNumber = R.CardNumber"
            End Select
            If nbrGrp > 1 Then
                Select Case grp2
                    Case ETempoBookGrpCriteria.ETBGCCashdesk
                        sSQL = sSQL & " AND CashDeskCode = R.CashDeskCode"
                    Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                        sSQL = sSQL & " AND CashDeskModelCode = R.CashDeskModelCode"
                    Case ETempoBookGrpCriteria.ETBGCUser
                        sSQL = sSQL & " AND UserCode = R.UserCode"
                    Case ETempoBookGrpCriteria.ETBGCDate
                        sSQL = sSQL & " AND AccountingDate = R.AccountingDate"
                    Case ETempoBookGrpCriteria.ETBGCCompany
                        sSQL = sSQL & " AND CompanyCode = R.CompanyCode"
                    Case ETempoBookGrpCriteria.ETBGCCardNumber
                        sSQL = sSQL & " AND CardNumber = R.CardNumber"
                End Select
            End If
            If nbrGrp > 2 Then
                Select Case grp3
                    Case ETempoBookGrpCriteria.ETBGCCashdesk
                        sSQL = sSQL & " AND CashDeskCode = R.CashDeskCode"
                    Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                        sSQL = sSQL & " AND CashDeskModelCode = R.CashDeskModelCode"
                    Case ETempoBookGrpCriteria.ETBGCUser
                        sSQL = sSQL & " AND UserCode = R.UserCode"
                    Case ETempoBookGrpCriteria.ETBGCDate
                        sSQL = sSQL & " AND AccountingDate = R.AccountingDate"
                    Case ETempoBookGrpCriteria.ETBGCCompany
                        sSQL = sSQL & " AND CompanyCode = R.CompanyCode"
                    Case ETempoBookGrpCriteria.ETBGCCardNumber
                        sSQL = sSQL & " AND CardNumber = R.CardNumber"
                End Select
            End If
            'and InfoCardDet not in both table
            If Detail Then
                sSQL = sSQL & " AND InfoCardDet = R.InfoCardDet"
            End If
            ' Closes the NOT EXISTS subquery and then the last parenthesised branch. Each branch
            ' opened with '(' is closed by the ')' that begins the next UNION ALL.
            sSQL = sSQL & " ) )"

            ' Runs on the GA connection, the same one that created the work tables. The rows come
            ' back in a result set that is closed after the loop.
            bOK = GAccountGAGlobal_definst.GA.ExecuteQueryWithResultNoNbr(sSQL, receiveTempoBookDocs)

            If Not bOK Then
                Return False
            End If

            'INIT result
            Call LoadUser(Company)
            ' The lookup caches are filled only after the merged query has succeeded and before
            ' its rows are read. LoadUser (above), LoadCD and LoadCDM cover the edited company
            ' only, while LoadCompany covers every company.
            Call LoadCD(Company)
            Call LoadCDM(Company)
            Call LoadCompany()

            ' A single TempoBookDoc object is filled and passed to AddNew for each result row.
            While Not receiveTempoBookDocs.EOF
                'QUID ET EDIT
                If Detail Then
                    ' InfoCardDet exists in the result only in detail mode, so it is read only
                    ' then.
                    TempoBookDoc.CardNumber.Value = receiveTempoBookDocs.rdoColumns("InfoCardDet").Value
                End If
                TempoBookDoc.QuantityR.Value = receiveTempoBookDocs.rdoColumns("QuantityR").Value
                TempoBookDoc.QuantityS.Value = receiveTempoBookDocs.rdoColumns("QuantityS").Value
                ' Receive is stored with its sign inverted, e.g. a summed amount of -120 becomes
                ' 120; Send is stored as read.
                TempoBookDoc.Receive.Value = -1 * receiveTempoBookDocs.rdoColumns("Receive").Value
                TempoBookDoc.Send.Value = receiveTempoBookDocs.rdoColumns("Send").Value

                'COL1 
                Select Case grp1
                    ' Each grouping level fills a pair of report columns: level 1 uses Col1/Col2,
                    ' level 2 Col3/Col4 and level 3 Col5/Col6. The first column of the pair holds
                    ' the code, the second its label from the caches.
                    Case ETempoBookGrpCriteria.ETBGCCashdesk
                        TempoBookDoc.Col1.SQLToVB(receiveTempoBookDocs.rdoColumns("CashDeskCode"))
                        ' The code is trimmed because the Load methods store trimmed keys. When
                        ' the lookup fails, the label column is set to an empty string.
                        Code = Trim(receiveTempoBookDocs.rdoColumns("CashDeskCode").Value)
                        bOK = FindCD(Code, Label)
                        If bOK Then
                            TempoBookDoc.Col2.SQLToVB(Label)
                        Else
                            TempoBookDoc.Col2.Value = String.Empty
                        End If
                    Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                        TempoBookDoc.Col1.SQLToVB(receiveTempoBookDocs.rdoColumns("CashDeskModelCode"))
                        Code = Trim(receiveTempoBookDocs.rdoColumns("CashDeskModelCode").Value)
                        bOK = FindCDM(Code, Label)
                        If bOK Then
                            TempoBookDoc.Col2.SQLToVB(Label)
                        Else
                            TempoBookDoc.Col2.Value = String.Empty
                        End If
                    Case ETempoBookGrpCriteria.ETBGCUser
                        TempoBookDoc.Col1.SQLToVB(receiveTempoBookDocs.rdoColumns("UserCode"))
                        Code = Trim(receiveTempoBookDocs.rdoColumns("UserCode").Value)
                        bOK = findUser(Code, Label)
                        If bOK Then
                            TempoBookDoc.Col2.SQLToVB(Label)
                        Else
                            TempoBookDoc.Col2.Value = String.Empty
                        End If
                    Case ETempoBookGrpCriteria.ETBGCDate
                        ' For a date group, the code column gets DateFormatStringRevDB and the
                        ' label column gets DateFormatString, both from the same AccountingDate
                        ' value.
                        thedate.Value = receiveTempoBookDocs.rdoColumns("AccountingDate").Value
                        TempoBookDoc.Col1.Value = thedate.DateFormatStringRevDB

                        TempoBookDoc.Col2.Value = thedate.DateFormatString
                    Case ETempoBookGrpCriteria.ETBGCCompany
                        TempoBookDoc.Col1.SQLToVB(receiveTempoBookDocs.rdoColumns("CompanyCode"))
                        Code = Trim(receiveTempoBookDocs.rdoColumns("CompanyCode").Value)
                        bOK = findCompany(Code, Label)
                        If bOK Then
                            TempoBookDoc.Col2.SQLToVB(Label)
                        Else
                            ' Unlike the other groupings, an unknown company code gets message
                            ' 1/21 from MMessage as its label instead of an empty string.
                            TempoBookDoc.Col2.Value = MMessage.FindMessage(1, 21)
                        End If
                    Case ETempoBookGrpCriteria.ETBGCCardNumber
                        ' A card-number group fills only its code column; there is no label lookup
                        ' for card numbers.
                        TempoBookDoc.Col1.Value = receiveTempoBookDocs.rdoColumns("CardNumber").Value
                End Select
                'COL2
                If nbrGrp > 1 Then
                    ' Same mapping as level 1, written to Col3/Col4.
                    Select Case grp2
                        Case ETempoBookGrpCriteria.ETBGCCashdesk
                            TempoBookDoc.Col3.SQLToVB(receiveTempoBookDocs.rdoColumns("CashDeskCode"))
                            Code = Trim(receiveTempoBookDocs.rdoColumns("CashDeskCode").Value)
                            bOK = FindCD(Code, Label)
                            If bOK Then
                                TempoBookDoc.Col4.SQLToVB(Label)
                            Else
                                TempoBookDoc.Col4.Value = String.Empty
                            End If
                        Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                            TempoBookDoc.Col3.SQLToVB(receiveTempoBookDocs.rdoColumns("CashDeskModelCode"))
                            Code = Trim(receiveTempoBookDocs.rdoColumns("CashDeskModelCode").Value)
                            bOK = FindCDM(Code, Label)
                            If bOK Then
                                TempoBookDoc.Col4.SQLToVB(Label)
                            Else
                                TempoBookDoc.Col4.Value = String.Empty
                            End If
                        Case ETempoBookGrpCriteria.ETBGCUser
                            TempoBookDoc.Col3.SQLToVB(receiveTempoBookDocs.rdoColumns("UserCode"))
                            Code = Trim(receiveTempoBookDocs.rdoColumns("UserCode").Value)
                            bOK = findUser(Code, Label)
                            If bOK Then
                                TempoBookDoc.Col4.SQLToVB(Label)
                            Else
                                TempoBookDoc.Col4.Value = String.Empty
                            End If
                        Case ETempoBookGrpCriteria.ETBGCDate
                            thedate.Value = receiveTempoBookDocs.rdoColumns("AccountingDate").Value
                            TempoBookDoc.Col3.Value = thedate.DateFormatStringRevDB

                            TempoBookDoc.Col4.Value = thedate.DateFormatString
                        Case ETempoBookGrpCriteria.ETBGCCompany
                            TempoBookDoc.Col3.SQLToVB(receiveTempoBookDocs.rdoColumns("CompanyCode"))
                            Code = Trim(receiveTempoBookDocs.rdoColumns("CompanyCode").Value)
                            bOK = findCompany(Code, Label)
                            If bOK Then
                                TempoBookDoc.Col4.SQLToVB(Label)
                            Else
                                TempoBookDoc.Col4.Value = MMessage.FindMessage(1, 21)
                            End If
                        Case ETempoBookGrpCriteria.ETBGCCardNumber
                            TempoBookDoc.Col3.Value = receiveTempoBookDocs.rdoColumns("CardNumber").Value
                    End Select
                End If
                'COl3
                If nbrGrp > 2 Then
                    ' Same mapping again, written to Col5/Col6.
                    Select Case grp3
                        Case ETempoBookGrpCriteria.ETBGCCashdesk
                            TempoBookDoc.Col5.SQLToVB(receiveTempoBookDocs.rdoColumns("CashDeskCode"))
                            Code = Trim(receiveTempoBookDocs.rdoColumns("CashDeskCode").Value)
                            bOK = FindCD(Code, Label)
                            If bOK Then
                                TempoBookDoc.Col6.SQLToVB(Label)
                            Else
                                TempoBookDoc.Col6.Value = String.Empty
                            End If
                        Case ETempoBookGrpCriteria.ETBGCCashDeskModel
                            TempoBookDoc.Col5.SQLToVB(receiveTempoBookDocs.rdoColumns("CashDeskModelCode"))
                            Code = Trim(receiveTempoBookDocs.rdoColumns("CashDeskModelCode").Value)
                            bOK = FindCDM(Code, Label)
                            If bOK Then
                                TempoBookDoc.Col6.SQLToVB(Label)
                            Else
                                TempoBookDoc.Col6.Value = String.Empty
                            End If
                        Case ETempoBookGrpCriteria.ETBGCUser
                            TempoBookDoc.Col5.SQLToVB(receiveTempoBookDocs.rdoColumns("UserCode"))
                            Code = Trim(receiveTempoBookDocs.rdoColumns("UserCode").Value)
                            bOK = findUser(Code, Label)
                            If bOK Then
                                TempoBookDoc.Col6.SQLToVB(Label)
                            Else
                                TempoBookDoc.Col6.Value = String.Empty
                            End If
                        Case ETempoBookGrpCriteria.ETBGCDate
                            thedate.Value = receiveTempoBookDocs.rdoColumns("AccountingDate").Value
                            TempoBookDoc.Col5.Value = thedate.DateFormatStringRevDB

                            TempoBookDoc.Col6.Value = thedate.DateFormatString
                        Case ETempoBookGrpCriteria.ETBGCCompany
                            TempoBookDoc.Col5.SQLToVB(receiveTempoBookDocs.rdoColumns("CompanyCode"))
                            Code = Trim(receiveTempoBookDocs.rdoColumns("CompanyCode").Value)
                            bOK = findCompany(Code, Label)
                            If bOK Then
                                TempoBookDoc.Col6.SQLToVB(Label)
                            Else
                                TempoBookDoc.Col6.Value = MMessage.FindMessage(1, 21)
                            End If
                        Case ETempoBookGrpCriteria.ETBGCCardNumber
                            TempoBookDoc.Col5.Value = receiveTempoBookDocs.rdoColumns("CardNumber").Value
                    End Select
                End If

                ' Each row is added on its own, and bOK keeps only the result of the most recent
                ' AddNew.
                bOK = TempoBookDoc.AddNew(True)
                receiveTempoBookDocs.MoveNext()
            End While
            receiveTempoBookDocs.Close()
        End If

        ' bOK holds one of three values: the last AddNew result; the merged query's success when
        ' that query returned no rows; or the ManagementModel query's success when the build was
        ' skipped.
        Return bOK

    End Function
    ''' <summary>
    ''' Prepares the report engine and starts the report. It fills parameter slots 0 to 4 (detail
    ''' flag, a date flag per level, group count), builds the title from message group 21, and fills
    ''' formula slots 6 to 13 with column captions. Header starts with CR.Reset and fills formula
    ''' slots 0 to 4; this method sets the rest without resetting. Here grp2 and grp3 are typed
    ''' ESkiBookGrpCriteria, unlike grp1.
    ''' </summary>
    Public Sub Edit(ByRef destination As Short, ByRef grp1 As GDeclaration.ETempoBookGrpCriteria, ByRef grp2 As GDeclaration.ESkiBookGrpCriteria, ByRef grp3 As GDeclaration.ESkiBookGrpCriteria, ByRef Detail As Boolean, ByRef RTitle As GBasic.GBString)
        Dim nbrGrp As Integer
        Dim StrConfigFile As String
        Dim Ret As Short

        ' Same group count that Make uses. It decides whether grp2 and grp3 add to the title and
        ' which PNbGrp value is sent.
        nbrGrp = GGlobal.GiveNbGrp(grp1, grp2, grp3)

        StrConfigFile = String.Empty
        'Transmit Parameters
        If Detail Then
            ' Parameter strings take the form name;value;TRUE. PDetail is 1 in detail mode and 0
            ' otherwise.
            GGlobal.GRI.CR.ParameterFields(0) = "PDetail;1;TRUE"
        Else
            GGlobal.GRI.CR.ParameterFields(0) = "PDetail;0;TRUE"
        End If

        ' The three date flags start at 0. Each is switched to 1 below only for the level whose
        ' case appends the date label.
        GGlobal.GRI.CR.ParameterFields(1) = "PDate;0;TRUE"
        GGlobal.GRI.CR.ParameterFields(2) = "PDate2;0;TRUE"
        GGlobal.GRI.CR.ParameterFields(3) = "PDate3;0;TRUE"

        ' The title starts with the ELTitle label and gets one label per active level, the first
        ' after a space and the others after ' / '.
        GGlobal.GRI.CR.ReportTitle = MMessage.FindMessage(21, ELabel.ELTitle)

        Select Case grp1
            Case GDeclaration.ETempoBookGrpCriteria.ETBGCCashdesk
                GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & MMessage.FindMessage(21, ELabel.ELTitleCashDesk)
            Case GDeclaration.ETempoBookGrpCriteria.ETBGCCashDeskModel
                GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & MMessage.FindMessage(21, ELabel.ELTitleCashDeskModel)
            Case GDeclaration.ETempoBookGrpCriteria.ETBGCUser
                GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & MMessage.FindMessage(21, ELabel.ELTitleUser)
            Case GDeclaration.ETempoBookGrpCriteria.ETBGCDate
                GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & MMessage.FindMessage(21, ELabel.ELTitleDate)
                GGlobal.GRI.CR.ParameterFields(1) = "PDate;1;TRUE"
            Case GDeclaration.ETempoBookGrpCriteria.ETBGCCompany
                GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & MMessage.FindMessage(21, ELabel.ELTitleCompany)
            Case GDeclaration.ETempoBookGrpCriteria.ETBGCCardNumber
                GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & MMessage.FindMessage(21, ELabel.ELTitleCardNumber)
        End Select
        If nbrGrp > 1 Then
            ' The appended label follows the case's position in this list: cash desk, model, user,
            ' date, company, then card number, the same order as grp1's cases above.
            Select Case grp2
                Case GDeclaration.ESkiBookGrpCriteria.ESkiBGCDate
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " / " & MMessage.FindMessage(21, ELabel.ELTitleCashDesk)
                Case GDeclaration.ESkiBookGrpCriteria.ESkiBGCGrpStat
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " / " & MMessage.FindMessage(21, ELabel.ELTitleCashDeskModel)
                Case GDeclaration.ESkiBookGrpCriteria.ESkiBGCContractCustomer
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " / " & MMessage.FindMessage(21, ELabel.ELTitleUser)
                Case GDeclaration.ESkiBookGrpCriteria.ESkiBGCPriceGroup
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " / " & MMessage.FindMessage(21, ELabel.ELTitleDate)
                    ' The date-label case at level 2 sets PDate2, just as the date case at level 1
                    ' sets PDate.
                    GGlobal.GRI.CR.ParameterFields(2) = "PDate2;1;TRUE"
                Case 4
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " / " & MMessage.FindMessage(21, ELabel.ELTitleCompany)
                Case 5
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " / " & MMessage.FindMessage(21, ELabel.ELTitleCardNumber)
            End Select

        End If
        If nbrGrp > 2 Then
            Select Case grp3
                Case GDeclaration.ESkiBookGrpCriteria.ESkiBGCDate
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " / " & MMessage.FindMessage(21, ELabel.ELTitleCashDesk)
                Case GDeclaration.ESkiBookGrpCriteria.ESkiBGCGrpStat
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " / " & MMessage.FindMessage(21, ELabel.ELTitleCashDeskModel)
                Case GDeclaration.ESkiBookGrpCriteria.ESkiBGCContractCustomer
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " / " & MMessage.FindMessage(21, ELabel.ELTitleUser)
                Case GDeclaration.ESkiBookGrpCriteria.ESkiBGCPriceGroup
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " / " & MMessage.FindMessage(21, ELabel.ELTitleDate)
                    GGlobal.GRI.CR.ParameterFields(3) = "PDate3;1;TRUE"
                Case 4
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " / " & MMessage.FindMessage(21, ELabel.ELTitleCompany)
                Case 5
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " / " & MMessage.FindMessage(21, ELabel.ELTitleCardNumber)
            End Select

        End If

        ' PNbGrp carries a group count of 1, 2 or 3; any other count leaves parameter slot 4
        ' unassigned here.
        If nbrGrp = 1 Then
            GGlobal.GRI.CR.ParameterFields(4) = "PNbGrp;1;TRUE"
        ElseIf nbrGrp = 2 Then
            GGlobal.GRI.CR.ParameterFields(4) = "PNbGrp;2;TRUE"
        ElseIf nbrGrp = 3 Then
            GGlobal.GRI.CR.ParameterFields(4) = "PNbGrp;3;TRUE"
        End If

        ' A non-empty caller title replaces the whole built title, level labels included.
        If RTitle.Value <> String.Empty Then
            GGlobal.GRI.CR.ReportTitle = RTitle.Value
        End If

        ' The window title is set after that override, so both show the same text.
        GGlobal.GRI.CR.WindowTitle = GGlobal.GRI.CR.ReportTitle

        Dim FofS As Short
        ' Caption formulas start after slot FofS: FofS + 1 to FofS + 8 fill slots 6 to 13, while
        ' Header fills slots 0 to 4.
        FofS = 5

        ' Each caption is a message from group 21, passed through GB.VBtoCR and then placed
        ' between single quotes in the formula text.
        GGlobal.GRI.CR.FFormulas(FofS + 1) = "FRFGeneral='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(21, ELabel.ELGeneral)) & "'"
        GGlobal.GRI.CR.FFormulas(FofS + 2) = "FGHQuantityS='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(21, ELabel.ELQuantityS)) & "'"
        GGlobal.GRI.CR.FFormulas(FofS + 3) = "FGHSend='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(21, ELabel.ELSend)) & "'"
        GGlobal.GRI.CR.FFormulas(FofS + 4) = "FGHQuantityR='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(21, ELabel.ELQuantityR)) & "'"
        GGlobal.GRI.CR.FFormulas(FofS + 5) = "FGHReceive='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(21, ELabel.ELReceive)) & "'"
        GGlobal.GRI.CR.FFormulas(FofS + 6) = "FGHSolde='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(21, ELabel.ElSolde)) & "'"
        GGlobal.GRI.CR.FFormulas(FofS + 7) = "FGFTotal='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(21, ELabel.ELTotal)) & "'"
        ' The card-number caption reuses the ELTitleCardNumber label that the title uses.
        GGlobal.GRI.CR.FFormulas(FofS + 8) = "FGHCardNumber='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(21, ELabel.ELTitleCardNumber)) & "'"

        'Print criterias
        Ret = CType(GGlobal.Config.ReadString("ReportTempoBook", "Report", String.Empty, StrConfigFile, False), Short)
        ' The report setting is read from the ReportTempoBook section, and StrConfigFile receives
        ' the file name. A zero result ends here, after title, parameters and captions are set but
        ' before a report file is chosen or started.
        If Ret = 0 Then Exit Sub
        ' The report file is looked up under GB.G7Path.
        GGlobal.GRI.CR.ReportFileName = GBasicGBGlobal_definst.GB.G7Path & "\" & StrConfigFile
        GGlobal.GRI.CR.WindowState = System.Windows.Forms.FormWindowState.Maximized

        GGlobal.GRI.CR.Destination = 0
        'Initialize report in case of connection method change
        GGlobal.GRI.InitCR()
        ' Action is assigned last, once the file name, window state, destination and InitCR are
        ' done.
        GGlobal.GRI.CR.Action = 1

    End Sub

    ''' <summary>
    ''' Resets the report engine and writes the report header. Formula slot 0 gets a generation
    ''' line, slot 1 the edited company's name and code, and slots 2 to 4 the SCompany description
    ''' and both dates. It then rebuilds the criteria filter text from the five criteria
    ''' collections.
    ''' </summary>
    Public Sub Header(ByRef Company As GData.GCompany, ByRef SCompany As String, ByRef Users As GCollectionGCriteria, ByRef CDs As GCollectionGCriteria, ByRef PVs As GCollectionGCriteria, ByRef CardCompanys As GCollectionGCriteria, ByRef CardNumbers As GCollectionGCriteria, ByRef DateDeb As GBasic.GBDate, ByRef DateEnd As GBasic.GBDate)

        GGlobal.GRI.CR.Reset()

        ' Generation line: message 1/0, then the current date and time from Now(), then the active
        ' season label.
        GGlobal.GRI.CR.FFormulas(0) = "FRHNow='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(1, 0)) & " " & Now() & " - " & GBasicGBGlobal_definst.GB.VBtoCR(GBasicGBGlobal_definst.GB.ActiveSeasonLabel) & "'"

        'EDITED COMPANY
        GGlobal.GRI.CR.FFormulas(1) = "FRHEditComp='" & Company.Name.VBtoCR & " (" & Company.Code.VBtoCR & ")" & "'"

        ' Company > GGlobal.GRI.CR.FFormulas(2) 
        GGlobal.GRI.CR.FFormulas(2) = "FRHCompany='" & GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(21, ELabel.ELHCompany), TABU) & ": " & GBasicGBGlobal_definst.GB.VBtoCR(SCompany) & "'"

        ' Beginning date > GGlobal.GRI.CR.FFormulas(3)
        GGlobal.GRI.CR.FFormulas(3) = "FRHBeginDate='" & GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(21, ELabel.ELBeginDate), TABU) & ": " & DateDeb.DateFormatString & "'"

        ' Ending date > GGlobal.GRI.CR.FFormulas(4)
        GGlobal.GRI.CR.FFormulas(4) = "FRHEndDate='" & GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(21, ELabel.ELEndDate), TABUP) & ": " & DateEnd.DateFormatString & "'"

        ' The filter text is cleared first. The calls below then add the criteria of user,
        ' cash-desk model, cash desk, card company and card number in that order, each label
        ' padded to TABU and followed by ': '.
        GGlobal.ClearReportFilter()
        GGlobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(21, ELabel.ELTitleUser), TABU) & ": ", Users, False)
        GGlobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(21, ELabel.ELTitleCashDeskModel), TABU) & ": ", PVs, False)
        GGlobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(21, ELabel.ELTitleCashDesk), TABU) & ": ", CDs, False)
        GGlobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(21, ELabel.ELTitleCompany), TABU) & ": ", CardCompanys, False)
        GGlobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(21, ELabel.ELTitleCardNumber), TABU) & ": ", CardNumbers, False)

    End Sub

    ''' <summary>
    ''' Returns True when FindValue's text is already in coldate. Otherwise the lookup raises an
    ''' error, and the handler adds FindValue under its own text and returns False, so a second call
    ''' with the same text returns True.
    ''' </summary>
    Private Function FindColDate(ByRef FindValue As GBasic.GBString) As Boolean
        Dim Item As GBasic.GBString

        On Error GoTo Update
        Item = coldate(FindValue.Value)
        Return True

Update:
        coldate.Add(FindValue, FindValue.Value, Nothing, Nothing)
        Return False

    End Function

#Region "Load function"

    ''' <summary>
    ''' Fills LibUsers with 'Name Surname' labels keyed by trimmed cashier code, for the edited
    ''' company only. If the query fails, the cache is left as it was and lookups of the missing
    ''' codes return False.
    ''' </summary>
    Private Sub LoadUser(Company As GBasic.GBString)
        Dim Label As String
        Dim sSQL As String
        Dim OK As Boolean
        Dim nbr As Integer
        Dim rs As GBasic.GMDBResultSet = Nothing
        Dim code As String

        sSQL = "SELECT  Code,Name,Surname"
        sSQL = sSQL & " FROM Cashier"
        sSQL = sSQL & " WHERE CompanyCode" & Company.VBtoSQLEgal

        ' Runs on the GD connection, not the GA connection that holds the work tables.
        OK = GDataGDGlobal_definst.GD.ExecuteQueryWithResult(sSQL, rs, nbr)
        If OK Then
            While Not rs.EOF
                Label = rs.rdoColumns("Name").Value & " " & rs.rdoColumns("SurName").Value
                ' Codes are trimmed before being used as keys, matching the Trim that Make applies
                ' before each lookup.
                code = Trim(rs.rdoColumns("Code").Value)
                LibUsers.Add(Label, code, Nothing, Nothing)
                rs.MoveNext()
            End While
            rs.Close()
        End If

    End Sub
    ''' <summary>
    ''' Any error raised by the keyed lookup, such as an absent code, sends control to Not_Found. A
    ''' missing code therefore returns False and leaves ResultItem unchanged.
    ''' </summary>
    Private Function findUser(ByVal code As String, ByRef ResultItem As String) As Boolean

        On Error GoTo Not_Found
        ResultItem = LibUsers.Item(code)
        Return True

Not_Found:
        Return False
    End Function
    ''' <summary>
    ''' Fills LibCDs with cash-desk labels keyed by trimmed code, for the edited company only.
    ''' </summary>
    Private Sub LoadCD(Company As GBasic.GBString)
        Dim Label As String
        Dim sSQL As String
        Dim OK As Boolean
        Dim nbr As Integer
        Dim rs As GBasic.GMDBResultSet = Nothing
        Dim code As String

        sSQL = "SELECT Code,Label FROM CashDesk"
        sSQL = sSQL & " WHERE CompanyCode " & Company.VBtoSQLEgal

        OK = GDataGDGlobal_definst.GD.ExecuteQueryWithResult(sSQL, rs, nbr)
        If OK Then
            While Not rs.EOF
                Label = rs.rdoColumns("Label").Value
                code = Trim(rs.rdoColumns("Code").Value)
                LibCDs.Add(Label, code, Nothing, Nothing)
                rs.MoveNext()
            End While
            rs.Close()
        End If

    End Sub
    ''' <summary>
    ''' Same lookup rule as findUser, applied to LibCDs.
    ''' </summary>
    Private Function FindCD(ByRef code As String, ByRef ResultItem As String) As Boolean

        On Error GoTo Not_Found
        ResultItem = LibCDs.Item(code)
        Return True

Not_Found:
        Return False
    End Function
    ''' <summary>
    ''' Fills LibCDMs with cash-desk model labels keyed by trimmed code, for the edited company
    ''' only.
    ''' </summary>
    Private Sub LoadCDM(Company As GBasic.GBString)
        Dim Label As String
        Dim sSQL As String
        Dim OK As Boolean
        Dim nbr As Integer
        Dim rs As GBasic.GMDBResultSet = Nothing
        Dim code As String

        sSQL = "SELECT Code,Label FROM CashDeskModel"
        sSQL = sSQL & " WHERE CompanyCode " & Company.VBtoSQLEgal

        OK = GDataGDGlobal_definst.GD.ExecuteQueryWithResult(sSQL, rs, nbr)
        If OK Then
            While Not rs.EOF
                Label = rs.rdoColumns("Label").Value
                code = Trim(rs.rdoColumns("Code").Value)
                LibCDMs.Add(Label, code, Nothing, Nothing)
                rs.MoveNext()
            End While
            rs.Close()
        End If

    End Sub
    ''' <summary>
    ''' Same lookup rule as findUser, applied to LibCDMs.
    ''' </summary>
    Private Function FindCDM(ByRef code As String, ByRef ResultItem As String) As Boolean

        On Error GoTo Not_Found
        ResultItem = LibCDMs.Item(code)
        Return True

Not_Found:
        Return False
    End Function
    ''' <summary>
    ''' Fills LibCompanys with the names of all companies, with no company filter, keyed by trimmed
    ''' code.
    ''' </summary>
    Private Sub LoadCompany()
        Dim Label As String
        Dim sSQL As String
        Dim OK As Boolean
        Dim nbr As Integer
        Dim rs As GBasic.GMDBResultSet = Nothing
        Dim code As String

        sSQL = "SELECT Code,Name FROM Company"

        OK = GDataGDGlobal_definst.GD.ExecuteQueryWithResult(sSQL, rs, nbr)
        If OK Then
            While Not rs.EOF
                Label = rs.rdoColumns("Name").Value
                code = Trim(rs.rdoColumns("Code").Value)
                LibCompanys.Add(Label, code, Nothing, Nothing)
                rs.MoveNext()
            End While
            rs.Close()
        End If
    End Sub
    ''' <summary>
    ''' Same lookup rule as findUser, applied to LibCompanys; on False, Make falls back to message
    ''' 1/21.
    ''' </summary>
    Private Function findCompany(ByRef code As String, ByRef ResultItem As String) As Boolean

        On Error GoTo Not_Found
        ResultItem = LibCompanys.Item(code)
        Return True

Not_Found:
        Return False
    End Function

#End Region

    ' Labels in report
    Private Enum ELabel
        ''' <summary>
        ''' Message numbers looked up with MMessage.FindMessage in message group 21. Values 0 to 6
        ''' are the title and the per-level title labels that Edit appends by grouping position.
        ''' </summary>
        ELTitle = 0
        ELTitleCashDesk = 1
        ELTitleCashDeskModel = 2
        ELTitleUser = 3
        ELTitleDate = 4
        ELTitleCompany = 5
        ELTitleCardNumber = 6

        ''' <summary>
        ''' Values from 10 upward are header and column captions, used by Header and Edit.
        ''' </summary>
        ELGeneral = 10
        ELCompany = 11
        ELBeginDate = 12
        ELEndDate = 13
        ELHCompany = 14
        ELTotal = 15
        ELQuantityS = 16
        ELSend = 17
        ELQuantityR = 18
        ELReceive = 19
        ElSolde = 20
        'for other value
        ELOtherCompany = 21
    End Enum

End Class
