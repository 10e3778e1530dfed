' Produces a VAT book report by filling a temporary table and then printing it through GRI.CR.
' Make runs one aggregated SQL query over sale operations joined to cash states. It filters each
' grouped row by label, customer, sale period and ticket attributes, then writes it as a GRVATBook
' record. FillData works out the code and label of each grouping column from the class-level
' collections that Make loads, so it only gives sensible results inside a Make run. Header calls
' GRI.CR.Reset and fills the header formulas, and Edit sets title, formulas, graph and report file
' and sets Action, so Header must run before Edit.
Option Strict Off
Option Explicit On

Imports GData
Imports GBasic
Imports GUI
Imports GDevice
Imports System.Windows.Forms
Imports GSale
Imports GBCard


''' <summary>
''' Holds the label collections that Make loads and FillData reads, so one instance serves one
''' report run at a time.
''' </summary>
Public Class GReportVATBook

    ''' <summary>
    ''' Indexes into message group 31 used by Edit and Header for titles, column headings and header
    ''' filter captions; values must stay in step with the message table entries they select.
    ''' </summary>
    Private Enum Label
        ''' <summary>
        ''' Title used when the first grouping criterion is time; the other LTitle* members give the
        ''' first-group title for each criterion.
        ''' </summary>
        LTitle = 0
        LTicket = 1
        LLabel = 2
        LHTAmount = 3
        LAmount = 4
        LTotal = 5
        LGeneral = 6
        LTaxAmount = 7
        LRate = 8
        LCompany = 9

        LTitleProd = 10
        LTitleCust = 11
        LTitleProdCust = 12
        LTitleTicket = 13

        ''' <summary>
        ''' Captions shown in the header for the date range; the ELH* members label the filter lines
        ''' that Header adds.
        ''' </summary>
        ELBeginDate = 14
        ELEndDate = 15
        ELHTicket = 16
        ELHCompany = 17
        ELHAccGrp = 18
        ELHUser = 19
        ELHCashDesk = 20
        ELHCashDeskModel = 21
        ELHtype = 22

        LTitleTicketType = 23
        LTitleTicketAcc = 24
        LTitleDate = 25
        LTitlePriceGroup = 26
        LTitleUser = 27
        LTitleCashDeskModel = 28

        ''' <summary>
        ''' Members ending in 2 are appended after a space to the title for the second and third
        ''' grouping criteria.
        ''' </summary>
        LTitle2 = 29
        LTitleProd2 = 30
        LTitleCust2 = 31
        LTitleProdCust2 = 32
        LTitleTicket2 = 33

        LTitleTicketType2 = 34
        LTitleTicketAcc2 = 35
        LTitleDate2 = 36
        LTitlePriceGroup2 = 37
        LTitleUser2 = 38
        LTitleCashDeskModel2 = 39
        ''' <summary>
        ''' Suffix appended to the generated title when Detail is set.
        ''' </summary>
        LTitleDetail = 40

        LTitleCashDesk2 = 41
        LTitleContractcustomer2 = 42

        LTitleCashDesk = 43
        LTitleContractcustomer = 44

        ELHPG = 45
        ELHCC = 46
        ELOpeType = 47
        LTitleVATRate = 48
        ELHVAT = 49
        ''' <summary>
        ''' Replaces the begin-date caption in the header when a calendar code drives the period
        ''' selection.
        ''' </summary>
        ECalendar = 50
        ''' <summary>
        ''' Whole title used when DetailGroup is off, in place of the per-criterion titles.
        ''' </summary>
        ELTitleSimple = 51
        ''' <summary>
        ''' Caption placed in the graph text when Edit is asked for a chart.
        ''' </summary>
        EYLabelGraph = 52


        LTitleContractCustomerType = 53
        LTitleContract = 54
        LTitleContractType = 55
        LTitleContractCustomerType2 = 56
        LTitleContract2 = 57
        LTitleContractType2 = 58
        ELHTCC = 59
        ELHTC = 60
        ELHC = 61
        ELHStats = 62
        LTitleStats = 63
        LTitleStats2 = 64

        ELHUnit = 65
        ELHProductType = 66
        ELHCustomerType = 67
        ELHValidity = 68
        LTitleVATRate2 = 69

        ELTitleShift = 70
        ELTitleShift2 = 71
        ELHShift = 72

    End Enum


    ''' <summary>
    ''' Column widths passed to GB.Tabul to pad the header captions before their colon; TABUC is
    ''' used for almost every header line and TABUP for the end-date line.
    ''' </summary>
    Private Const TABU As Short = 25
    Private Const TABUP As Short = 8
    Private Const TABUC As Short = 15


    ''' <summary>
    ''' Label collections for the first, second and third grouping criteria, filled by MakeColLabel
    ''' and passed to FillData, which looks them up with a "company-code" key and writes the label
    ''' into the VAT book column Col2, Col4 or Col6.
    ''' </summary>
    Dim Col2 As New GBasic.GCollectionGBString
    Dim Col4 As New GBasic.GCollectionGBString
    Dim Col6 As New GBasic.GCollectionGBString


    ''' <summary>
    ''' Group labels keyed by ticket company, ticket code and minimum unit concatenated with no
    ''' separator, loaded by MakeGroupLabel only when a grouping criterion asks for ticket type,
    ''' accounting group or stat group.
    ''' </summary>
    Dim TicketTypes As New GBasic.GCollectionGBString
    Dim TicketAccs As New GBasic.GCollectionGBString
    Dim TicketStats As New GBasic.GCollectionGBString
    ''' <summary>
    ''' Contract customers loaded by MakeContractCustomer; Make uses them to drop rows whose
    ''' contract customer was not loaded, and FillData reads customer type, contract and contract
    ''' type from them.
    ''' </summary>
    Dim Clients As New GCollectionGCustomer



    ''' <summary>
    ''' Returns True when the temporary table was rebuilt; returns False at once if calendar
    ''' periods, clearing the table, the query or MakeTS fail, and also when an AddNew fails, which
    ''' stops the row loop at that row.
    ''' </summary>
    Public Function Make(ByRef Company As GBString, ByRef Stats As GCollectionGCriteria, ByRef shifts As GCollectionGCriteria, ByRef Users As GCollectionGCriteria, ByRef CDMs As GCollectionGCriteria, ByRef CDs As GCollectionGCriteria, ByRef Tickets As GCollectionGCriteria, ByRef Units As GCollectionGCriteria, ByRef ProductTypes As GCollectionGCriteria, ByRef CustomerTypes As GCollectionGCriteria, ByRef Validities As GCollectionGCriteria, ByRef Types As GCollectionGCriteria, ByRef Accs As GCollectionGCriteria, ByRef PGs As GCollectionGCriteria, ByRef CCs As GCollectionGCriteria, ByRef TCCs As GCollectionGCriteria, ByRef TCs As GCollectionGCriteria, ByRef Cs As GCollectionGCriteria, ByRef VATs As GCollectionGCriteria, ByRef OperationTypes As GCollectionGCriteria, ByRef DateDeb As GBDate, ByRef DateEnd As GBDate, ByRef CalendarCode As GBString, ByRef grp1 As ESaleBookGrpCriteria, ByRef grp2 As ESaleBookGrpCriteria, ByRef grp3 As ESaleBookGrpCriteria, ByRef Detail As Boolean, ByRef DetailGroup As Boolean, ByVal StatusBar As GUI.GStatusBar) As Boolean

        Dim myResult As GMDBResultSet = Nothing

        Dim MyVATBook As New GRVATBook

        Dim MyClient As GCustomer


        Dim MyQuery As String
        Dim calendarPeriods As String = String.Empty

        Dim Success As Boolean

        Dim labelCol As New GBasic.GBString
        Dim valueCol As New GBasic.GBString
        Dim LabelList As New GBasic.GCollectionGBString

        Dim ContractLimitation, CustomerTypeLimitation, AccountLimitation, StatLimitation As Boolean
        Dim PeriodFilter As New GBasic.GBString
        Dim FilterOnCustomer As Boolean

        Dim period As New GData.GPeriod
        Dim dateValue As New GBDate

        Dim salePeriod As Boolean

        Dim count As Integer

        ' Number of grouping criteria in use; grp2 is only honoured when it is at least 2 and grp3
        ' when it is at least 3, in the query as well as in the columns.
        Dim NbGrp As Integer = GGlobal.GiveNbGrp(grp1, grp2, grp3)

        ' Without a calendar code every row counts as inside a sale period; only FindSalePeriod
        ' can set this to False.
        salePeriod = True
        Success = True
        PeriodFilter.Value = String.Empty
        ' A fresh collection so customers loaded by an earlier run cannot satisfy the customer
        ' filter of this one.
        Clients = New GCollectionGCustomer

        '----------------------------
        ' affiche message d'attente
        StatusBar.State(1, MMessage.FindMessage(0, 0) & "...")

        'on fait la table des périodes de ventes concernées
        If Not CalendarCode Is Nothing Then
            ' MakeTMPPeriods returns the period condition in calendarPeriods; it is appended to
            ' the WHERE clause in place of the DateDeb to DateEnd range.
            Success = MakeTMPPeriods(Company, CalendarCode, calendarPeriods)
            If Not Success Then Exit Function
        End If
        '------------------------
        ' delete tmp table
        '-------------------------
        Success = MRSaleBook.DeleteAllGRVATBook(True)
        ' Empties the temporary table first so rows from a previous report are not mixed with this
        ' run's rows.
        If Not Success Then Exit Function

        ' Each flag is True when any of the three grouping criteria needs contract customer data;
        ' together with the customer criteria they decide whether Clients is loaded and whether
        ' rows are checked against it.
        ContractLimitation = (grp1 = ESaleBookGrpCriteria.ESBGCContractCustomer) Or (grp2 = ESaleBookGrpCriteria.ESBGCContractCustomer) Or (grp3 = ESaleBookGrpCriteria.ESBGCContractCustomer)

        CustomerTypeLimitation = (grp1 = ESaleBookGrpCriteria.ESBGCContractCustomerType) Or (grp2 = ESaleBookGrpCriteria.ESBGCContractCustomerType) Or (grp3 = ESaleBookGrpCriteria.ESBGCContractCustomerType)
        AccountLimitation = (grp1 = ESaleBookGrpCriteria.ESBGCContract) Or (grp2 = ESaleBookGrpCriteria.ESBGCContract) Or (grp3 = ESaleBookGrpCriteria.ESBGCContract)
        StatLimitation = (grp1 = ESaleBookGrpCriteria.ESBGCContractType) Or (grp2 = ESaleBookGrpCriteria.ESBGCContractType) Or (grp3 = ESaleBookGrpCriteria.ESBGCContractType)


        '-------------------------
        ' build the select query
        '-------------------------
        MyQuery = "SELECT S.TicketCompanyCode,S.TicketCode,S.TicketMinUnit,S.TicketUsage"
        ' Group total including the Difference column, e.g. Amount 100 and Difference 2 give
        ' SAmount 102; with TaxAmount 17 the row later gets HTAmount 85 and Amount 102.
        MyQuery = MyQuery & ", Sum(S.Amount+ S.Difference) AS SAmount"
        MyQuery = MyQuery & ", Sum(S.TaxAmount) AS TaxAmount"
        MyQuery = MyQuery & ", S.ContractCustomerCode"

        ' AccountingDate is selected under exactly the same condition that adds it to GROUP BY
        ' below; the two conditions must change together, since SQL rejects a selected column that
        ' is neither aggregated nor grouped.
        If Not CalendarCode Is Nothing Or grp1 = ESaleBookGrpCriteria.ESBGCDate Or grp2 = ESaleBookGrpCriteria.ESBGCDate Or grp3 = ESaleBookGrpCriteria.ESBGCDate Then
            MyQuery = MyQuery & ", CS.AccountingDate as AccountingDate"
        End If


        ' aknowledge grouping criteria
        Select Case grp1
            ' Builds the shift key as trimmed text of accounting date, then a space, then cash
            ' desk, model, user and position number joined by dashes, e.g. "<date> CD1-M2-U3-4";
            ' FillData reads it back through the Shift alias.
            Case ESaleBookGrpCriteria.ESBGCShift
                MyQuery = MyQuery & "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate"))
                MyQuery = MyQuery & "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode")
                MyQuery = MyQuery & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode")
                MyQuery = MyQuery & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode")
                MyQuery = MyQuery & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber"))
                MyQuery = MyQuery & " AS [Shift]"
            Case ESaleBookGrpCriteria.ESBGCPriceGroup
                MyQuery = MyQuery & ", S.PriceGroupCode"
            Case ESaleBookGrpCriteria.ESBGCUser
                MyQuery = MyQuery & ", CS.UserCode"
            Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                MyQuery = MyQuery & ", CS.CashDeskModelCode"
            Case ESaleBookGrpCriteria.ESBGCCashdesk
                MyQuery = MyQuery & ", CS.CashDeskCode"
            Case ESaleBookGrpCriteria.ESBGCVATRate
                MyQuery = MyQuery & ", S.RateTax"
            ' The date criterion adds nothing here because AccountingDate is already selected
            ' above; criteria such as ticket, product or customer type add no column either, since
            ' FillData takes them from the ticket.
            Case ESaleBookGrpCriteria.ESBGCDate

        End Select


        ' Same column choices for the second criterion; if two criteria select the same column it
        ' appears twice in the list.
        If NbGrp >= 2 Then
            ' aknowledge grouping criteria
            Select Case grp2
                Case ESaleBookGrpCriteria.ESBGCShift
                    MyQuery = MyQuery & "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate"))
                    MyQuery = MyQuery & "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode")
                    MyQuery = MyQuery & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode")
                    MyQuery = MyQuery & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode")
                    MyQuery = MyQuery & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber"))
                    MyQuery = MyQuery & " AS [Shift]"
                Case ESaleBookGrpCriteria.ESBGCPriceGroup
                    MyQuery = MyQuery & ", S.PriceGroupCode"
                Case ESaleBookGrpCriteria.ESBGCUser
                    MyQuery = MyQuery & ", CS.UserCode"
                Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                    MyQuery = MyQuery & ", CS.CashDeskModelCode"
                Case ESaleBookGrpCriteria.ESBGCCashdesk
                    MyQuery = MyQuery & ", CS.CashDeskCode"
                Case ESaleBookGrpCriteria.ESBGCVATRate
                    MyQuery = MyQuery & ", S.RateTax"
                Case ESaleBookGrpCriteria.ESBGCDate

            End Select
        End If

        ' Same column choices for the third criterion.
        If NbGrp >= 3 Then
            ' aknowledge grouping criteria
            Select Case grp3
                Case ESaleBookGrpCriteria.ESBGCShift
                    MyQuery = MyQuery & "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate"))
                    MyQuery = MyQuery & "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode")
                    MyQuery = MyQuery & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode")
                    MyQuery = MyQuery & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode")
                    MyQuery = MyQuery & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber"))
                    MyQuery = MyQuery & " AS [Shift]"
                Case ESaleBookGrpCriteria.ESBGCPriceGroup
                    MyQuery = MyQuery & ", S.PriceGroupCode"
                Case ESaleBookGrpCriteria.ESBGCUser
                    MyQuery = MyQuery & ", CS.UserCode"
                Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                    MyQuery = MyQuery & ", CS.CashDeskModelCode"
                Case ESaleBookGrpCriteria.ESBGCCashdesk
                    MyQuery = MyQuery & ", CS.CashDeskCode"
                Case ESaleBookGrpCriteria.ESBGCVATRate
                    MyQuery = MyQuery & ", S.RateTax"
                Case ESaleBookGrpCriteria.ESBGCDate

            End Select
        End If


        ' Old-style join: the tables are listed here and joined by the conditions in the WHERE
        ' clause.
        MyQuery = MyQuery & " FROM SaleOperation AS S, CashState as CS"


        ' Cash state and sale operation must belong to the same company as well as share the
        ' internal reference below.
        MyQuery = MyQuery & " WHERE CS.CompanyCode=S.CompanyCode"

        ' Operations without a tax amount are left out, so every row that is read has a TaxAmount
        ' value for the subtraction done later.
        MyQuery = MyQuery & " AND S.TaxAmount IS NOT NULL"
        'jointure SaleOperation/CashState
        MyQuery = MyQuery & " AND CS.InternalRef=S.CashState_InternalRef "
        ' Restricts the sale operations to the ticket company given in Company, using the
        ' comparison text built by VBtoSQLEgal.
        MyQuery = MyQuery & " AND S.TicketCompanyCode " & Company.VBtoSQLEgal()

        'Limitation sur la Date
        If CalendarCode Is Nothing Then
            ' Both ends of the date range are inclusive.
            MyQuery = MyQuery & " AND CS.AccountingDate >= " & DateDeb.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
            MyQuery = MyQuery & " AND CS.AccountingDate <= " & DateEnd.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
        Else
            ' Calendar mode: the period condition built by MakeTMPPeriods takes the place of the
            ' two date bounds.
            MyQuery = MyQuery & calendarPeriods
        End If


        ' The shift filter compares the shift criteria with the same concatenated expression used
        ' for the Shift column, so criteria values must be written in that key format.
        MyQuery = MyQuery & GGlobal.MakeLimit(shifts, GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate")) & _
                                              "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode") & _
                                              "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode") & _
                                              "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode") & _
                                              "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber"))) ' shifts
        ' Each MakeLimit call appends a condition for one criteria collection on the given column.
        MyQuery = MyQuery & GGlobal.MakeLimit(Users, "CS.UserCode") ' users
        MyQuery = MyQuery & GGlobal.MakeLimit(CDs, "CS.CashDeskCode") 'cashdesk
        MyQuery = MyQuery & GGlobal.MakeLimit(CDMs, "CS.CashDeskModelCode") 'cashdesk model
        MyQuery = MyQuery & GGlobal.MakeLimit(PGs, "S.PriceGroupCode") 'pricegroups
        ' VAT rates are numeric, so they go through MakeNumLimits instead of the text limit.
        MyQuery = MyQuery & GGlobal.MakeNumLimits(VATs, "S.RateTax") 'VATs

        ' ticket units
        MyQuery = MyQuery & GGlobal.MakeTicketLimit(Tickets)


        ' Contract customer criteria are applied in SQL here and again through Clients in the row
        ' loop.
        MyQuery = MyQuery & GGlobal.MakeCCLimit(CCs, "S.ContractCustomerCode")

        ' Operation type criteria restrict the transaction code.
        MyQuery = MyQuery & GGlobal.MakeOperationTypeLimit(OperationTypes, "S.TransactionCode")


        ' Base grouping: one result row per ticket company, ticket, minimum unit, usage and
        ' contract customer, further split by the criterion columns added below.
        MyQuery = MyQuery & " GROUP BY TicketCompanyCode,S.TicketCode,S.TicketMinUnit,"
        MyQuery = MyQuery & "S.TicketUsage, S.ContractCustomerCode"


        ' Must match the condition used when AccountingDate was added to the SELECT list.
        If Not CalendarCode Is Nothing Or grp1 = ESaleBookGrpCriteria.ESBGCDate Or grp2 = ESaleBookGrpCriteria.ESBGCDate Or grp3 = ESaleBookGrpCriteria.ESBGCDate Then
            MyQuery = MyQuery & ", CS.AccountingDate"
        End If

        ' aknowledge grouping criteria
        Select Case grp1
            ' Shift key expression repeated without alias; it must stay identical to the selected
            ' expression or the database will reject the query.
            Case ESaleBookGrpCriteria.ESBGCShift
                MyQuery = MyQuery & "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate"))
                MyQuery = MyQuery & "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode")
                MyQuery = MyQuery & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode")
                MyQuery = MyQuery & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode")
                MyQuery = MyQuery & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber"))

            Case ESaleBookGrpCriteria.ESBGCPriceGroup
                MyQuery = MyQuery & ", S.PriceGroupCode"
            Case ESaleBookGrpCriteria.ESBGCUser
                MyQuery = MyQuery & ", CS.UserCode"
            Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                MyQuery = MyQuery & ", CS.CashDeskModelCode"
            Case ESaleBookGrpCriteria.ESBGCCashdesk
                MyQuery = MyQuery & ", CS.CashDeskCode"
            Case ESaleBookGrpCriteria.ESBGCVATRate
                MyQuery = MyQuery & ", S.RateTax"
            ' Date grouping is covered by the AccountingDate term added above.
            Case ESaleBookGrpCriteria.ESBGCDate

        End Select

        ' Second criterion's GROUP BY columns, mirroring its SELECT columns.
        If NbGrp >= 2 Then
            ' aknowledge grouping criteria
            Select Case grp2
                Case ESaleBookGrpCriteria.ESBGCShift
                    MyQuery = MyQuery & "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate"))
                    MyQuery = MyQuery & "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode")
                    MyQuery = MyQuery & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode")
                    MyQuery = MyQuery & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode")
                    MyQuery = MyQuery & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber"))
                Case ESaleBookGrpCriteria.ESBGCPriceGroup
                    MyQuery = MyQuery & ", S.PriceGroupCode"
                Case ESaleBookGrpCriteria.ESBGCUser
                    MyQuery = MyQuery & ", CS.UserCode"
                Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                    MyQuery = MyQuery & ", CS.CashDeskModelCode"
                Case ESaleBookGrpCriteria.ESBGCCashdesk
                    MyQuery = MyQuery & ", CS.CashDeskCode"
                Case ESaleBookGrpCriteria.ESBGCVATRate
                    MyQuery = MyQuery & ", S.RateTax"
                Case ESaleBookGrpCriteria.ESBGCDate

            End Select

        End If

        ' Third criterion's GROUP BY columns, mirroring its SELECT columns.
        If NbGrp >= 3 Then
            ' aknowledge grouping criteria
            Select Case grp3
                Case ESaleBookGrpCriteria.ESBGCShift
                    MyQuery = MyQuery & "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate"))
                    MyQuery = MyQuery & "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode")
                    MyQuery = MyQuery & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode")
                    MyQuery = MyQuery & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode")
                    MyQuery = MyQuery & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber"))
                Case ESaleBookGrpCriteria.ESBGCPriceGroup
                    MyQuery = MyQuery & ", S.PriceGroupCode"
                Case ESaleBookGrpCriteria.ESBGCUser
                    MyQuery = MyQuery & ", CS.UserCode"
                Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                    MyQuery = MyQuery & ", CS.CashDeskModelCode"
                Case ESaleBookGrpCriteria.ESBGCCashdesk
                    MyQuery = MyQuery & ", CS.CashDeskCode"
                Case ESaleBookGrpCriteria.ESBGCVATRate
                    MyQuery = MyQuery & ", S.RateTax"
                Case ESaleBookGrpCriteria.ESBGCDate

            End Select

        End If


        '-------------------
        ' run select query
        '---------------------
        Success = GAccountGAGlobal_definst.GA.ExecuteQueryWithResultNoNbr(MyQuery, myResult)


        ' quit processing if could not get records
        If Not Success Then Exit Function


        ' MakeTS fills LabelList with ticket labels keyed by company, code and minimum unit; a row
        ' whose key gives no label or an empty one is dropped in the loop, so the ticket criteria
        ' also act through this list.
        Success = MakeTS(Company, Stats, Accs, Types, Tickets, LabelList)
        If Not Success Then Exit Function

        ' build first grouping criteria label collection
        Success = MakeColLabel(Col2, Company, grp1)

        ' Success is reassigned by each label build from here to the customer load, and the row
        ' loop runs only if the last of these assignments succeeded.
        If NbGrp >= 2 Then
            Success = MakeColLabel(Col4, Company, grp2)
        End If

        If NbGrp >= 3 Then
            Success = MakeColLabel(Col6, Company, grp3)
        End If

        ' Group labels are only loaded for criteria that are actually used; the group type code
        ' comes from GD.GetGroupTypeCode.
        If (grp1 = ESaleBookGrpCriteria.ESBGCTicketType) Or (grp2 = ESaleBookGrpCriteria.ESBGCTicketType) Or (grp3 = ESaleBookGrpCriteria.ESBGCTicketType) Then
            Success = MakeGroupLabel(Company, Types, TicketTypes, GDataGDGlobal_definst.GD.GetGroupTypeCode(3))
        End If

        If (grp1 = ESaleBookGrpCriteria.ESBGCTicketacc) Or (grp2 = ESaleBookGrpCriteria.ESBGCTicketacc) Or (grp3 = ESaleBookGrpCriteria.ESBGCTicketacc) Then
            Success = MakeGroupLabel(Company, Accs, TicketAccs, GDataGDGlobal_definst.GD.GetGroupTypeCode(0))
        End If

        If (grp1 = ESaleBookGrpCriteria.ESBGCStatGroup) Or (grp2 = ESaleBookGrpCriteria.ESBGCStatGroup) Or (grp3 = ESaleBookGrpCriteria.ESBGCStatGroup) Then
            Success = MakeGroupLabel(Company, Stats, TicketStats, GDataGDGlobal_definst.GD.GetGroupTypeCode(2))
        End If


        'Remplissage de la collection Clients necessaire pour les vérification de Critères de contrats clients
        If ContractLimitation Or CustomerTypeLimitation Or AccountLimitation Or StatLimitation Or (Not CCs Is Nothing) Or (Not TCCs Is Nothing) Or (Not TCs Is Nothing) Or (Not Cs Is Nothing) Then
            ' Loads the customers the customer criteria allow, so a row whose contract customer is
            ' missing from Clients is treated as filtered out.
            Success = MakeContractCustomer(Company, Clients, TCCs, TCs, Cs, CCs) 'on charge tout les clients concernés par la comptabilité questionnée
        End If

        'Filter product Types
        Dim ProductTypeCodes As System.Collections.Generic.List(Of String) = Nothing
        Dim ProductTypeLabels As System.Collections.Generic.List(Of String) = Nothing
        ' Criteria are split into code and label lists once, before the loop, and
        ' ValidateValueInFilter checks each ticket against them.
        GetCodesInCriterion(ProductTypes, ProductTypeCodes, ProductTypeLabels)

        'Filter customer Types
        Dim CustomerTypeCodes As System.Collections.Generic.List(Of String) = Nothing
        Dim CustomerTypeLabels As System.Collections.Generic.List(Of String) = Nothing
        ' Customer type lists, checked only when the product type test has passed.
        GetCodesInCriterion(CustomerTypes, CustomerTypeCodes, CustomerTypeLabels)

        'Filter units
        Dim UnitTypeCodes As System.Collections.Generic.List(Of String) = Nothing
        Dim UnitTypeLabels As System.Collections.Generic.List(Of String) = Nothing
        ' Unit lists, checked against the ticket's unit code in upper case.
        GetCodesInCriterion(Units, UnitTypeCodes, UnitTypeLabels)

        Dim ValidityUnitCodes As System.Collections.Generic.List(Of String) = Nothing
        Dim ValidityUnitLabels As System.Collections.Generic.List(Of String) = Nothing
        ' Validity lists are compared with the unit code followed by the usage with no padding,
        ' e.g. unit "U1" and usage 3 give "U13".
        GetCodesInCriterion(Validities, ValidityUnitCodes, ValidityUnitLabels)


        '---------------------------------
        ' run thru result set to fill data
        '---------------------------------


        If Success Then
            ' An empty result set skips the loop and leaves Success as the label builds set it.
            If Not myResult.EOF Then
                ' The loop ends at the end of the data or at the first failed AddNew, since
                ' MoveNext is only called after success.
                Do Until myResult.EOF Or Not Success

                    ' Lookup key is the three trimmed values concatenated with no separator, e.g.
                    ' "C1", "T10" and "1" give "C1T101", matching the keys MakeTS stores.
                    MyVATBook.Label = LabelList.FindItem(GGlobal.TrimObj(myResult.rdoColumns("TicketCompanyCode").Value) & _
                                                          GGlobal.TrimObj(myResult.rdoColumns("TicketCode").Value) & _
                                                          GGlobal.TrimObj(myResult.rdoColumns("TicketMinUnit").Value))

                    ' Rows with no contract customer, or runs with no customer grouping or
                    ' criteria, pass the customer check.
                    FilterOnCustomer = True
                    If Not IsDBNull(myResult.rdoColumns("ContractCustomerCode").Value) Then
                        If ContractLimitation Or CustomerTypeLimitation Or AccountLimitation Or StatLimitation Or (Not CCs Is Nothing) Or (Not TCCs Is Nothing) Or (Not TCs Is Nothing) Or (Not Cs Is Nothing) Then
                            ' The customer must be one MakeContractCustomer loaded; otherwise the
                            ' row is skipped, which also guarantees FillData finds the customer
                            ' for contract groupings.
                            MyClient = Clients.FindItem(TrimObj(myResult.rdoColumns("ContractCustomerCode").Value))
                            FilterOnCustomer = Not (MyClient Is Nothing)
                        End If
                    End If



                    ' A row is kept only if it has a non-empty ticket label, passes the customer
                    ' check and has a non-zero SAmount; rows totalling exactly zero are not
                    ' written.
                    If (Not IsNothing(MyVATBook.Label) AndAlso Not (MyVATBook.Label.Value = String.Empty)) And FilterOnCustomer And Not CDbl(myResult.rdoColumns("SAmount").Value) = 0 Then
                        ' In calendar mode FindSalePeriod decides from the accounting date whether
                        ' the row is kept and fills period; without a calendar, period stays the
                        ' untouched GPeriod created above.
                        If Not CalendarCode Is Nothing Then
                            dateValue.Value = myResult.rdoColumns("AccountingDate").Value
                            salePeriod = FindSalePeriod(dateValue, period)
                        End If

                        If salePeriod Then

                            ' Loads the ticket definition for the row so its product type,
                            ' customer type, unit and label can be checked and used for grouping.
                            Dim ticket As GData.GTicket = GDataProxy.GetTicket(New GBString(TrimObj(myResult.rdoColumns("TicketCompanyCode").Value)), New GBString(TrimObj(myResult.rdoColumns("TicketCode").Value)), CType(TrimObj(myResult.rdoColumns("TicketMinUnit").Value), Short))
                            ' Usage is read as text, trimmed and converted, and is reused both in
                            ' the validity key and in the ticket column.
                            Dim TicketUsage As Integer = CInt(Trim(CStr((myResult.rdoColumns("TicketUsage").Value))))

                            ' Filters run in order product type, customer type, unit, validity;
                            ' each later test runs only while the earlier ones matched, and all
                            ' values are upper-cased before comparison.
                            Dim MatchFiltercondition As Boolean = ValidateValueInFilter(ticket.ProductType_Code.Value.ToUpper(), ProductTypeCodes, ProductTypeLabels)

                            If MatchFiltercondition Then
                                MatchFiltercondition = ValidateValueInFilter(ticket.CustomerType_Code.Value.ToUpper(), CustomerTypeCodes, CustomerTypeLabels)
                            End If
                            If MatchFiltercondition Then
                                MatchFiltercondition = ValidateValueInFilter(ticket.Unit_Code.Value.ToUpper(), UnitTypeCodes, UnitTypeLabels)
                            End If

                            If MatchFiltercondition Then
                                MatchFiltercondition = ValidateValueInFilter(ticket.Unit_Code.Value.ToUpper() & TicketUsage.ToString(), ValidityUnitCodes, ValidityUnitLabels)
                            End If

                            If MatchFiltercondition Then
                                ' Period fields come from the calendar period found for the row.
                                MyVATBook.PeriodStartDate.Value = period.StartDate.Value
                                MyVATBook.PeriodEndDate.Value = period.EndDate.Value
                                MyVATBook.PeriodLabel.Value = period.PeriodType_Code.Value
                                ' The stored ticket text is the code plus usage padded to two
                                ' digits, e.g. "T10" with usage 3 gives "T1003" and usage 12 gives
                                ' "T1012".
                                MyVATBook.CompanyCode.SQLToVB(myResult.rdoColumns("TicketCompanyCode").Value)
                                MyVATBook.Ticket.Value = ticket.Code.Value & TicketUsage.ToString("00")
                                MyVATBook.TaxAmount.Value = myResult.rdoColumns("TaxAmount").Value
                                ' Amount before tax is derived as SAmount minus TaxAmount, e.g.
                                ' 102 - 17 = 85.
                                MyVATBook.HTAmount.Value = myResult.rdoColumns("SAmount").Value - myResult.rdoColumns("TaxAmount").Value
                                MyVATBook.Amount.Value = myResult.rdoColumns("SAmount").Value

                                ' Group columns are only written when DetailGroup is set; unused
                                ' second and third levels are blanked so values of a previous row
                                ' do not remain in the reused MyVATBook.
                                If DetailGroup Then
                                    FillData(grp1, Detail, myResult, ticket, TicketUsage, Col2, MyVATBook.Col1, MyVATBook.Col2)
                                    If NbGrp >= 2 Then
                                        FillData(grp2, Detail, myResult, ticket, TicketUsage, Col4, MyVATBook.Col3, MyVATBook.Col4)
                                    Else
                                        MyVATBook.Col3.Value = String.Empty
                                        MyVATBook.Col4.Value = String.Empty
                                    End If
                                    If NbGrp >= 3 Then
                                        FillData(grp3, Detail, myResult, ticket, TicketUsage, Col6, MyVATBook.Col5, MyVATBook.Col6)
                                    Else
                                        MyVATBook.Col5.Value = String.Empty
                                        MyVATBook.Col6.Value = String.Empty
                                    End If
                                End If


                                ' The same GRVATBook instance is filled and added for every kept
                                ' row, so every field it needs must be assigned before this call.
                                Success = MyVATBook.AddNew(True)

                                If Success Then
                                    ' count only grows for written rows; the status bar is updated
                                    ' at 50, 100, 150 and so on.
                                    count += 1
                                    ' update message every 50 products records in tmp table

                                    If count Mod 50 = 0 Then StatusBar.State(1, MMessage.FindMessage(0, 1) & " (" & count & ")")

                                End If

                            End If
                        End If

                    End If
                    ' Advancing only on success leaves the cursor on the failing row and ends the
                    ' loop through the Not Success test.
                    If Success Then myResult.MoveNext()

                Loop
            End If
        End If

        ' Returns the result of the last step performed, True when every written row was added.
        Make = Success

    End Function

    ''' <summary>
    ''' Sets colCode to the group value and colLabel to its display text for one grouping criterion;
    ''' code is the lookup key into LabelList, usually "company-value", and the second Select picks
    ''' where the label comes from.
    ''' </summary>
    Private Sub FillData(ByVal grp As ESaleBookGrpCriteria, ByVal detail As Boolean, ByVal myResult As GMDBResultSet, ByVal ticket As GData.GTicket, ByVal TicketUsage As Integer, ByVal LabelList As GBasic.GCollectionGBString, ByRef colCode As GBasic.GBString, ByRef colLabel As GBasic.GBString)
        Dim code As New GBString

        ' Ticket-based criteria read the ticket; query-based ones read the column selected for
        ' them in Make, so a criterion used here must have its column selected there.
        Select Case grp
            Case ESaleBookGrpCriteria.ESBGCStatGroup
                ' Stat, type and accounting group codes come from the group collections, keyed
                ' like LabelList in Make: company, code and minimum unit with no separator.
                colCode.Value = FindLabel(TicketStats, ticket.CompanyCode.Value & ticket.Code.Value & CStr(ticket.MinUnit))
                code.Value = ticket.CompanyCode.Value & "-" & colCode.Value

            Case ESaleBookGrpCriteria.ESBGCTicketType
                colCode.Value = FindLabel(TicketTypes, ticket.CompanyCode.Value & ticket.Code.Value & CStr(ticket.MinUnit))
                code.Value = ticket.CompanyCode.Value & "-" & colCode.Value

            Case ESaleBookGrpCriteria.ESBGCTicketacc
                colCode.Value = FindLabel(TicketAccs, ticket.CompanyCode.Value & ticket.Code.Value & CStr(ticket.MinUnit))
                code.Value = ticket.CompanyCode.Value & "-" & colCode.Value

            ' Time groups use the unit code plus two-digit usage, e.g. "U1" and 3 give "U103"; no
            ' key is built because the label comes from FindBestValidityLabel.
            Case ESaleBookGrpCriteria.ESBGCTime
                colCode.Value = ticket.Unit_Code.Value & TicketUsage.ToString("00")

            Case ESaleBookGrpCriteria.ESbGCProduct
                ' Product and customer type keys use the type's own company code, not the
                ' ticket's.
                colCode.Value = ticket.ProductType_Code.Value
                code.Value = ticket.ProductType_CompanyCode.Value & "-" & ticket.ProductType_Code.Value

            Case ESaleBookGrpCriteria.ESBGCCustomer
                colCode.Value = ticket.CustomerType_Code.Value
                code.Value = ticket.CustomerType_CompanyCode.Value & "-" & ticket.CustomerType_Code.Value

            Case ESaleBookGrpCriteria.ESBGCProductCustomer
                ' The column code joins product and customer type with no separator, while the
                ' lookup key separates them with dashes.
                colCode.Value = ticket.ProductType_Code.Value & ticket.CustomerType_Code.Value
                code.Value = ticket.CompanyCode.Value & "-" & ticket.ProductType_Code.Value & "-" & ticket.CustomerType_Code.Value

            Case ESaleBookGrpCriteria.ESBGCTicket
                ' The ticket column uses the same code-plus-usage form as the VAT book Ticket
                ' field; its label is the ticket label unless detail is set.
                colCode.Value = ticket.Code.Value & TicketUsage.ToString("00")
                code.Value = String.Empty

            Case ESaleBookGrpCriteria.ESBGCDate
                ' The date label is set here, so the second Select leaves it alone; colCode gets
                ' the DateFormatStringRevDB form of the same date.
                Dim dateValue As New GBDate(CDate((myResult.rdoColumns("AccountingDate").Value)))
                colLabel.Value = dateValue.DateFormatString()
                colCode.Value = dateValue.DateFormatStringRevDB()

            Case ESaleBookGrpCriteria.ESBGCPriceGroup
                colCode.SQLToVB(myResult.rdoColumns("PriceGroupCode").Value)
                code.Value = ticket.CompanyCode.Value & "-" & colCode.Value

            Case ESaleBookGrpCriteria.ESBGCShift
                ' The shift key is used as is and its label is looked up with an empty key.
                colCode.SQLToVB(myResult.rdoColumns("Shift").Value) ' shift
                code.Value = String.Empty

            Case ESaleBookGrpCriteria.ESBGCUser
                colCode.SQLToVB(myResult.rdoColumns("UserCode").Value) ' user
                code.Value = ticket.CompanyCode.Value & "-" & colCode.Value

            Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                colCode.SQLToVB(myResult.rdoColumns("CashDeskModelCode").Value)
                code.Value = ticket.CompanyCode.Value & "-" & colCode.Value

            Case ESaleBookGrpCriteria.ESBGCCashdesk
                colCode.SQLToVB(myResult.rdoColumns("CashDeskCode").Value)
                code.Value = ticket.CompanyCode.Value & "-" & colCode.Value

            Case ESaleBookGrpCriteria.ESBGCContractCustomer
                colCode.SQLToVB(myResult.rdoColumns("ContractCustomerCode").Value) ' contract
                code.Value = ticket.CompanyCode.Value & "-" & colCode.Value

            Case ESaleBookGrpCriteria.ESBGCVATRate
                colCode.SQLToVB(myResult.rdoColumns("RateTax").Value)
                ' Str puts a leading space before positive numbers, which Trim removes, e.g. rate
                ' 19.6 gives key "C1-19.6" for company "C1".
                code.Value = ticket.CompanyCode.Value & "-" & Trim(Str(myResult.rdoColumns("RateTax").Value))
                code.Value = code.Value

            ' Blank when the row has no contract customer; otherwise the customer is found in
            ' Clients, which Make guarantees for kept rows because this grouping sets
            ' CustomerTypeLimitation.
            Case ESaleBookGrpCriteria.ESBGCContractCustomerType
                code.Value = String.Empty
                colCode.Value = String.Empty

                If Not IsDBNull(myResult.rdoColumns("ContractCustomerCode").Value) Then
                    Dim MyClient As GCustomer
                    MyClient = Clients.FindItem(TrimObj(myResult.rdoColumns("ContractCustomerCode").Value))
                    colCode.Value = MyClient.CustomerType.Value
                    code.Value = MyClient.CompanyCode.Value & "-" & MyClient.CustomerType.Value
                End If


            ' Same pattern as above, taking the contract code of the customer.
            Case ESaleBookGrpCriteria.ESBGCContract
                code.Value = String.Empty
                colCode.Value = String.Empty
                If Not IsDBNull(myResult.rdoColumns("ContractCustomerCode").Value) Then
                    Dim MyClient As GCustomer
                    MyClient = Clients.FindItem(TrimObj(myResult.rdoColumns("ContractCustomerCode").Value))
                    colCode.Value = MyClient.ContractCode.Value
                    code.Value = MyClient.CompanyCode.Value & "-" & MyClient.ContractCode.Value
                End If


            ' Displays the contract type as text from message group 60, while the lookup key is
            ' the raw contract type.
            Case ESaleBookGrpCriteria.ESBGCContractType
                code.Value = String.Empty
                colCode.Value = String.Empty
                If Not IsDBNull(myResult.rdoColumns("ContractCustomerCode").Value) Then
                    Dim MyClient As GCustomer
                    MyClient = Clients.FindItem(TrimObj(myResult.rdoColumns("ContractCustomerCode").Value))
                    colCode.Value = GDataGDGlobal_definst.GD.MMessage.FindMessage(60, MyClient.ContractType)
                    code.Value = MyClient.ContractType
                End If


        End Select

        ' Dates already carry their label, tickets take the ticket label only outside detail mode,
        ' time uses the best validity label, and every other criterion looks up code in the
        ' level's label collection.
        Select Case grp
            Case ESaleBookGrpCriteria.ESBGCDate
            Case ESaleBookGrpCriteria.ESBGCTicket
                If Not detail Then
                    colLabel.Value = ticket.Label.Value
                End If
            Case ESaleBookGrpCriteria.ESBGCTime
                colLabel.Value = GGlobal.FindBestValidityLabel(ticket.Unit_CompanyCode.Value, ticket.Unit_Code.Value, TicketUsage)
            Case Else
                colLabel.Value = FindLabel(LabelList, code.Value)
        End Select


    End Sub

    ''' <summary>
    ''' Builds the title, fills report formulas from index 7 upward, picks the report file from the
    ''' configuration and starts output to destination; it relies on Header having reset GRI.CR and
    ''' filled the header formulas first.
    ''' </summary>
    Public Sub Edit(ByRef destination As Short, ByRef grp1 As ESaleBookGrpCriteria, ByRef grp2 As ESaleBookGrpCriteria, ByRef grp3 As ESaleBookGrpCriteria, ByRef Detail As Boolean, ByRef DetailGroup As Boolean, ByRef RTitle As GBString, ByRef CalendarCode As GBString, ByRef Graph As EGraphicType)

        Dim ReportName As String = String.Empty
        Dim startIndex As Short
        Dim Success As Boolean

        ' Counts the grouping criteria in the same way as Make, so title and formulas match the
        ' data.
        Dim NbGrp As Integer = GGlobal.GiveNbGrp(grp1, grp2, grp3)

        Success = True


        'on edite les critaires du report
        If RTitle.Value = String.Empty Then

            ' A non-empty RTitle replaces everything generated here; otherwise the title is built
            ' from the grouping criteria when DetailGroup is set.
            If DetailGroup Then

                Select Case grp1
                    Case ESaleBookGrpCriteria.ESBGCTime
                        GRI.CR.ReportTitle = MMessage.FindMessage(31, Label.LTitle)
                    Case ESaleBookGrpCriteria.ESbGCProduct
                        GRI.CR.ReportTitle = MMessage.FindMessage(31, Label.LTitleProd)
                    Case ESaleBookGrpCriteria.ESBGCCustomer
                        GRI.CR.ReportTitle = MMessage.FindMessage(31, Label.LTitleCust)
                    Case ESaleBookGrpCriteria.ESBGCProductCustomer
                        GRI.CR.ReportTitle = MMessage.FindMessage(31, Label.LTitleProdCust)
                    Case ESaleBookGrpCriteria.ESBGCTicket
                        GRI.CR.ReportTitle = MMessage.FindMessage(31, Label.LTitleTicket)
                    Case ESaleBookGrpCriteria.ESBGCTicketType
                        GRI.CR.ReportTitle = MMessage.FindMessage(31, Label.LTitleTicketType)
                    Case ESaleBookGrpCriteria.ESBGCTicketacc
                        GRI.CR.ReportTitle = MMessage.FindMessage(31, Label.LTitleTicketAcc)
                    Case ESaleBookGrpCriteria.ESBGCDate
                        GRI.CR.ReportTitle = MMessage.FindMessage(31, Label.LTitleDate)
                    Case ESaleBookGrpCriteria.ESBGCPriceGroup
                        GRI.CR.ReportTitle = MMessage.FindMessage(31, Label.LTitlePriceGroup)
                    Case ESaleBookGrpCriteria.ESBGCShift
                        GRI.CR.ReportTitle = MMessage.FindMessage(31, Label.ELTitleShift)
                    Case ESaleBookGrpCriteria.ESBGCUser
                        GRI.CR.ReportTitle = MMessage.FindMessage(31, Label.LTitleUser)
                    Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                        GRI.CR.ReportTitle = MMessage.FindMessage(31, Label.LTitleCashDeskModel)
                    Case ESaleBookGrpCriteria.ESBGCCashdesk
                        GRI.CR.ReportTitle = MMessage.FindMessage(31, Label.LTitleCashDesk)
                    Case ESaleBookGrpCriteria.ESBGCContractCustomer
                        GRI.CR.ReportTitle = MMessage.FindMessage(31, Label.LTitleContractcustomer)
                    Case ESaleBookGrpCriteria.ESBGCVATRate
                        GRI.CR.ReportTitle = MMessage.FindMessage(31, Label.LTitleVATRate)

                    Case ESaleBookGrpCriteria.ESBGCContractCustomerType
                        GRI.CR.ReportTitle = MMessage.FindMessage(31, Label.LTitleContractCustomerType)
                    Case ESaleBookGrpCriteria.ESBGCContract
                        GRI.CR.ReportTitle = MMessage.FindMessage(31, Label.LTitleContract)
                    Case ESaleBookGrpCriteria.ESBGCContractType
                        GRI.CR.ReportTitle = MMessage.FindMessage(31, Label.LTitleContractType)

                    Case ESaleBookGrpCriteria.ESBGCStatGroup
                        GRI.CR.ReportTitle = MMessage.FindMessage(31, Label.LTitleStats)
                End Select

                ' The second criterion adds its 2 form after a space.
                If NbGrp >= 2 Then
                    Select Case (grp2)
                        Case ESaleBookGrpCriteria.ESBGCTime
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(31, Label.LTitle2)
                        Case ESaleBookGrpCriteria.ESbGCProduct
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(31, Label.LTitleProd2)
                        Case ESaleBookGrpCriteria.ESBGCCustomer
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(31, Label.LTitleCust2)
                        Case ESaleBookGrpCriteria.ESBGCProductCustomer
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(31, Label.LTitleProdCust2)
                        Case ESaleBookGrpCriteria.ESBGCTicket
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(31, Label.LTitleTicket2)
                        Case ESaleBookGrpCriteria.ESBGCTicketType
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(31, Label.LTitleTicketType2)
                        Case ESaleBookGrpCriteria.ESBGCTicketacc
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(31, Label.LTitleTicketAcc2)
                        Case ESaleBookGrpCriteria.ESBGCDate
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(31, Label.LTitleDate2)
                        Case ESaleBookGrpCriteria.ESBGCPriceGroup
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(31, Label.LTitlePriceGroup2)
                        Case ESaleBookGrpCriteria.ESBGCShift
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(31, Label.ELTitleShift2)
                        Case ESaleBookGrpCriteria.ESBGCUser
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(31, Label.LTitleUser2)
                        Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(31, Label.LTitleCashDeskModel2)


                        Case ESaleBookGrpCriteria.ESBGCCashdesk
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(31, Label.LTitleCashDesk2)
                        Case ESaleBookGrpCriteria.ESBGCContractCustomer
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(31, Label.LTitleContractcustomer2)

                        Case ESaleBookGrpCriteria.ESBGCVATRate
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(31, Label.LTitleVATRate2)

                        Case ESaleBookGrpCriteria.ESBGCContractCustomerType
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(31, Label.LTitleContractCustomerType2)
                        Case ESaleBookGrpCriteria.ESBGCContract
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(31, Label.LTitleContract2)
                        Case ESaleBookGrpCriteria.ESBGCContractType
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(31, Label.LTitleContractType2)
                        Case ESaleBookGrpCriteria.ESBGCStatGroup
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(31, Label.LTitleStats2)

                    End Select
                End If

                ' The third criterion only adds to the title when no graph is requested.
                If NbGrp >= 3 And Graph = EGraphicType.EGTNone Then
                    Select Case (grp3)
                        Case ESaleBookGrpCriteria.ESBGCTime
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(31, Label.LTitle2)
                        Case ESaleBookGrpCriteria.ESbGCProduct
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(31, Label.LTitleProd2)
                        Case ESaleBookGrpCriteria.ESBGCCustomer
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(31, Label.LTitleCust2)
                        Case ESaleBookGrpCriteria.ESBGCProductCustomer
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(31, Label.LTitleProdCust2)
                        Case ESaleBookGrpCriteria.ESBGCTicket
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(31, Label.LTitleTicket2)
                        Case ESaleBookGrpCriteria.ESBGCTicketType
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(31, Label.LTitleTicketType2)
                        Case ESaleBookGrpCriteria.ESBGCTicketacc
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(31, Label.LTitleTicketAcc2)
                        Case ESaleBookGrpCriteria.ESBGCDate
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(31, Label.LTitleDate2)
                        Case ESaleBookGrpCriteria.ESBGCPriceGroup
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(31, Label.LTitlePriceGroup2)
                        Case ESaleBookGrpCriteria.ESBGCShift
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(31, Label.ELTitleShift2)
                        Case ESaleBookGrpCriteria.ESBGCUser
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(31, Label.LTitleUser2)
                        Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(31, Label.LTitleCashDeskModel2)


                        Case ESaleBookGrpCriteria.ESBGCCashdesk
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(31, Label.LTitleCashDesk2)
                        Case ESaleBookGrpCriteria.ESBGCContractCustomer
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(31, Label.LTitleContractcustomer2)

                        Case ESaleBookGrpCriteria.ESBGCVATRate
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(31, Label.LTitleVATRate2)

                        Case ESaleBookGrpCriteria.ESBGCContractCustomerType
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(31, Label.LTitleContractCustomerType2)
                        Case ESaleBookGrpCriteria.ESBGCContract
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(31, Label.LTitleContract2)
                        Case ESaleBookGrpCriteria.ESBGCContractType
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(31, Label.LTitleContractType2)
                        Case ESaleBookGrpCriteria.ESBGCStatGroup
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(31, Label.LTitleStats2)


                    End Select
                End If

                ' The detail suffix is appended last.
                If Detail Then
                    GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(31, Label.LTitleDetail)
                End If
            Else
                GRI.CR.ReportTitle = MMessage.FindMessage(31, Label.ELTitleSimple)
            End If
        Else
            GRI.CR.ReportTitle = RTitle.Value
        End If

        ' The window caption follows the final title, including a caller-supplied one.
        GRI.CR.WindowTitle = GRI.CR.ReportTitle


        '------------------------------
        ' formules du rapport
        ' startindex : 6 car statut et 5 formules
        '------------------------------
        startIndex = 6

        Dim FilterString As String

        ' Ticket and label headings are only set in detail mode.
        If Detail Then
            GRI.CR.FFormulas(startIndex + 1) = "FGH1Ticket='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(31, Label.LTicket)) & "'"
            GRI.CR.FFormulas(startIndex + 2) = "FGH1Label='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(31, Label.LLabel)) & "'"
        End If
        GRI.CR.FFormulas(startIndex + 3) = "FGH1TaxAmount='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(31, Label.LTaxAmount)) & "'"
        GRI.CR.FFormulas(startIndex + 4) = "FGH1HTAmount='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(31, Label.LHTAmount)) & "'"
        GRI.CR.FFormulas(startIndex + 5) = "FGH1Amount='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(31, Label.LAmount)) & "'"
        GRI.CR.FFormulas(startIndex + 6) = "FGF1Total='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(31, Label.LTotal)) & "'"
        GRI.CR.FFormulas(startIndex + 7) = "FRFGeneral='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(31, Label.LGeneral)) & "'"
        ' Currency symbol with an optional blank on the side facing the amount, e.g. code "XYZ"
        ' gives "XYZ " when the symbol comes first and " XYZ" when it follows.
        FilterString = GDataGDGlobal_definst.GD.MainCurrency.CodeAlpha.VBtoCR()
        If GDataGDGlobal_definst.GD.MainCurrency.WithBlank.Value Then
            If GDataGDGlobal_definst.GD.MainCurrency.SymbolFirst.Value Then
                FilterString = FilterString & " "
            Else
                FilterString = " " & FilterString
            End If
        End If
        GRI.CR.FFormulas(startIndex + 8) = "FCodeAlpha='" & FilterString & "'"
        GRI.CR.FFormulas(startIndex + 9) = "FFormat='" & GDataGDGlobal_definst.GD.MainCurrency.CFormat.VBtoCR() & "'"

        ' Each group level gets its own flag, '1' when that level is the date criterion and '0'
        ' otherwise.
        If grp1 = ESaleBookGrpCriteria.ESBGCDate Then
            GRI.CR.FFormulas(startIndex + 12) = "FIsDate='1'"
        Else
            GRI.CR.FFormulas(startIndex + 12) = "FIsDate='0'"
        End If

        If grp2 = ESaleBookGrpCriteria.ESBGCDate Then
            GRI.CR.FFormulas(startIndex + 13) = "FIsDate2='1'"
        Else
            GRI.CR.FFormulas(startIndex + 13) = "FIsDate2='0'"
        End If

        If grp3 = ESaleBookGrpCriteria.ESBGCDate Then
            GRI.CR.FFormulas(startIndex + 14) = "FIsDate3='1'"
        Else
            GRI.CR.FFormulas(startIndex + 14) = "FIsDate3='0'"
        End If

        ' Str adds a leading space to the count, which Trim removes, e.g. 2 becomes "2".
        GRI.CR.FFormulas(startIndex + 15) = "FNbGrp='" & Trim(Str(NbGrp)) & "'"

        ' Detail and DetailGroup both reach the report as '1' or '0'.
        GRI.CR.FFormulas(startIndex + 17) = "FDetail='" & IIf(Detail, "1", "0") & "'"
        If Not CalendarCode Is Nothing Then
            GRI.CR.FFormulas(startIndex + 18) = "FCalendarCode='" & CalendarCode.Value & "'"
        Else
            GRI.CR.FFormulas(startIndex + 18) = "FCalendarCode=''"
        End If
        ' The numeric IIf result is turned into text by the concatenation, giving '1' or '0'.
        GRI.CR.FFormulas(startIndex + 19) = "FDetailGroup='" & IIf(DetailGroup, 1, 0) & "'"

        'on recupère le nom du report
        Success = Config.ReadString("ReportVATBook", "Report", String.Empty, ReportName, False)
        ' Without a report name in the configuration, Edit returns without any output.
        If Not Success Then Exit Sub

        ' Any non-zero graph type enables the graph section and the FGraph flag; only bars and pie
        ' set a chart style.
        If Not Graph = 0 Then

            Select Case Graph
                Case EGraphicType.EGTBars
                    GRI.CR.GraphType(0) = "REPORTHDR.0.4;0;SIDEBYSIDE"
                Case EGraphicType.EGTPie
                    GRI.CR.GraphType(0) = "REPORTHDR.0.4;0;PIE"
            End Select
            GRI.CR.SectionFormat(0) = "REPORTFTR.0.0;F;;;;;;;;"
            GRI.CR.FFormulas(startIndex + 20) = "FGraph='TRUE'"

            ' The graph caption comes from the message table through EYLabelGraph.
            GRI.CR.GraphText(0) = "REPORTHDR.0.4;0;;;;;;;" & MMessage.FindMessage(31, Label.EYLabelGraph) & ";"
        Else
            ' Without a graph the report is told so through FGraph.
            GRI.CR.FFormulas(startIndex + 20) = "FGraph='FALSE'"
        End If


        ' Tells the report on which side of amounts the currency symbol goes, matching the spacing
        ' built into FCodeAlpha.
        GRI.CR.FFormulas(startIndex + 21) = "FSymbolPlace='" & IIf(GDataGDGlobal_definst.GD.MainCurrency.SymbolFirst.Value, "Before", "After") & "'"

        ' send the report to screen
        GRI.CR.ReportFileName = GBasicGBGlobal_definst.GB.G7Path & "\" & ReportName
        ' Output goes to the destination passed in; the window is shown maximised.
        GRI.CR.Destination = destination
        GRI.CR.WindowState = FormWindowState.Maximized
        ' InitCR is called once every formula and the file name are set, and setting Action last
        ' starts the output with all of them in place.
        GRI.InitCR()
        GRI.CR.Action = 1

    End Sub

    ''' <summary>
    ''' Resets GRI.CR, fills header formulas 0 to 4 and adds one filter line per criteria
    ''' collection; companys is the company text shown in the header.
    ''' </summary>
    Public Sub Header(ByRef Company As GData.GCompany, ByRef companys As String, ByRef Stats As GCollectionGCriteria, ByRef shifts As GCollectionGCriteria, ByRef Users As GCollectionGCriteria, ByRef CDMs As GCollectionGCriteria, ByRef CDs As GCollectionGCriteria, ByRef Tickets As GCollectionGCriteria, ByRef Units As GCollectionGCriteria, ByRef ProductTypes As GCollectionGCriteria, ByRef CustomerTypes As GCollectionGCriteria, ByRef Validities As GCollectionGCriteria, ByRef Types As GCollectionGCriteria, ByRef Accs As GCollectionGCriteria, ByRef PGs As GCollectionGCriteria, ByRef CCs As GCollectionGCriteria, ByRef TCCs As GCollectionGCriteria, ByRef TCs As GCollectionGCriteria, ByRef Cs As GCollectionGCriteria, ByRef VATs As GCollectionGCriteria, ByRef OperationTypes As GCollectionGCriteria, ByRef DateDeb As GBDate, ByRef DateEnd As GBDate, ByRef CalendarCode As GBString)

        ' Reset clears what an earlier run set, which is why Header has to come before Edit.
        GRI.CR.Reset()

        ' appel the initial formula after reset
        GRI.CR.FFormulas(0) = "FRHNow='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(1, 0)) & " " & Now & " - " & GBasicGBGlobal_definst.GB.VBtoCR(GBasicGBGlobal_definst.GB.ActiveSeasonLabel) & "'"

        ' Editing company shown as name followed by code in brackets, e.g. "Name (C1)".
        GRI.CR.FFormulas(1) = "FRHEditComp='" & Company.Name.VBtoCR() & " (" & Company.Code.VBtoCR() & ")'"

        ' The caption is padded to TABUC characters so the colons of the header lines line up.
        GRI.CR.FFormulas(2) = "FRHCompany=' " & GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(31, Label.ELHCompany), TABUC) & ": " & GBasicGBGlobal_definst.GB.VBtoCR(companys) & "'"

        ' A date range shows begin and end dates; calendar mode shows only the calendar code in
        ' slot 3 and leaves slot 4 as Reset left it.
        If CalendarCode Is Nothing Then
            GRI.CR.FFormulas(3) = "FRHBeginDate='" & GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(31, Label.ELBeginDate), TABUC) & ": " & DateDeb.DateFormatString() & "'"
            GRI.CR.FFormulas(4) = "FRHEndDate='" & GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(31, Label.ELEndDate), TABUP) & ": " & DateEnd.DateFormatString() & "'"
        Else
            GRI.CR.FFormulas(3) = "FRHBeginDate='" & GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(31, Label.ECalendar), TABUC) & ": " & CalendarCode.Value & "'"
        End If

        ' Filter lines are cleared before MakeReportFilter adds one labelled line per criteria
        ' collection, each caption padded to TABUC.
        ClearReportFilter()

        ' shifts
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(31, Label.ELHShift), TABUC) & ": ", shifts, False)

        ' users
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(31, Label.ELHUser), TABUC) & ": ", Users, False)

        ' cashdesk model
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(31, Label.ELHCashDeskModel), TABUC) & ": ", CDMs, False)

        ' cashdesk 
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(31, Label.ELHCashDesk), TABUC) & ": ", CDs, False)


        ' ticket codes
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(31, Label.ELHTicket), TABUC) & ": ", Tickets, False)

        ' ticket product code
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(31, Label.ELHProductType), TABUC) & ": ", ProductTypes, False)
        ' ticket customer code
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(31, Label.ELHCustomerType), TABUC) & ": ", CustomerTypes, False)

        ' unit code
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(31, Label.ELHUnit), TABUC) & ": ", Units, False)
        ' validity code
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(31, Label.ELHValidity), TABUC) & ": ", Validities, False)
        ' ticket group codes
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(31, Label.ELHAccGrp), TABUC) & ": ", Accs, False)

        ' ticket type codes
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(31, Label.ELHtype), TABUC) & ": ", Types, False)

        ' price group
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(31, Label.ELHPG), TABUC) & ": ", PGs, False)

        ' contractcustomer
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(31, Label.ELHCC), TABUC) & ": ", CCs, False)

        'Groupe principal des clients
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(31, Label.ELHTCC), TABUC) & ": ", TCCs, False)

        'Types principaux des clients
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(31, Label.ELHTC), TABUC) & ": ", TCs, True)

        'Clients principaux
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(31, Label.ELHC), TABUC) & ": ", Cs, False)

        'Tax
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(31, Label.ELHVAT), TABUC) & ": ", VATs, False)

        ' stats code
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(31, Label.ELHStats), TABUC) & ": ", Stats, False)


        ' operationtypes
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(31, Label.ELOpeType), TABUC) & ": ", OperationTypes, False)


    End Sub

    ''' <summary>
    ''' Drops the collections shared between Make and FillData.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()

        Col2 = Nothing
        Col4 = Nothing
        Col6 = Nothing

        TicketTypes = Nothing
        TicketAccs = Nothing
        Clients = Nothing
        TicketStats = Nothing

    End Sub

End Class
