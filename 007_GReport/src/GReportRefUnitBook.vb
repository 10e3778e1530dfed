' Builds and prints a reference-unit sales book. Make calls DeleteAllGRRefUnitBook, runs one
' grouped SQL query over SaleOperation joined to CashState, drops rows that fail in-memory
' filters, turns each kept row's quantity into a reference-unit count and inserts it through one
' reused GRRefUnitBook. FillData fills the code and label of up to three grouping columns per row
' from label lists that Make loads into the class fields, so those fields are state shared by
' both. Header calls GRI.CR.Reset and writes formula slots 0 to 4 plus the filter summary. Edit
' writes slots 6 to 27, picks the report file and sets Action last.
Option Strict Off
Option Explicit On

Imports GBasic
Imports GUI
Imports GReport.GDeclaration
Imports GData

''' <summary>
''' The fields below keep lookups that Make loads and FillData reads while the same rows are
''' processed, so FillData gives correct labels only when called from Make after those loads.
''' </summary>
Public Class GReportRefUnitBook
    ''' <summary>
    ''' Width argument given to Tabul for every header caption except the end date, including each
    ''' line of the filter summary.
    ''' </summary>
    Const TABU As Short = 20
    ''' <summary>
    ''' Smaller width given to Tabul only for the end-date caption in the FRHEndDate formula.
    ''' </summary>
    Const TABUP As Short = 8

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    'idem Pvd_Sales
    'donc la liste des Labels doit Ítre globale
    Private Col2 As New GCollectionGBString
    ''' <summary>
    ''' Col2, Col4 and Col6 hold the labels for grouping columns one, two and three. Col2 is filled
    ''' from grp1 on every run, Col4 only when nbgrp is at least 2 and Col6 only when it is 3.
    ''' FillData receives one of them as LabelList and uses it in its default label lookup.
    ''' </summary>
    Private Col4 As New GCollectionGBString
    Private Col6 As New GCollectionGBString

    ''' <summary>
    ''' Group labels keyed by ticket company code, ticket code and min unit joined with no
    ''' separator. Each of these three lists is filled only when one of the three groupings asks for
    ''' ticket type, ticket account or stat group, and FillData reads it with the same key through
    ''' GGlobal.FindLabel.
    ''' </summary>
    Private TicketTypes As New GCollectionGBString
    ''' <summary>
    ''' Filled and read like TicketTypes, for the ticket-account grouping.
    ''' </summary>
    Private TicketAccs As New GCollectionGBString
    ''' <summary>
    ''' Filled and read like TicketTypes, for the stat-group grouping.
    ''' </summary>
    Private TicketStats As New GCollectionGBString

    ''' <summary>
    ''' Reference-unit factors keyed by unit code, a pipe, then either the usage as two digits or
    ''' "**". For unit code D and usage 2 the exact key is "D|02" and the fallback "D|**".
    ''' GGlobal.MakeRefUnits fills it in Make, and a row whose ticket matches neither key is
    ''' dropped.
    ''' </summary>
    Private RefUnits As Dictionary(Of String, Double)
    ''' <summary>
    ''' Filled by GGlobal.MakeTS and looked up by company code, ticket code and min unit joined with
    ''' no separator. A row with no entry or an empty entry is dropped, and the entry found becomes
    ''' the record's Label.
    ''' </summary>
    Private Ts As New GCollectionGBString
    ''' <summary>
    ''' Loaded by GGlobal.MakeContractCustomer only when a grouping uses contracts or any contract
    ''' criterion is given, and searched by the trimmed ContractCustomerCode of a row.
    ''' </summary>
    Private Clients As New GCollectionGCustomer
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Enum ELabel
        ''' <summary>
        ''' Each value is a message number passed with group 16 to MMessage.FindMessage, so the
        ''' numbers must keep matching that message table. Edit also passes 41, 42, 43 and 46 as
        ''' bare numbers, which equal ELTicket, ELLabel, ELPrice and ELPriceGroup.
        ''' </summary>
        ELTitleTime = 0
        ELTitleUnit = 1
        ELTitleProd = 2
        ELTitleCust = 3
        ELTitleProdCust = 4
        ELTitleProdCustUnit = 5
        ELTitleTicket = 6
        ELTitleTicketType = 7
        ELTitlePriceGroup = 8
        ELTitleDate = 9
        ELGeneral = 10
        ELCompany = 11
        ELBeginDate = 12
        ELEndDate = 13
        ELHTicket = 14
        ELHCompany = 15
        ELHUser = 16
        ELHCashDesk = 17
        ELHCashDeskModel = 18
        ELHtype = 19
        ELHRefUnit = 20
        ELTitleContractcustomer = 21
        ELTitleCashDeskModel = 22
        ELTitleTicketAcc = 23
        ''' <summary>
        ''' Title used alone when DetailGroup is off and no custom title is given.
        ''' </summary>
        ELTitleCashDesk = 24
        ELTitleUser = 25
        ''' <summary>
        ''' Edit uses this for a time grouping in second or third place, where the other groupings
        ''' use their own "2" entries.
        ''' </summary>
        ELTitle2 = 26
        ELTitleProd2 = 27
        ELTitleCust2 = 28
        ELTitleProdCust2 = 29
        ELTitleTicket2 = 30
        ELTitleTicketType2 = 31
        ELTitleTicketAcc2 = 32
        ELTitleDate2 = 33
        ELTitlePriceGroup2 = 34
        ELTitleUser2 = 35
        ELTitleCashDeskModel2 = 36
        ELTitleCashDesk2 = 37
        ELTitleDetail = 38
        ELTitleContractcustomer2 = 39
        ELTotal = 40
        ELTicket = 41
        ELLabel = 42
        ELPrice = 43
        ELQuantity = 44
        ELAmount = 45
        ELPriceGroup = 46
        ELAmountEuro = 47
        ELHAccGrp = 48
        ELHPG = 49
        ELHCC = 50
        ELTitleProdCustUnit2 = 51
        ELTitleUnit2 = 52
        ''' <summary>
        ''' Shown in the header where the begin date would be when a calendar code is given.
        ''' </summary>
        ECalendar = 53
        ELTitleSimple = 54
        ELHStats = 55
        ELTitleStats = 56
        ELTitleStats2 = 57
        ELTitleValidity = 58
        ELTitleValidity2 = 59
        ELStartValidity = 60
        ELTitleContractCustomerType = 61
        ELTitleContract = 62
        ELTitleContractType = 63
        ELTitleContractCustomerType2 = 64
        ELTitleContract2 = 65
        ELTitleContractType2 = 66
        ELHAmount = 67
        ELHCCType = 68
        ELHCContract = 69
        ELHCContractType = 70
        ELHTCC = 71
        ELHTC = 72
        ELHC = 73
        ELTitleVoucher = 74
        ELTitleVoucher2 = 75
        ELHVoucher = 76
        ELTitleTicketPrice = 77
        ELTitleTicketPrice2 = 78
        ELHDeposit = 79
        ELOpeType = 80
        ELHUnit = 81
        ELHProductType = 82
        ELHCustomerType = 83
        ELHValidity = 84
        ELTitleShift = 85
        ELTitleShift2 = 86
        ELHShift = 87
    End Enum

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    'Attention, si une ligne ne passe pas les filtres alors il ne faut par
    'l'inserer :) (cf Privat_DD)
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~

    Public Function Make(ByVal Company As GBString, ByVal refUnit As Short, ByVal Stats As GCollectionGCriteria, ByVal Vouchs As GCollectionGCriteria, ByVal shifts As GCollectionGCriteria, ByVal Users As GCollectionGCriteria, ByVal CDMs As GCollectionGCriteria, ByVal CDs As GCollectionGCriteria, ByVal Tickets As GCollectionGCriteria, ByRef Units As GCollectionGCriteria, ByRef ProductTypes As GCollectionGCriteria, ByRef CustomerTypes As GCollectionGCriteria, ByRef Validities As GCollectionGCriteria, ByVal Types As GCollectionGCriteria, ByVal Accs As GCollectionGCriteria, ByVal PGs As GCollectionGCriteria, ByVal CCs As GCollectionGCriteria, ByVal TCCs As GCollectionGCriteria, ByVal TCs As GCollectionGCriteria, ByVal Cs As GCollectionGCriteria, ByVal VDs As GCollectionGCriteria, ByVal Amounts As GCollectionGCriteria, ByVal OperationTypes As GCollectionGCriteria, ByVal Deposits As GCollectionGCriteria, ByVal DateDeb As GBDate, ByVal DateEnd As GBDate, ByVal CalendarCode As GBString, ByVal grp1 As ESaleBookGrpCriteria, ByVal grp2 As ESaleBookGrpCriteria, ByVal grp3 As ESaleBookGrpCriteria, ByVal Detail As Boolean, ByVal DetailGroup As Boolean, ByVal StatusBar As GStatusBar) As Boolean

        ' Make returns False when the delete, the calendar period build, the query or MakeTS
        ' fails, and also when a currency conversion or an insert fails inside the loop, which
        ' then stops. A row that only fails a filter is skipped and leaves the result unchanged.
        ' The results of MakeRefUnits, the label builders and MakeContractCustomer overwrite one
        ' another, so the last of them that runs decides whether the loop runs at all.
        Dim MyResult As GMDBResultSet = Nothing
        ' One record object is reused for every kept row: its fields are overwritten and AddNew is
        ' called once per row.
        Dim MyRoot As GRRefUnitBook = New GRRefUnitBook
        ' Receives the amount converted into the second currency.
        Dim ctt As Double

        ' The SQL text is built in three mirrored parts: the SELECT list, the WHERE filters and a
        ' GROUP BY that repeats every non-summed column.
        Dim TicketStr As String 'GBString
        Dim PriceGroup As GBString = New GBString
        Dim VAT As GBString = New GBString
        Dim MakeTicketMake As Boolean
        Dim counter As Integer
        Dim TmpSDate As GBDate = New GBDate
        ' FindSalePeriod fills it for calendar runs, and its start, end and type code are copied
        ' into each record.
        Dim SPeriod As GPeriod = New GPeriod
        ' MakeTMPPeriods fills it with the text that replaces the DateDeb and DateEnd bounds in
        ' the WHERE clause when a calendar is given.
        Dim CritStr As String = String.Empty

        Dim nbgrp As Integer
        ' Decides whether grp2 and grp3 are used at all: their columns, labels and record fields
        ' are handled only when nbgrp reaches 2 or 3.
        nbgrp = GiveNbGrp(grp1, grp2, grp3)
        ' These four flags, together with the CCs, TCCs, TCs and Cs criteria, decide whether
        ' Clients is loaded and whether a row's contract customer must be found in it.
        Dim bClientContractInvolved As Boolean = False
        Dim bClientContractTypeInvolved As Boolean = False
        Dim bContractInvolved As Boolean = False
        Dim bContractTypeInvolved As Boolean = False
        Dim Customer As GCustomer

        ' Replaced for each row by GetTicket, so this first instance is never read.
        Dim Ticket As GTicket = New GTicket
        ' TicketUsage feeds codes and the validity filter key, while cpt, read from the same
        ' column, builds the RefUnits key.
        Dim TicketUsage As Integer
        Dim cpt As Integer

        MakeTicketMake = True
        Make = MakeTicketMake

        ' First progress message; the loop replaces it every 50 inserts.
        StatusBar.State(1, GGlobal.MMessage.FindMessage(0, 0) & "...")

        ' Runs before anything is queried, so the stored rows only ever come from the current run.
        ' Its result stays in Make when no calendar is given, so one check after the calendar step
        ' covers both.
        Make = GGlobal.MRRefUnitBook.DeleteAllGRRefUnitBook(True)

        ' Recupere les tmp period si calandre choisie
        If Not CalendarCode Is Nothing Then Make = GGlobal.MakeTMPPeriods(Company, CalendarCode, CritStr)
        ' Stops when the delete or, for a calendar run, the period build has failed.
        If Not Make Then Exit Function

        ' True when any of the three groupings asks for contract customers; the next three lines
        ' do the same for contract customer types, contracts and contract types.
        bClientContractInvolved = (grp1 = ESaleBookGrpCriteria.ESBGCContractCustomer Or grp2 = ESaleBookGrpCriteria.ESBGCContractCustomer Or grp3 = ESaleBookGrpCriteria.ESBGCContractCustomer)
        bClientContractTypeInvolved = (grp1 = ESaleBookGrpCriteria.ESBGCContractCustomerType Or grp2 = ESaleBookGrpCriteria.ESBGCContractCustomerType Or grp3 = ESaleBookGrpCriteria.ESBGCContractCustomerType)
        bContractInvolved = (grp1 = ESaleBookGrpCriteria.ESBGCContract Or grp2 = ESaleBookGrpCriteria.ESBGCContract Or grp3 = ESaleBookGrpCriteria.ESBGCContract)
        bContractTypeInvolved = (grp1 = ESaleBookGrpCriteria.ESBGCContractType Or grp2 = ESaleBookGrpCriteria.ESBGCContractType Or grp3 = ESaleBookGrpCriteria.ESBGCContractType)

        ' The select and group-by columns are the ticket key, usage, unit price, price group and
        ' contract customer, with quantity and amount plus difference summed. So one result row
        ' stands for all sales of one ticket at one usage, price, price group and contract
        ' customer.
        TicketStr = "SELECT S.TicketCompanyCode,S.TicketCode,"
        TicketStr = TicketStr & "S.TicketMinUnit,S.TicketUsage,S.TicketPrice,S.PriceGroupCode"
        TicketStr = TicketStr & ", Sum(S.TicketQuantity) AS Quantity"
        TicketStr = TicketStr & ", Sum(S.Amount+ S.Difference) AS SAmount"
        TicketStr = TicketStr & ", S.ContractCustomerCode"
        ' AccountingDate is needed to find the sale period in calendar runs and by FillData for a
        ' date grouping. The GROUP BY adds it under the same condition, and both conditions must
        ' stay identical or the query would select a column it does not group on.
        If Not CalendarCode Is Nothing Or grp1 = ESaleBookGrpCriteria.ESBGCDate Or grp2 = ESaleBookGrpCriteria.ESBGCDate Or grp3 = ESaleBookGrpCriteria.ESBGCDate Then TicketStr = TicketStr & ", CS.AccountingDate as AccountingDate"

        '16 fevrier 2007
        If DetailGroup Then
            ' Adds the columns FillData reads for shift, user, cash desk model, cash desk, start
            ' validity and voucher groupings. Other groupings take their values from the ticket or
            ' from columns already selected, and payment type and VAT rate add nothing.
            Select Case grp1
                Case ESaleBookGrpCriteria.ESBGCShift
                    ' The shift key joins accounting date and position number, each passed through
                    ' GCStr, with cash desk, cash desk model and user. Every part is wrapped in
                    ' GTrim, with a space after the date and hyphens between the rest. The alias
                    ' Shift is the name FillData reads.
                    TicketStr = TicketStr & "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate")) & "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber")) & " AS [Shift]"
                Case ESaleBookGrpCriteria.ESBGCUser
                    TicketStr = TicketStr & ", CS.UserCode"
                Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                    TicketStr = TicketStr & ", CS.CashDeskModelCode"
                Case ESaleBookGrpCriteria.ESBGCCashdesk
                    TicketStr = TicketStr & ", CS.CashDeskCode"
                Case ESaleBookGrpCriteria.ESBGCStartValidity
                    TicketStr = TicketStr & ", S.StartValidityDate"
                Case ESaleBookGrpCriteria.ESBGCVoucher
                    TicketStr = TicketStr & ", S.Voucher"
                Case ESaleBookGrpCriteria.ESBGCPaymentType
                Case ESaleBookGrpCriteria.ESBGCVATRate
            End Select

            ' A grp2 or grp3 value adds nothing unless nbgrp reaches it, even when it names a
            ' column grouping.
            If nbgrp >= 2 Then
                Select Case grp2
                    Case ESaleBookGrpCriteria.ESBGCShift
                        TicketStr = TicketStr & "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate")) & "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber")) & " AS [Shift]"
                    Case ESaleBookGrpCriteria.ESBGCUser
                        TicketStr = TicketStr & ", CS.UserCode"
                    Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                        TicketStr = TicketStr & ", CS.CashDeskModelCode"
                    Case ESaleBookGrpCriteria.ESBGCCashdesk
                        TicketStr = TicketStr & ", CS.CashDeskCode"
                    Case ESaleBookGrpCriteria.ESBGCStartValidity
                        TicketStr = TicketStr & ", S.StartValidityDate"
                    Case ESaleBookGrpCriteria.ESBGCVoucher
                        TicketStr = TicketStr & ", S.Voucher"
                    Case ESaleBookGrpCriteria.ESBGCPaymentType
                    Case ESaleBookGrpCriteria.ESBGCVATRate
                End Select
            End If
            If nbgrp >= 3 Then
                Select Case grp3
                    Case ESaleBookGrpCriteria.ESBGCShift
                        TicketStr = TicketStr & "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate")) & "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber")) & " AS [Shift]"
                    Case ESaleBookGrpCriteria.ESBGCUser
                        TicketStr = TicketStr & ", CS.UserCode"
                    Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                        TicketStr = TicketStr & ", CS.CashDeskModelCode"
                    Case ESaleBookGrpCriteria.ESBGCCashdesk
                        TicketStr = TicketStr & ", CS.CashDeskCode"
                    Case ESaleBookGrpCriteria.ESBGCStartValidity
                        TicketStr = TicketStr & ", S.StartValidityDate"
                    Case ESaleBookGrpCriteria.ESBGCVoucher
                        TicketStr = TicketStr & ", S.Voucher"
                    Case ESaleBookGrpCriteria.ESBGCPaymentType
                    Case ESaleBookGrpCriteria.ESBGCVATRate
                End Select
            End If

        End If


        ' CashState supplies the accounting date, cash desk, model, user and position, linked to
        ' each sale by company code and CashState_InternalRef.
        TicketStr = TicketStr & " FROM SaleOperation AS S, CashState as CS "
        TicketStr = TicketStr & " WHERE CS.CompanyCode=S.CompanyCode"
        TicketStr = TicketStr & " AND CS.InternalRef=S.CashState_InternalRef"

        ' Without a calendar, the accounting date is bounded by DateDeb and DateEnd inclusive.
        ' With a calendar, CritStr takes their place and the two dates play no part in the query.
        If CalendarCode Is Nothing Then
            TicketStr = TicketStr & " AND CS.AccountingDate >= " & DateDeb.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
            TicketStr = TicketStr & " AND CS.AccountingDate <= " & DateEnd.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
        Else
            TicketStr = TicketStr & CritStr
        End If

        ' Only sales of tickets belonging to the given company are read.
        TicketStr = TicketStr & " AND S.TicketCompanyCode " & Company.VBtoSQLEgal

        ' Shifts are compared against the same expression that the select builds, repeated here
        ' without its alias because a select alias cannot be used in a WHERE clause.
        TicketStr = TicketStr & GGlobal.MakeLimit(shifts, GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate")) & "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber")))
        ' Each helper returns text that is appended to the WHERE clause for one criteria set,
        ' comparing the column named in the call. ProductTypes, CustomerTypes, Units and
        ' Validities get no clause here and are applied in memory in the loop. Stats, Types, Accs,
        ' TCCs, TCs and Cs also reach no clause.
        TicketStr = TicketStr & GGlobal.MakeLimit(Users, "CS.UserCode")
        TicketStr = TicketStr & GGlobal.MakeLimit(CDs, "CS.CashDeskCode")
        TicketStr = TicketStr & GGlobal.MakeLimit(CDMs, "CS.CashDeskModelCode")
        TicketStr = TicketStr & GGlobal.MakeLimit(PGs, "S.PriceGroupCode")
        TicketStr = TicketStr & GGlobal.MakeLimit(Vouchs, "S.Voucher")
        TicketStr = TicketStr & GGlobal.MakeTicketLimit(Tickets)
        TicketStr = TicketStr & GGlobal.MakeCCLimit(CCs, "S.ContractCustomerCode")
        TicketStr = TicketStr & GGlobal.MakeOperationTypeLimit(OperationTypes, "S.TransactionCode")
        TicketStr = TicketStr & GGlobal.MakeTimeLimit(VDs, "S.StartValidityDate")
        TicketStr = TicketStr & GGlobal.MakeNumLimit(Amounts, "S.TicketPrice")
        TicketStr = TicketStr & GGlobal.MakeBooleanLimit(Deposits, "S.Deposit")

        ' Must list every non-summed column of the select under the same conditions, so any column
        ' added above needs its twin here.
        TicketStr = TicketStr & " GROUP BY S.TicketCompanyCode,S.TicketCode,"
        TicketStr = TicketStr & "S.TicketMinUnit,S.TicketUsage,S.TicketPrice,S.PriceGroupCode"
        TicketStr = TicketStr & ", S.ContractCustomerCode"

        If Not CalendarCode Is Nothing Or grp1 = ESaleBookGrpCriteria.ESBGCDate Or grp2 = ESaleBookGrpCriteria.ESBGCDate Or grp3 = ESaleBookGrpCriteria.ESBGCDate Then TicketStr = TicketStr & ", CS.AccountingDate"

        '16 fevrier 2007
        If DetailGroup Then
            Select Case grp1
                Case ESaleBookGrpCriteria.ESBGCShift
                    ' Same shift expression as in the select, without the alias.
                    TicketStr = TicketStr & "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate")) & "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber"))
                Case ESaleBookGrpCriteria.ESBGCUser
                    TicketStr = TicketStr & ", CS.UserCode"
                Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                    TicketStr = TicketStr & ", CS.CashDeskModelCode"
                Case ESaleBookGrpCriteria.ESBGCCashdesk
                    TicketStr = TicketStr & ", CS.CashDeskCode"
                Case ESaleBookGrpCriteria.ESBGCStartValidity
                    TicketStr = TicketStr & ", S.StartValidityDate"
                Case ESaleBookGrpCriteria.ESBGCVoucher
                    TicketStr = TicketStr & ", S.Voucher"
                Case ESaleBookGrpCriteria.ESBGCPaymentType
                Case ESaleBookGrpCriteria.ESBGCVATRate
            End Select

            If nbgrp >= 2 Then
                Select Case grp2
                    Case ESaleBookGrpCriteria.ESBGCShift
                        TicketStr = TicketStr & "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate")) & "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber"))
                    Case ESaleBookGrpCriteria.ESBGCUser
                        TicketStr = TicketStr & ", CS.UserCode"
                    Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                        TicketStr = TicketStr & ", CS.CashDeskModelCode"
                    Case ESaleBookGrpCriteria.ESBGCCashdesk
                        TicketStr = TicketStr & ", CS.CashDeskCode"
                    Case ESaleBookGrpCriteria.ESBGCStartValidity
                        TicketStr = TicketStr & ", S.StartValidityDate"
                    Case ESaleBookGrpCriteria.ESBGCVoucher
                        TicketStr = TicketStr & ", S.Voucher"
                    Case ESaleBookGrpCriteria.ESBGCPaymentType
                    Case ESaleBookGrpCriteria.ESBGCVATRate
                End Select
            End If
            If nbgrp >= 3 Then
                Select Case grp3
                    Case ESaleBookGrpCriteria.ESBGCShift
                        TicketStr = TicketStr & "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate")) & "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber"))
                    Case ESaleBookGrpCriteria.ESBGCUser
                        TicketStr = TicketStr & ", CS.UserCode"
                    Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                        TicketStr = TicketStr & ", CS.CashDeskModelCode"
                    Case ESaleBookGrpCriteria.ESBGCCashdesk
                        TicketStr = TicketStr & ", CS.CashDeskCode"
                    Case ESaleBookGrpCriteria.ESBGCStartValidity
                        TicketStr = TicketStr & ", S.StartValidityDate"
                    Case ESaleBookGrpCriteria.ESBGCVoucher
                        TicketStr = TicketStr & ", S.Voucher"
                    Case ESaleBookGrpCriteria.ESBGCPaymentType
                    Case ESaleBookGrpCriteria.ESBGCVATRate
                End Select
            End If

        End If

        ' The loop handles each row on its own, so this order only decides the order of inserts.
        TicketStr = TicketStr & " ORDER BY S.TicketCode DESC,S.TicketUsage DESC"

        ' MyResult holds the grouped rows, and a failure here ends Make before any insert.
        Make = GAccountGAGlobal_definst.GA.ExecuteQueryWithResultNoNbr(TicketStr, MyResult)
        If Not Make Then Exit Function

        ' Stats, Accs and Types reach no SQL clause. Besides the header summary they are passed
        ' only here, so any effect they have on rows comes through the Ts lookup.
        Make = GGlobal.MakeTS(Company, Stats, Accs, Types, Tickets, Ts)
        If Not Make Then Exit Function
        ' Fills RefUnits for the chosen reference unit refUnit; every later count uses these
        ' factors.
        Make = GGlobal.MakeRefUnits(Company, refUnit, RefUnits)

        ' Label lists for the grouping columns, filled for grp2 and grp3 only when nbgrp reaches
        ' them, in step with the columns FillData fills.
        Make = GGlobal.MakeColLabel(Col2, Company, grp1)
        If nbgrp >= 2 Then
            Make = GGlobal.MakeColLabel(Col4, Company, grp2)
        End If
        If nbgrp >= 3 Then
            Make = GGlobal.MakeColLabel(Col6, Company, grp3)
        End If

        ' Each group label list is loaded only when some grouping needs it, and in that case
        ' FillData reads it.
        If (grp1 = ESaleBookGrpCriteria.ESBGCTicketType Or grp2 = ESaleBookGrpCriteria.ESBGCTicketType Or grp3 = ESaleBookGrpCriteria.ESBGCTicketType) Then _
         Make = GGlobal.MakeGroupLabel(Company, Types, TicketTypes, GDataGDGlobal_definst.GD.GetGroupTypeCode(GData.GDeclaration.EGroupTypeCode.EGTCTicketType))
        If (grp1 = ESaleBookGrpCriteria.ESBGCTicketacc Or grp2 = ESaleBookGrpCriteria.ESBGCTicketacc Or grp3 = ESaleBookGrpCriteria.ESBGCTicketacc) Then _
         Make = GGlobal.MakeGroupLabel(Company, Accs, TicketAccs, GDataGDGlobal_definst.GD.GetGroupTypeCode(GData.GDeclaration.EGroupTypeCode.EGTCTicketAcc))
        If (grp1 = ESaleBookGrpCriteria.ESBGCStatGroup Or grp2 = ESaleBookGrpCriteria.ESBGCStatGroup Or grp3 = ESaleBookGrpCriteria.ESBGCStatGroup) Then _
         Make = GGlobal.MakeGroupLabel(Company, Stats, TicketStats, GDataGDGlobal_definst.GD.GetGroupTypeCode(GData.GDeclaration.EGroupTypeCode.EGTCStatGroup))

        ' Loaded under the same condition that the loop tests per row, so a contract customer
        ' missing from Clients drops a row only when Clients was loaded.
        If bClientContractInvolved Or bClientContractTypeInvolved Or bContractInvolved Or bContractTypeInvolved Or Not CCs Is Nothing Or Not TCCs Is Nothing Or Not TCs Is Nothing Or Not Cs Is Nothing Then
            Make = GGlobal.MakeContractCustomer(Company, Clients, TCCs, TCs, Cs, CCs)
        End If

        ' Creer une arraylist locale pour eviter d'appeller des fonctions getcodeincriteron pour chaque ticket
        ' Recupere les code des product type appliquer les filtres if its safe then
        ' fait pareil pour les customer type, suivant
        Dim productTypeCodeInFilter As New List(Of String)
        Dim productTypeCodeEgalInFilter As New List(Of String)
        GetCodesInCriterion(ProductTypes, productTypeCodeInFilter, productTypeCodeEgalInFilter)

        Dim customerTypeCodeInFilter As New List(Of String)
        Dim customerTypeCodeEgalInFilter As New List(Of String)
        GetCodesInCriterion(CustomerTypes, customerTypeCodeInFilter, customerTypeCodeEgalInFilter)

        Dim unitCodeInFilter As New List(Of String)
        Dim unitCodeEgalInFilter As New List(Of String)
        GGlobal.GetCodesInCriterion(Units, unitCodeInFilter, unitCodeEgalInFilter)

        ' The validity key tested against these lists is the unit code followed by the usage
        ' without padding.
        Dim timeCodeInFilter As New List(Of String)
        Dim timeCodeEgalInFilter As New List(Of String)
        GGlobal.GetCodesInCriterion(Validities, timeCodeInFilter, timeCodeEgalInFilter)
        '--------------------------------------------------------------------------------------
        If Make Then
            ' The loop ends at the last row or as soon as Make turns False. MoveNext is skipped
            ' after a failure, so the failing row is the last one read.
            If Not MyResult.EOF Then
                While Not MyResult.EOF And Make

                    ' Key is company code, ticket code and min unit, each passed through TrimObj
                    ' and joined without separator. Company C1, code T10 and min unit 1 give
                    ' "C1T101".
                    MyRoot.Label = Ts.FindItem(TrimObj(MyResult.rdoColumns("TicketCompanyCode").Value) & TrimObj(MyResult.rdoColumns("TicketCode").Value) & TrimObj(MyResult.rdoColumns("TicketMinUnit").Value))

                    ' A row is kept only if Ts gives a non-empty label and the summed quantity or
                    ' amount is non-zero. Quantity 0 with amount 12.5 is kept, while a row summing
                    ' to quantity 0 and amount 0 produces no line.
                    MakeTicketMake = ((Not MyRoot.Label Is Nothing) AndAlso _
                                     (MyRoot.Label.Value <> String.Empty)) And _
                                     ((CDbl(MyResult.rdoColumns("Quantity").Value) <> 0) Or _
                                      (CDbl(MyResult.rdoColumns("SAmount").Value) <> 0))

                    ' Only rows with a contract customer are checked against Clients, so a row
                    ' whose ContractCustomerCode is null passes this step even when contract
                    ' criteria are set.
                    If MakeTicketMake AndAlso (Not IsDBNull(MyResult.rdoColumns("ContractCustomerCode").Value)) Then
                        If bClientContractInvolved Or bClientContractTypeInvolved Or bContractInvolved Or bContractTypeInvolved Or Not CCs Is Nothing Or Not TCCs Is Nothing Or Not TCs Is Nothing Or Not Cs Is Nothing Then
                            Customer = Clients.FindItem(TrimObj(MyResult.rdoColumns("ContractCustomerCode").Value))
                            MakeTicketMake = Not Customer Is Nothing
                        End If
                    End If


                    If MakeTicketMake Then
                        ' In a calendar run the row is kept only if FindSalePeriod returns True
                        ' for its accounting date. Without a calendar SPeriod is never passed to
                        ' it, so the period fields get the values of the GPeriod created at the
                        ' start.
                        If Not CalendarCode Is Nothing Then
                            TmpSDate.Value = CDate(MyResult.rdoColumns("AccountingDate").Value)
                            MakeTicketMake = GGlobal.FindSalePeriod(TmpSDate, SPeriod)
                        End If
                    End If

                    If MakeTicketMake Then
                        ' Ticket details (unit, product type, customer type, label) come from
                        ' GetTicket with the same three-part key used for the Ts lookup.
                        Ticket = GData.GDataProxy.GetTicket(New GBString(TrimObj(MyResult.rdoColumns("TicketCompanyCode").Value)), _
                                        New GBString(TrimObj(MyResult.rdoColumns("TicketCode").Value)), _
                                        CShort(TrimObj(MyResult.rdoColumns("TicketMinUnit").Value)))

                        TicketUsage = Trim(MyResult.rdoColumns("TicketUsage").Value)
                        cpt = CInt(MyResult.rdoColumns("TicketUsage").Value)
                        ' The ticket must exist and RefUnits must hold its exact usage key or its
                        ' "**" key. Unit D at usage 2 matches "D|02" first, otherwise "D|**". The
                        ' count below tests the same two keys, so both places must build them
                        ' alike.
                        MakeTicketMake = ((Not Ticket Is Nothing) AndAlso _
                                                    ((RefUnits.ContainsKey(Ticket.Unit_Code.Value & "|" & cpt.ToString("00"))) Or RefUnits.ContainsKey(Ticket.Unit_Code.Value & "|**")))

                        ' Each filter runs only while the row is still kept, and the ticket's
                        ' codes are upper-cased before the test.
                        If MakeTicketMake Then MakeTicketMake = ValidateValueInFilter(Ticket.ProductType_Code.Value.ToUpper(), productTypeCodeInFilter, productTypeCodeEgalInFilter)
                        If MakeTicketMake Then MakeTicketMake = ValidateValueInFilter(Ticket.CustomerType_Code.Value.ToUpper(), customerTypeCodeInFilter, customerTypeCodeEgalInFilter)
                        If MakeTicketMake Then MakeTicketMake = ValidateValueInFilter(Ticket.Unit_Code.Value.ToUpper(), unitCodeInFilter, unitCodeEgalInFilter)
                        ' Unit D at usage 2 gives "D2" here, unlike the two-digit "D02" form used
                        ' in RefUnits keys, ticket codes and the time column.
                        If MakeTicketMake Then MakeTicketMake = ValidateValueInFilter(Ticket.Unit_Code.Value.ToUpper & TicketUsage.ToString, timeCodeInFilter, timeCodeEgalInFilter)
                    End If

                    If MakeTicketMake Then
                        ' 1ere partie fixe de MyRoot
                        MyRoot.PeriodStartDate.Value = SPeriod.StartDate.Value
                        MyRoot.PeriodEndDate.Value = SPeriod.EndDate.Value
                        MyRoot.PeriodLabel.Value = SPeriod.PeriodType_Code.Value
                        ' Quantity and amount are the summed columns of the grouped row.
                        MyRoot.Quantity = MyResult.rdoColumns("Quantity").Value
                        MyRoot.Amount.Value = MyResult.rdoColumns("SAmount").Value

                        MyRoot.CompanyCode.SQLToVB(MyResult.rdoColumns("TicketCompanyCode").Value)

                        ' The amount is converted only when a second currency exists. If the
                        ' conversion fails, Make becomes False and the loop ends after this row.
                        ' That row is then not inserted.
                        If Not GDataGDGlobal_definst.GD.SecondCurrency Is Nothing Then
                            Make = GDataGDGlobal_definst.GD.MainCurrency.Convert(MyRoot.Amount.Value, GDataGDGlobal_definst.GD.SecondCurrency, ctt)
                            If Make Then
                                MyRoot.euroAmount.Value = ctt
                            End If
                        End If

                        'multipler le nombre de ticket par le nb d'unite de reference ramene a la touche
                        Dim tmpCount As Double

                        ' With the exact key the count is quantity times factor: quantity 4 and
                        ' factor 2.5 give 10. With the "**" fallback the usage is multiplied in as
                        ' well: usage 3, quantity 4 and factor 2.5 give 30.
                        If RefUnits.ContainsKey(Ticket.Unit_Code.Value & "|" & cpt.ToString("00")) Then

                            tmpCount = RefUnits(Ticket.Unit_Code.Value & "|" & cpt.ToString("00"))

                            MyRoot.Count.Value = MyResult.rdoColumns("Quantity").Value * tmpCount
                        Else
                            ' This lookup cannot miss: the row was kept only because one of the
                            ' two keys exists, and the exact key has just been found absent.
                            tmpCount = RefUnits(Ticket.Unit_Code.Value & "|**")
                            'multiplie tickets * priceunitcount * refunit
                            MyRoot.Count.Value = CDbl(MyResult.rdoColumns("TicketUsage").Value) * MyResult.rdoColumns("Quantity").Value * tmpCount

                        End If

                        ' When DetailGroup is False, none of these fields is assigned during the
                        ' run.
                        If DetailGroup Then
                            ' Ticket code followed by the usage in two digits: code T10 at usage 3
                            ' gives "T1003".
                            MyRoot.Ticket.Value = Ticket.Code.Value & TicketUsage.ToString("00")
                            MyRoot.PriceGroupCode.Value = TrimObj(MyResult.rdoColumns("PriceGroupCode").Value)
                            MyRoot.Price.Value = MyResult.rdoColumns("TicketPrice").Value

                            ' Each grouping writes its code and label into one pair of record
                            ' columns: Col1 and Col2, Col3 and Col4, Col5 and Col6.
                            Call FillData(grp1, Detail, MyResult, Ticket, TicketUsage, Col2, MyRoot.Col1, MyRoot.Col2)

                            If nbgrp >= 2 Then
                                Call FillData(grp2, Detail, MyResult, Ticket, TicketUsage, Col4, MyRoot.Col3, MyRoot.Col4)
                            Else
                                ' Pairs beyond nbgrp are set empty.
                                MyRoot.Col3.Value = String.Empty
                                MyRoot.Col4.Value = String.Empty

                            End If
                            If nbgrp >= 3 Then
                                Call FillData(grp3, Detail, MyResult, Ticket, TicketUsage, Col6, MyRoot.Col5, MyRoot.Col6)
                            Else
                                MyRoot.Col5.Value = String.Empty
                                MyRoot.Col6.Value = String.Empty
                            End If

                        End If

                        ' Skipped when the currency conversion failed, so that row is never
                        ' inserted.
                        If Make Then Make = MyRoot.AddNew(True)

                        If Make Then
                            counter = counter + 1
                            ' Progress shows every 50th insert, at 50, 100 and so on.
                            If counter Mod 50 = 0 Then StatusBar.State(1, GGlobal.MMessage.FindMessage(0, 1) & " (" & counter & ")")
                        End If

                    End If

                    ' MoveNext is skipped after a failure, which together with the loop condition
                    ' ends the walk.
                    If Make Then MyResult.MoveNext()
                End While

            End If

        End If

    End Function

    ''' <summary>
    ''' Writes the code and label of one grouping column for the current row. The first Select sets
    ''' colCode from the ticket or the result row and, for most groupings, a lookup key. The second
    ''' Select picks the label: date, start validity and ticket price keep the label set in the
    ''' first, ticket uses the ticket label unless detail, time asks FindBestValidityLabel, and the
    ''' rest look the key up in LabelList.
    ''' </summary>
    Private Sub FillData(ByVal grp As ESaleBookGrpCriteria, ByVal detail As Boolean, ByVal myResult As GMDBResultSet, ByVal Ticket As GTicket, ByVal TicketUsage As Integer, ByVal LabelList As GCollectionGBString, ByRef colCode As GBString, ByRef colLabel As GBString)
        Dim Customer As GCustomer
        ' Despite its name, this holds the key that the default branch of the second Select looks
        ' up in LabelList.
        Dim PriceGroup As GBString = New GBString

        Select Case grp
            Case ESaleBookGrpCriteria.ESBGCTicketPrice

                ' Nine digits on each side of the point: 12.5 gives "000000012.500000000", so for
                ' non-negative prices below 1e9 text order follows numeric order. The label is the
                ' same price formatted by MainCurrency.
                colCode.Value = CDbl(myResult.rdoColumns("TicketPrice").Value).ToString(New String("0", 9) & "." & New String("0", 9))
                colLabel.Value = GDataGDGlobal_definst.GD.MainCurrency.FormatCurrency(myResult.rdoColumns("TicketPrice").Value, True)

            Case ESaleBookGrpCriteria.ESBGCVoucher
                ' The voucher value is both the code and the label key.
                colCode.SQLToVB(myResult.rdoColumns("Voucher").Value)
                PriceGroup.Value = colCode.Value

            Case ESaleBookGrpCriteria.ESBGCTime
                ' Unit code plus two-digit usage: unit D at usage 2 gives "D02". Its label comes
                ' from FindBestValidityLabel in the second Select.
                colCode.Value = Ticket.Unit_Code.Value & TicketUsage.ToString("00")

            ' Label key is the product type's company, a hyphen and its code.
            Case ESaleBookGrpCriteria.ESbGCProduct
                colCode.Value = Ticket.ProductType_Code.Value
                PriceGroup.Value = Ticket.ProductType_CompanyCode.Value & "-" & Ticket.ProductType_Code.Value

            Case ESaleBookGrpCriteria.ESBGCCustomer
                colCode.Value = Ticket.CustomerType_Code.Value
                PriceGroup.Value = Ticket.CustomerType_CompanyCode.Value & "-" & Ticket.CustomerType_Code.Value

            ' The code joins product and customer type codes with no separator. The key uses the
            ' ticket's own company code and hyphens.
            Case ESaleBookGrpCriteria.ESBGCProductCustomer
                colCode.Value = Ticket.ProductType_Code.Value & Ticket.CustomerType_Code.Value
                PriceGroup.Value = Ticket.CompanyCode.Value & "-" & Ticket.ProductType_Code.Value & "-" & Ticket.CustomerType_Code.Value

            ' The label comes from the ticket itself in the second Select, so no key is needed.
            Case ESaleBookGrpCriteria.ESBGCTicket
                colCode.Value = Ticket.Code.Value & TicketUsage.ToString("00")
                PriceGroup.Value = String.Empty

            ' The code is the stat group found for the ticket under the same three-part key as Ts.
            ' The key for its label is then the company code, a hyphen and that group code.
            Case ESaleBookGrpCriteria.ESBGCStatGroup
                colCode.Value = GGlobal.FindLabel(TicketStats, Ticket.CompanyCode.Value & Ticket.Code.Value & CStr(Ticket.MinUnit))
                PriceGroup.Value = Ticket.CompanyCode.Value & "-" & colCode.Value

            Case ESaleBookGrpCriteria.ESBGCTicketType
                colCode.Value = GGlobal.FindLabel(TicketTypes, Ticket.CompanyCode.Value & Ticket.Code.Value & CStr(Ticket.MinUnit))
                PriceGroup.Value = Ticket.CompanyCode.Value & "-" & colCode.Value

            Case ESaleBookGrpCriteria.ESBGCTicketacc
                colCode.Value = GGlobal.FindLabel(TicketAccs, Ticket.CompanyCode.Value & Ticket.Code.Value & CStr(Ticket.MinUnit))
                PriceGroup.Value = Ticket.CompanyCode.Value & "-" & colCode.Value

            Case ESaleBookGrpCriteria.ESBGCStartValidity
                ' Code and label both come from the same date, one through DateFormatStringRevDB
                ' and one through DateFormatString. The second Select leaves this label as set.
                Dim tmpDateR As New GBDate(CDate(myResult.rdoColumns("StartValidityDate").Value))
                colCode.Value = tmpDateR.DateFormatStringRevDB
                colLabel.Value = tmpDateR.DateFormatString

            Case ESaleBookGrpCriteria.ESBGCDate
                Dim TmpSDate As New GBDate(CDate(myResult.rdoColumns("AccountingDate").Value))
                colCode.Value = TmpSDate.DateFormatStringRevDB
                colLabel.Value = TmpSDate.DateFormatString

            ' Label key is the ticket company, a hyphen and the price group code read from the
            ' row.
            Case ESaleBookGrpCriteria.ESBGCPriceGroup
                colCode.SQLToVB(myResult.rdoColumns("PriceGroupCode").Value)
                PriceGroup.Value = Ticket.CompanyCode.Value & "-" & colCode.Value

            ' Reads the column aliased Shift in Make's select, which exists only when DetailGroup
            ' is set; that is also the only case in which Make calls FillData. Any grouping that
            ' reads a new column needs it added to both SELECT and GROUP BY there.
            Case ESaleBookGrpCriteria.ESBGCShift
                colCode.SQLToVB(myResult.rdoColumns("Shift").Value)
                PriceGroup.Value = String.Empty

            Case ESaleBookGrpCriteria.ESBGCUser
                ' UserCode, CashDeskModelCode and CashDeskCode are selected in Make only for the
                ' grouping that reads them.
                colCode.SQLToVB(myResult.rdoColumns("UserCode").Value)
                PriceGroup.Value = Ticket.CompanyCode.Value & "-" & colCode.Value

            Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                colCode.SQLToVB(myResult.rdoColumns("CashDeskModelCode").Value)
                PriceGroup.Value = Ticket.CompanyCode.Value & "-" & colCode.Value

            Case ESaleBookGrpCriteria.ESBGCCashdesk
                colCode.SQLToVB(myResult.rdoColumns("CashDeskCode").Value)
                PriceGroup.Value = Ticket.CompanyCode.Value & "-" & colCode.Value

            ' The code is the contract customer itself, keyed under the ticket company.
            Case ESaleBookGrpCriteria.ESBGCContractCustomer
                colCode.SQLToVB(myResult.rdoColumns("ContractCustomerCode").Value)
                PriceGroup.Value = Ticket.CompanyCode.Value & "-" & colCode.Value

            ' The code is only the ticket code, while the label key adds product type, customer
            ' type and unit.
            Case ESaleBookGrpCriteria.ESBGCProductCustomerUnit
                colCode.Value = Ticket.Code.Value
                PriceGroup.Value = Ticket.CompanyCode.Value & "-" & Ticket.ProductType_Code.Value & "-" & Ticket.CustomerType_Code.Value & "-" & Ticket.Unit_Code.Value

            ' The code is the unit code, but the label key is the ticket company and ticket code.
            Case ESaleBookGrpCriteria.ESBGCUnit
                colCode.Value = Ticket.Unit_Code.Value
                PriceGroup.Value = Ticket.CompanyCode.Value & "-" & Ticket.Code.Value

            ' The code and key stay empty for rows without a contract customer. This grouping sets
            ' bClientContractTypeInvolved, so Clients was loaded and Make dropped any row whose
            ' customer is absent from it. FindItem therefore finds the customer for every non-null
            ' code reaching here, and the same holds for the two contract cases below.
            Case ESaleBookGrpCriteria.ESBGCContractCustomerType
                PriceGroup.Value = String.Empty
                colCode.Value = String.Empty
                If Not IsDBNull(myResult.rdoColumns("ContractCustomerCode").Value) Then

                    Customer = Clients.FindItem(TrimObj(myResult.rdoColumns("ContractCustomerCode").Value))
                    colCode.Value = Customer.CustomerType.Value
                    PriceGroup.Value = Customer.CompanyCode.Value & "-" & Customer.CustomerType.Value
                End If

            Case ESaleBookGrpCriteria.ESBGCContract
                PriceGroup.Value = String.Empty
                colCode.Value = String.Empty
                If Not IsDBNull(myResult.rdoColumns("ContractCustomerCode").Value) Then
                    Customer = Clients.FindItem(TrimObj(myResult.rdoColumns("ContractCustomerCode").Value))
                    colCode.Value = Customer.ContractCode.Value
                    PriceGroup.Value = Customer.CompanyCode.Value & "-" & Customer.ContractCode.Value
                End If

            ' The code is the message for the contract type in group 60, and the key is the raw
            ' contract type.
            Case ESaleBookGrpCriteria.ESBGCContractType
                PriceGroup.Value = String.Empty
                colCode.Value = String.Empty
                If Not IsDBNull(myResult.rdoColumns("ContractCustomerCode").Value) Then
                    Customer = Clients.FindItem(TrimObj(myResult.rdoColumns("ContractCustomerCode").Value))
                    colCode.Value = GDataGDGlobal_definst.GD.MMessage.FindMessage(60, Customer.ContractType)
                    PriceGroup.Value = Customer.ContractType
                End If

                'Cas par defaut
            Case Else
        End Select

        ' Decides where the label comes from once the code and key are set.
        Select Case grp
            Case ESaleBookGrpCriteria.ESBGCDate, ESaleBookGrpCriteria.ESBGCStartValidity

            Case ESaleBookGrpCriteria.ESBGCTicket
                ' With detail on, the ticket label is left unset here.
                If Not detail Then
                    colLabel.Value = Ticket.Label.Value
                End If
            Case ESaleBookGrpCriteria.ESBGCTicketPrice

            Case ESaleBookGrpCriteria.ESBGCTime
                colLabel.Value = GGlobal.FindBestValidityLabel(Ticket.Unit_CompanyCode.Value, Ticket.Unit_Code.Value, TicketUsage)

            Case Else
                colLabel.Value = GGlobal.FindLabel(LabelList, PriceGroup.Value)
        End Select
    End Sub

    ''' <summary>
    ''' Builds the report title, fills formula slots from EchelleF upward, reads the report file
    ''' name from configuration and starts the report. It returns early without printing when the
    ''' configuration read fails.
    ''' </summary>
    Public Sub Edit(ByRef destination As Short, ByRef grp1 As ESaleBookGrpCriteria, ByRef grp2 As ESaleBookGrpCriteria, ByRef grp3 As ESaleBookGrpCriteria, ByRef Detail As Boolean, ByRef DetailGroup As Boolean, ByRef RTitle As GBString, ByRef CalendarCode As GBString)

        Dim COFile As String = String.Empty
        Dim MakeThePrint As Boolean
        Dim ctt As New GBDouble
        Dim nbgrp As Integer

        nbgrp = GiveNbGrp(grp1, grp2, grp3)

        MakeThePrint = True

        ' A non-empty RTitle replaces any built title.
        If RTitle.Value = String.Empty Then
            If DetailGroup Then
                ' The title for the first grouping opens the text, and the "2" title of each later
                ' grouping is appended. Product then customer with detail gives the ELTitleProd,
                ' ELTitleCust2 and ELTitleDetail texts in that order.
                Select Case grp1
                    Case ESaleBookGrpCriteria.ESBGCTime
                        GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(16, ELabel.ELTitleTime)

                    Case ESaleBookGrpCriteria.ESbGCProduct
                        GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(16, ELabel.ELTitleProd)

                    Case ESaleBookGrpCriteria.ESBGCCustomer
                        GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(16, ELabel.ELTitleCust)

                    Case ESaleBookGrpCriteria.ESBGCProductCustomer
                        GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(16, ELabel.ELTitleProdCust)

                    Case ESaleBookGrpCriteria.ESBGCTicket
                        GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(16, ELabel.ELTitleTicket)

                    Case ESaleBookGrpCriteria.ESBGCTicketType
                        GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(16, ELabel.ELTitleTicketType)

                    Case ESaleBookGrpCriteria.ESBGCTicketacc
                        GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(16, ELabel.ELTitleTicketAcc)

                    Case ESaleBookGrpCriteria.ESBGCDate
                        GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(16, ELabel.ELTitleDate)

                    Case ESaleBookGrpCriteria.ESBGCPriceGroup
                        GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(16, ELabel.ELTitlePriceGroup)

                    Case ESaleBookGrpCriteria.ESBGCShift
                        GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(16, ELabel.ELTitleShift)

                    Case ESaleBookGrpCriteria.ESBGCUser
                        GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(16, ELabel.ELTitleUser)

                    Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                        GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(16, ELabel.ELTitleCashDeskModel)

                    Case ESaleBookGrpCriteria.ESBGCCashdesk
                        GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(16, ELabel.ELTitleCashDesk)

                    Case ESaleBookGrpCriteria.ESBGCContractCustomer
                        GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(16, ELabel.ELTitleContractcustomer)

                    Case ESaleBookGrpCriteria.ESBGCUnit
                        GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(16, ELabel.ELTitleUnit)

                    Case ESaleBookGrpCriteria.ESBGCProductCustomerUnit
                        GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(16, ELabel.ELTitleProdCustUnit)

                    Case ESaleBookGrpCriteria.ESBGCStatGroup
                        GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(16, ELabel.ELTitleStats)

                    Case ESaleBookGrpCriteria.ESBGCStartValidity
                        GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(16, ELabel.ELTitleValidity)

                    Case ESaleBookGrpCriteria.ESBGCContractCustomerType
                        GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(16, ELabel.ELTitleContractCustomerType)

                    Case ESaleBookGrpCriteria.ESBGCContract
                        GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(16, ELabel.ELTitleContract)

                    Case ESaleBookGrpCriteria.ESBGCContractType
                        GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(16, ELabel.ELTitleContractType)

                    Case ESaleBookGrpCriteria.ESBGCVoucher
                        GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(16, ELabel.ELTitleVoucher)

                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCTicketPrice
                        GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(16, ELabel.ELTitleTicketPrice)

                End Select

                ' Later groupings add their part only when nbgrp reaches them.
                If nbgrp >= 2 Then

                    Select Case grp2
                        Case ESaleBookGrpCriteria.ESBGCTime
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(16, ELabel.ELTitle2)

                        Case ESaleBookGrpCriteria.ESbGCProduct
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleProd2)

                        Case ESaleBookGrpCriteria.ESBGCCustomer
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleCust2)

                        Case ESaleBookGrpCriteria.ESBGCProductCustomer
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleProdCust2)

                        Case ESaleBookGrpCriteria.ESBGCTicket
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleTicket2)

                        Case ESaleBookGrpCriteria.ESBGCTicketType
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleTicketType2)

                        Case ESaleBookGrpCriteria.ESBGCTicketacc
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleTicketAcc2)

                        Case ESaleBookGrpCriteria.ESBGCDate
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleDate2)

                        Case ESaleBookGrpCriteria.ESBGCPriceGroup
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(16, ELabel.ELTitlePriceGroup2)

                        Case ESaleBookGrpCriteria.ESBGCShift
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleShift2)

                        Case ESaleBookGrpCriteria.ESBGCUser
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleUser2)

                        Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleCashDeskModel2)

                        Case ESaleBookGrpCriteria.ESBGCCashdesk
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleCashDesk2)

                        Case ESaleBookGrpCriteria.ESBGCContractCustomer
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleContractcustomer2)

                        Case ESaleBookGrpCriteria.ESBGCUnit
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleUnit2)

                        Case ESaleBookGrpCriteria.ESBGCProductCustomerUnit
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleProdCustUnit2)

                        Case ESaleBookGrpCriteria.ESBGCStatGroup
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleStats2)

                        Case ESaleBookGrpCriteria.ESBGCStartValidity
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleValidity2)

                        Case ESaleBookGrpCriteria.ESBGCContractCustomerType
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleContractCustomerType2)

                        Case ESaleBookGrpCriteria.ESBGCContract
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleContract2)

                        Case ESaleBookGrpCriteria.ESBGCContractType
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleContractType2)

                        Case ESaleBookGrpCriteria.ESBGCVoucher
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleVoucher2)

                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCTicketPrice
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleTicketPrice2)

                    End Select
                End If

                If nbgrp >= 3 Then

                    Select Case grp3
                        Case ESaleBookGrpCriteria.ESBGCTime
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(16, ELabel.ELTitle2)

                        Case ESaleBookGrpCriteria.ESbGCProduct
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleProd2)

                        Case ESaleBookGrpCriteria.ESBGCCustomer
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleCust2)

                        Case ESaleBookGrpCriteria.ESBGCProductCustomer
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleProdCust2)

                        Case ESaleBookGrpCriteria.ESBGCTicket
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleTicket2)

                        Case ESaleBookGrpCriteria.ESBGCTicketType
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleTicketType2)

                        Case ESaleBookGrpCriteria.ESBGCTicketacc
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleTicketAcc2)

                        Case ESaleBookGrpCriteria.ESBGCDate
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleDate2)

                        Case ESaleBookGrpCriteria.ESBGCPriceGroup
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(16, ELabel.ELTitlePriceGroup2)

                        Case ESaleBookGrpCriteria.ESBGCShift
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleShift2)

                        Case ESaleBookGrpCriteria.ESBGCUser
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleUser2)

                        Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleCashDeskModel2)

                        Case ESaleBookGrpCriteria.ESBGCCashdesk
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleCashDesk2)

                        Case ESaleBookGrpCriteria.ESBGCContractCustomer
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleContractcustomer2)

                        Case ESaleBookGrpCriteria.ESBGCUnit
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleUnit2)

                        Case ESaleBookGrpCriteria.ESBGCProductCustomerUnit
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleProdCustUnit2)

                        Case ESaleBookGrpCriteria.ESBGCStatGroup
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleStats2)

                        Case ESaleBookGrpCriteria.ESBGCStartValidity
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleValidity2)

                        Case ESaleBookGrpCriteria.ESBGCContractCustomerType
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleContractCustomerType2)

                        Case ESaleBookGrpCriteria.ESBGCContract
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleContract2)

                        Case ESaleBookGrpCriteria.ESBGCContractType
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleContractType2)

                        Case ESaleBookGrpCriteria.ESBGCVoucher
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleVoucher2)

                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCTicketPrice
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleTicketPrice2)

                    End Select
                End If

                ' The detail suffix is added only to a title built from the groupings.
                If Detail = True Then GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(16, ELabel.ELTitleDetail)

            Else
                ' Without DetailGroup the groupings play no part in the title.
                GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(16, ELabel.ELTitleSimple)
            End If
        Else
            GRI.CR.ReportTitle = RTitle.Value
        End If
        ' The window shows the same text as the report title.
        GRI.CR.WindowTitle = GRI.CR.ReportTitle

        Dim CiF As Short
        Dim CiR As String
        Dim EchelleF As Short

        ' Base slot for every formula set here. Offsets 0 to 21 give slots 6 to 27, which stay
        ' clear of the 0 to 4 used by Header.
        EchelleF = 6

        CiF = EchelleF + 0
        ' Each formula is written as name='text', with the message text passed through VBtoCR.
        CiR = "FGH1Quantity='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(16, ELabel.ELQuantity)) & "'"
        GRI.CR.FFormulas(CiF) = CiR

        CiF = EchelleF + 1
        CiR = "FGH1Amount='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(16, ELabel.ELAmount)) & "'"
        GRI.CR.FFormulas(CiF) = CiR

        CiF = EchelleF + 2
        CiR = "FGF1Total='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(16, ELabel.ELTotal)) & "'"
        GRI.CR.FFormulas(CiF) = CiR

        CiF = EchelleF + 3
        CiR = "FRFGeneral='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(16, ELabel.ELGeneral)) & "'"
        GRI.CR.FFormulas(CiF) = CiR

        Dim TmpStr As String
        ' The currency code gets a blank on the side facing the amount. With WithBlank and
        ' SymbolFirst, EUR becomes "EUR "; with WithBlank alone it becomes " EUR".
        TmpStr = GDataGDGlobal_definst.GD.MainCurrency.CodeAlpha.VBtoCR

        If GDataGDGlobal_definst.GD.MainCurrency.WithBlank.Value Then
            If GDataGDGlobal_definst.GD.MainCurrency.SymbolFirst.Value Then
                TmpStr = TmpStr & " "
            Else
                TmpStr = " " & TmpStr
            End If
        End If

        CiF = EchelleF + 4
        CiR = "FCodeAlpha='" & TmpStr & "'"
        GRI.CR.FFormulas(CiF) = CiR

        CiF = EchelleF + 5
        CiR = "FFormat='" & GDataGDGlobal_definst.GD.MainCurrency.CFormat.VBtoCR & "'"
        GRI.CR.FFormulas(CiF) = CiR

        ' Without a rate the three second-currency formulas are skipped. MakeThePrint is
        ' reassigned by the configuration read below, so a missing rate does not stop printing.
        If Not GDataGDGlobal_definst.GD.SecondCurrency Is Nothing Then
            MakeThePrint = GDataGDGlobal_definst.GD.MainCurrency.FindConvertRateIn(GDataGDGlobal_definst.GD.SecondCurrency, ctt)

            If MakeThePrint Then
                CiF = EchelleF + 6
                CiR = "FSecondCodeAlpha=' " & GDataGDGlobal_definst.GD.SecondCurrency.CodeAlpha.VBtoCR & "'"
                GRI.CR.FFormulas(CiF) = CiR

                CiF = EchelleF + 7
                CiR = "FSecondFormat='" & GDataGDGlobal_definst.GD.SecondCurrency.CFormat.VBtoCR & "'"
                GRI.CR.FFormulas(CiF) = CiR

                CiF = EchelleF + 8
                ' The rate is rounded to 8 decimals before it is quoted.
                CiR = "FSecondRate='" & GBasicGBGlobal_definst.GB.RoundDouble(ctt.Value, 8) & "'"
                GRI.CR.FFormulas(CiF) = CiR
            End If

        End If

        ' Date and start-validity groupings are flagged per column. The flags for grp2 and grp3
        ' are computed whatever nbgrp is.
        If grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Or grp1 = ESaleBookGrpCriteria.ESBGCStartValidity Then
            GRI.CR.FFormulas(EchelleF + 9) = "FIsDate='1'"
        Else
            GRI.CR.FFormulas(EchelleF + 9) = "FIsDate='0'"
        End If

        If grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Or grp2 = ESaleBookGrpCriteria.ESBGCStartValidity Then
            GRI.CR.FFormulas(EchelleF + 10) = "FIsDate2='1'"
        Else
            GRI.CR.FFormulas(EchelleF + 10) = "FIsDate2='0'"
        End If

        If grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Or grp3 = ESaleBookGrpCriteria.ESBGCStartValidity Then
            GRI.CR.FFormulas(EchelleF + 11) = "FIsDate3='1'"
        Else
            GRI.CR.FFormulas(EchelleF + 11) = "FIsDate3='0'"
        End If

        ' Str puts a leading space before non-negative numbers and Trim removes it: 2 becomes "
        ' 2", then "2".
        GRI.CR.FFormulas(EchelleF + 12) = "FNbGrp='" & Trim(Str(nbgrp)) & "'"

        ' Detail chooses the "Report" entry and its column captions, while the simple case chooses
        ' "ReportSimple" and uses slot 19 for the DetailGroup flag instead. COFile receives the
        ' file name from either entry.
        If Detail Then
            MakeThePrint = Config.ReadString("ReportRefUnitBook", "Report", String.Empty, COFile, False)

            ' 46, 41, 42 and 43 are the ELPriceGroup, ELTicket, ELLabel and ELPrice message
            ' numbers.
            GRI.CR.FFormulas(EchelleF + 13) = "FGH1PriceGroupCode='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(16, 46)) & "'"
            GRI.CR.FFormulas(EchelleF + 14) = "FGH1Ticket='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(16, 41)) & "'"
            GRI.CR.FFormulas(EchelleF + 15) = "FGH1Label='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(16, 42)) & "'"
            GRI.CR.FFormulas(EchelleF + 16) = "FGH1Price='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(16, 43)) & "'"

        Else
            MakeThePrint = Config.ReadString("ReportRefUnitBook", "ReportSimple", String.Empty, COFile, False)

            GRI.CR.FFormulas(EchelleF + 13) = "FDetailGroup='" & IIf(DetailGroup, 1, 0) & "'"

        End If
        ' Without a report file name nothing further is set and no report starts.
        If Not MakeThePrint Then Exit Sub

        ' The report file sits under G7Path.
        GRI.CR.ReportFileName = GBasicGBGlobal_definst.GB.G7Path & "\" & COFile

        If Not CalendarCode Is Nothing Then
            ' The calendar code is quoted as it stands, and an empty value is used when there is
            ' none.
            GRI.CR.FFormulas(EchelleF + 17) = "FCalendarCode='" & CalendarCode.Value & "'"
        Else
            GRI.CR.FFormulas(EchelleF + 17) = "FCalendarCode=''"
        End If
        ' Ticket-price groupings are flagged per column, and those columns carry codes formatted
        ' as fixed-width numbers.
        GRI.CR.FFormulas(EchelleF + 18) = "FIsNum1='" & IIf(grp1 = (GDeclaration.ESaleBookGrpCriteria.ESBGCTicketPrice), "1", "0") & "'"
        GRI.CR.FFormulas(EchelleF + 19) = "FIsNum2='" & IIf(grp2 = (GDeclaration.ESaleBookGrpCriteria.ESBGCTicketPrice), "1", "0") & "'"
        GRI.CR.FFormulas(EchelleF + 20) = "FIsNum3='" & IIf(grp3 = (GDeclaration.ESaleBookGrpCriteria.ESBGCTicketPrice), "1", "0") & "'"
        ' Tells the report on which side of the amount the main currency symbol goes.
        GRI.CR.FFormulas(EchelleF + 21) = "FSymbolPlace='" & IIf(GDataGDGlobal_definst.GD.MainCurrency.SymbolFirst.Value, "Before", "After") & "'"


        GRI.CR.Destination = destination
        ' Destination and window state are set before InitCR, and Action is set last, after every
        ' slot has been written.
        GRI.CR.WindowState = System.Windows.Forms.FormWindowState.Maximized

        GRI.InitCR()
        GRI.CR.Action = 1

    End Sub

    ''' <summary>
    ''' Fills the report header: print time and season, company, date range or calendar code,
    ''' reference unit, and a summary line for each criteria set. It calls GRI.CR.Reset first, so it
    ''' must run before Edit.
    ''' </summary>
    Public Sub Header(ByRef Company As GCompany, ByRef companys As String, ByRef SRefUnit As String, ByRef Stats As GCollectionGCriteria, ByRef shifts As GCollectionGCriteria, ByRef Users As GCollectionGCriteria, ByRef CDMs As GCollectionGCriteria, ByRef CDs As GCollectionGCriteria, ByRef Tickets As GCollectionGCriteria, ByRef Units As GCollectionGCriteria, ByRef ProductTypes As GCollectionGCriteria, ByRef CustomerTypes As GCollectionGCriteria, ByRef Validities As GCollectionGCriteria, ByRef Types As GCollectionGCriteria, ByRef Accs As GCollectionGCriteria, ByRef PGs As GCollectionGCriteria, ByRef CCs As GCollectionGCriteria, ByRef Vouchs As GCollectionGCriteria, ByRef TCCs As GCollectionGCriteria, ByRef TCs As GCollectionGCriteria, ByRef Cs As GCollectionGCriteria, ByRef VDs As GCollectionGCriteria, ByRef Amounts As GCollectionGCriteria, ByRef OperationTypes As GCollectionGCriteria, ByVal Deposits As GCollectionGCriteria, ByRef DateDeb As GBDate, ByRef DateEnd As GBDate, ByRef CalendarCode As GBString)
        GRI.CR.Reset()

        'FRHNow
        ' Add also the active season label in FRHNow formula
        GRI.CR.FFormulas(0) = "FRHNow='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(1, 0)) & " " & Now & " - " & GBasicGBGlobal_definst.GB.VBtoCR(GBasicGBGlobal_definst.GB.ActiveSeasonLabel) & "'"

        'FRHEditComp
        GRI.CR.FFormulas(1) = "FRHEditComp='" & Company.Name.VBtoCR & " (" & Company.Code.VBtoCR & ")'"

        ' A calendar run writes its code into slot 2 in place of the begin date and does not set
        ' slot 3.
        If CalendarCode Is Nothing Then
            'FRHBeginDate
            GRI.CR.FFormulas(2) = "FRHBeginDate='" & GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(16, ELabel.ELBeginDate), TABU) & ": " & DateDeb.DateFormatString & "'"

            'FRHEndDate
            GRI.CR.FFormulas(3) = "FRHEndDate='" & GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(16, ELabel.ELEndDate), TABUP) & ": " & DateEnd.DateFormatString & "'"
        Else
            'FRHCalendarCode
            GRI.CR.FFormulas(2) = "FRHBeginDate='" & GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(16, ELabel.ECalendar), TABU) & ": " & CalendarCode.Value & "'"

        End If

        ' The reference unit label starts with a space inside the quotes.
        GRI.CR.FFormulas(4) = "FGH1RefUnit=' " & GBasicGBGlobal_definst.GB.VBtoCR(SRefUnit) & "'"

        ' The filter summary is cleared, then each criteria set is added in a fixed order. TCs is
        ' the only set passed True, and the reference unit goes through the overload that takes a
        ' plain string.
        GGlobal.ClearReportFilter()

        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(16, ELabel.ELHShift), TABU) & ": ", shifts, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(16, ELabel.ELHUser), TABU) & ": ", Users, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(16, ELabel.ELHCashDeskModel), TABU) & ": ", CDMs, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(16, ELabel.ELHCashDesk), TABU) & ": ", CDs, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(16, ELabel.ELHTicket), TABU) & ": ", Tickets, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(16, ELabel.ELHProductType), TABU) & ": ", ProductTypes, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(16, ELabel.ELHCustomerType), TABU) & ": ", CustomerTypes, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(16, ELabel.ELHUnit), TABU) & ": ", Units, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(16, ELabel.ELHValidity), TABU) & ": ", Validities, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(16, ELabel.ELHAccGrp), TABU) & ": ", Accs, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(16, ELabel.ELHtype), TABU) & ": ", Types, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(16, ELabel.ELHPG), TABU) & ": ", PGs, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(16, ELabel.ELHCC), TABU) & ": ", CCs, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(16, ELabel.ELHTCC), TABU) & ": ", TCCs, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(16, ELabel.ELHTC), TABU) & ": ", TCs, True)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(16, ELabel.ELHC), TABU) & ": ", Cs, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(16, ELabel.ELStartValidity), TABU) & ": ", VDs, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(16, ELabel.ELHAmount), TABU) & ": ", Amounts, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(16, ELabel.ELHStats), TABU) & ": ", Stats, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(16, ELabel.ELHVoucher), TABU) & ": ", Vouchs, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(16, ELabel.ELHDeposit), TABU) & ": ", Deposits, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(16, ELabel.ELHRefUnit), TABU) & ": ", SRefUnit)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(16, ELabel.ELOpeType), TABU) & ": ", OperationTypes, False)

    End Sub

    ''' <summary>
    ''' After this runs, Make and FillData would find Col2, Col4, Col6, the three group label lists
    ''' and Ts set to Nothing, so it belongs only at the end of the object's use.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()

        Col2 = Nothing
        Col4 = Nothing
        Col6 = Nothing

        TicketTypes = Nothing
        TicketAccs = Nothing
        TicketStats = Nothing

        Ts = Nothing
    End Sub

End Class
