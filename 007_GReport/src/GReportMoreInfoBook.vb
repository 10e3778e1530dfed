' Builds the data and viewer settings for a sales report grouped by the extra information values
' recorded on sale entries. Make clears earlier GRMoreInfoBook records and runs one aggregated SQL
' query over SaleOperation, CashState and one SaleMoreInfo alias per requested info. It then
' filters each row in code by period, ticket attributes, group collections and contract customers,
' and writes it through a single reused GRMoreInfoBook object; FillData fills up to three
' code/label column pairs for it. Make loads the class-level lookup collections that FillData
' reads, so FillData only works on state prepared by Make in the same call. Header writes header
' and filter formulas on GRI.CR after calling its Reset, and Edit adds title, currency, grouping
' and flag formulas from slot 6 on and opens the report.
Imports GBasic

Public Class GReportMoreInfoBook

    ''' <summary>
    ''' Message numbers looked up in category 15 through MMessage.FindMessage. Edit and FillData
    ''' pass these members, but Header passes the same numbers as literals (for example 18 for
    ''' ELHCompany, 49 for ELHShift, 32 for ECalendar), so renumbering a member changes what Header
    ''' shows unless its literals change too.
    ''' </summary>
    Private Enum Label
        LTitle = 0
        LTitleTime = 1
        LTitleProd = 2
        LTitleCust = 3
        LTitleProdCust = 4
        LTitleTicket = 5
        LTitleTicketType = 6
        LTitlePriceGroup = 7
        LTitleDate = 8
        LQuantity = 9
        LAmount = 10
        LTotal = 11
        LGeneral = 12
        LAmountEuro = 13
        LCompany = 14
        ELBeginDate = 15
        ELEndDate = 16
        ELHTicket = 17
        ELHCompany = 18
        ELHUser = 19
        ELHCashDesk = 20
        ELHCashDeskModel = 21
        ELHtype = 22
        ELHRefUnit = 23
        LTitleRefUnit = 24
        ELContractCustomer = 25
        ELPriceGroup = 26
        LTitleUser = 27
        LTitleCashDeskModel = 28
        LTitleCashDesk = 29
        LTitleContractcustomer = 30
        ELHTicketPrice = 31
        ''' <summary>
        ''' Header's calendar line passes 32 as a literal, matching this member.
        ''' </summary>
        ECalendar = 32
        LMoreInfo = 33
        LAccGroup = 34
        EFRHAccGroup = 35
        LTitleContractCustomerType = 36
        LTitleContract = 37
        LTitleContractType = 38
        ELHTCC = 39
        ELHTC = 40
        ELHC = 41
        ELHStats = 42
        LTitleStatGroup = 43
        ELHUnit = 44
        ELHProductType = 45
        ELHCustomerType = 46
        ELHValidity = 47
        ELTitleShift = 48
        ELHShift = 49
        ''' <summary>
        ''' FillData uses this message as the label of any group column whose ticket could not be
        ''' loaded, whatever the grouping criterion of that level.
        ''' </summary>
        ETicketNotFoundMessage = 50
        ''' <summary>
        ''' Edit uses ELTitleValidity when the first grouping level is start validity and
        ''' ELTitleValidity2 when the second or third level is.
        ''' </summary>
        ELTitleValidity = 51
        ELTitleValidity2 = 52
    End Enum

    ''' <summary>
    ''' Second argument of Tabul in Header: TABU for every filter line, TABUC for the company,
    ''' begin-date and calendar lines, and TABUP only for the end-date line.
    ''' </summary>
    Private Const TABU As Short = 25
    Private Const TABUP As Short = 8
    Private Const TABUC As Short = 15

    ''' <summary>
    ''' Label collections for grouping levels one, two and three. Make rebuilds each with
    ''' MakeColLabel only when that level is used in detail mode, and FillData receives it as
    ''' LabelList for cases whose label is looked up by key.
    ''' </summary>
    Private Col3, Col5, Col7 As New GCollectionGBString

    ''' <summary>
    ''' Filled together by MakeInfoLists on every run and used by the info-text loop in Make for a
    ''' two-step label lookup, first by info code and then by code, label and value.
    ''' </summary>
    Private InfoListCodes As New GCollectionGBString
    Private InfoListLabels As New GCollectionGBString

    ''' <summary>
    ''' Group labels keyed by ticket company, ticket code and minimum unit joined without separator;
    ''' MakeGroupLabel fills each only when its grouping is requested (TicketTypes also when a Types
    ''' filter exists), and FillData reads them for the type, accounting-group and statistics-group
    ''' columns.
    ''' </summary>
    Private TicketTypes As New GCollectionGBString
    Private TicketAccs As New GCollectionGBString
    ''' <summary>
    ''' Contract customers looked up by trimmed ContractCustomerCode. Make replaces it with an empty
    ''' collection at each call and fills it through MakeContractCustomer only when a contract
    ''' grouping or contract filter is present.
    ''' </summary>
    Private Clients As New GCollectionGCustomer
    Private TicketStats As New GCollectionGBString
    ''' <summary>
    ''' Reference-unit factors keyed by unit code, a bar, then either the usage as two digits or two
    ''' asterisks. It is assigned by MakeRefUnits only when refUnit is set and read only under the
    ''' same condition.
    ''' </summary>
    Private RefUnits As Dictionary(Of String, Double)

    ''' <summary>
    ''' Returns True at once when nbInfos is 0 (after clearing earlier records), and otherwise True
    ''' only if the query, every loading step and every record write succeed. It returns False when
    ''' the calendar periods cannot be built, when a loading step fails, or as soon as one record
    ''' cannot be added. nbInfos sets how many SaleMoreInfo aliases SM1 to SMn are joined and how
    ''' many Info/MICode column pairs each row carries.
    ''' </summary>
    Public Function Make(ByRef Company As GBString, ByRef Infos As GCollectionGCriteria, ByRef nbInfos As Short, ByRef Stats As GCollectionGCriteria, ByRef shifts As GCollectionGCriteria, ByRef Users As GCollectionGCriteria, ByRef Tickets As GCollectionGCriteria, ByRef Units As GCollectionGCriteria, ByRef ProductTypes As GCollectionGCriteria, ByRef CustomerTypes As GCollectionGCriteria, ByRef Validities As GCollectionGCriteria, ByRef Accs As GCollectionGCriteria, ByRef CDs As GCollectionGCriteria, ByRef PVs As GCollectionGCriteria, ByRef Types As GCollectionGCriteria, ByRef CCs As GCollectionGCriteria, ByRef TCCs As GCollectionGCriteria, ByRef TCs As GCollectionGCriteria, ByRef Cs As GCollectionGCriteria, ByRef PGs As GCollectionGCriteria, ByRef TicketPrices As GCollectionGCriteria, ByRef DateDeb As GBDate, ByRef DateEnd As GBDate, ByRef grp1 As GDeclaration.ESaleBookGrpCriteria, ByRef grp2 As GDeclaration.ESaleBookGrpCriteria, ByRef grp3 As GDeclaration.ESaleBookGrpCriteria, ByRef DetailGroup As Boolean, ByRef RefInfoBefore As Boolean, ByRef refUnit As Boolean, ByRef CalendarCode As GBString, ByVal StatusBar As GUI.GStatusBar) As Boolean

        ' One record object is reused for every row written, so its fields carry over from row to
        ' row unless reassigned.
        Dim GrB As New GRMoreInfoBook
        Dim Client As GCustomer

        Dim NoInfo As Short
        Dim TicketLabel As New GBString
        Dim MILabel As New GBString
        Dim MySQL As String
        Dim ret As Boolean
        Dim TotalAmount As Double
        Dim MyRs As GMDBResultSet = Nothing
        ' Passed with each row's accounting date to FindSalePeriod when a calendar is used; its
        ' start date, end date and type code are copied into every written record.
        Dim Period As New GData.GPeriod
        Dim sql As String = String.Empty

        ' Tells FillData whether the ticket was loaded; it is set for every row that reaches the
        ' ticket lookup.
        Dim TicketFound As Boolean
        Dim TMMFilterFound As Boolean
        Dim TMMDateFilterFound As Boolean
        Dim AccDate As New GBDate
        Dim nbGrp As Integer
        Dim Ticket As GData.GTicket
        Dim NbTotal As Integer
        Dim HasStatCrit As Boolean
        Dim HasContract2 As Boolean
        Dim HasContractType As Boolean
        Dim HaveContract As Boolean
        ' Filled by MakeTS with entries keyed by company, ticket code and minimum unit; membership
        ' in it decides whether a row passes the accounting, type and statistics filters.
        Dim TS As New GCollectionGBString
        Dim M As String
        Dim MI As String

        'on en profite pour récupérer le nombre de groupements
        nbGrp = GiveNbGrp(grp1, grp2, grp3)

        ' Both flags start True, so a row is kept unless a filter step clears one; the row loop
        ' sets them True again for each row.
        TMMFilterFound = True
        TMMDateFilterFound = True

        ' Fresh collection on each run, so customers loaded by an earlier call never take part in
        ' this call's contract checks.
        Clients = New GCollectionGCustomer

        ' Earlier records are deleted before the nbInfos check, so a call with no info criteria
        ' still leaves an empty result instead of the previous report's records.
        Call MRMoreInfoBook.DeleteAllGRMoreInfoBook(True)

        ' With no info to join there is no SM1 alias for the query, so Make stops here and reports
        ' success with no records.
        If nbInfos = 0 Then
            Make = True
            Exit Function
        End If


        ' Progress text goes into slot 1 of the status bar; the row loop later shows a running
        ' count in the same slot.
        StatusBar.State(1, MMessage.FindMessage(0, 0) & "...")

        ' When a calendar is given, MakeTMPPeriods receives sql, whose text is appended later in
        ' place of the DateDeb/DateEnd range; if it fails, Make exits and returns its default
        ' False.
        If CalendarCode IsNot Nothing Then
            ret = MakeTMPPeriods(Company, CalendarCode, sql)
            If Not ret Then Exit Function
        End If

        ' These four flags decide whether MakeContractCustomer runs and whether rows are checked
        ' against Clients; each is True when any of the three grouping levels equals its
        ' criterion.
        HaveContract = grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomer Or grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomer Or grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomer

        HasContractType = grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomerType Or grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomerType Or grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomerType

        HasContract2 = grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCContract Or grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCContract Or grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCContract

        ' HasStatCrit is True when a level groups by ESBGCContractType; statistics-group grouping
        ' is served by MakeGroupLabel and TicketStats instead.
        HasStatCrit = grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCContractType Or grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCContractType Or grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCContractType

        'Creation de la requete MySQL
        MySQL = " SELECT S.CompanyCode" _
                & ", SUM(SM1.Quantity) AS Quantity" _
                & ", SUM(S.ticketPrice*SM1.Quantity) AS Amount" _
                & ", S.ContractCustomerCode" _
                & ", S.TicketCompanyCode, S.TicketCode, S.TicketMinUnit, S.TicketUsage"

        '----7
        If refUnit Then
            ' With reference units, usage is selected again; the ticket code is added here only
            ' when Types is Nothing, because the next block adds it whenever Types is set.
            MySQL = MySQL & ", S.TicketUsage"
            If Types Is Nothing Then
                MySQL = MySQL & ", S.TicketCode"
            End If
        End If

        ' Any of the accounting, type or statistics filters needs ticket code and minimum unit,
        ' the parts of the TS lookup key built in the row loop.
        If Accs IsNot Nothing Or Types IsNot Nothing Or Stats IsNot Nothing Then
            MySQL = MySQL _
                       & ", S.TicketMinUnit" _
                       & ", S.TicketCode"
        End If

        ' AccountingDate is needed by FindSalePeriod when a calendar is used and by FillData for
        ' date or start-validity grouping in detail mode; the GROUP BY adds the same column under
        ' the same condition.
        If CalendarCode IsNot Nothing Or (DetailGroup And (grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Or grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Or grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Or grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCStartValidity Or grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCStartValidity Or grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCStartValidity)) Then
            MySQL = MySQL & ",CS.AccountingDate as AccountingDate"
        End If

        ' Each used level adds the columns FillData reads for its criterion. These three Select
        ' blocks are mirrored in the GROUP BY part further down and must change together with it,
        ' since every non-aggregated selected column has to appear in the grouping.
        If DetailGroup Then

            Select Case grp1
                ' Time and ticket grouping need code, usage and minimum unit; with refUnit only
                ' the minimum unit is added here, since the refUnit block already selected usage.
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCTime, GDeclaration.ESaleBookGrpCriteria.ESBGCTicket
                    If Not refUnit Then
                        MySQL = MySQL & ", S.TicketCode, S.TicketUsage, S.TicketMinUnit"
                    Else
                        MySQL = MySQL & ", S.TicketMinUnit"
                    End If
                ' Product and customer grouping read their types from the loaded ticket, so only
                ' the ticket code may be needed, and it is added only when neither the refUnit
                ' block nor the Types block already brought it in.
                Case GDeclaration.ESaleBookGrpCriteria.ESbGCProduct, GDeclaration.ESaleBookGrpCriteria.ESBGCCustomer, GDeclaration.ESaleBookGrpCriteria.ESBGCProductCustomer
                    If (Not refUnit) And (Types Is Nothing) Then MySQL = MySQL & ", S.TicketCode"
                ' This condition is True as soon as any one of the three filters is Nothing; it
                ' then adds the minimum unit and, without refUnit, the ticket code.
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCTicketType, GDeclaration.ESaleBookGrpCriteria.ESBGCTicketacc
                    If Types Is Nothing Or Accs Is Nothing Or Stats Is Nothing Then
                        MySQL = MySQL & ", S.TicketMinUnit"
                        If Not refUnit Then
                            MySQL = MySQL & ", S.TicketCode"
                        End If
                    End If
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCPriceGroup
                    MySQL = MySQL & ", S.PriceGroupCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                    ' Builds the shift key by concatenating trimmed text of accounting date, cash
                    ' desk, cash desk model, user and position number, with a space then dashes:
                    ' date D, desk C2, model M1, user U5 and position 3 give 'D C2-M1-U5-3'.
                    ' FillData reads it back through the Shift alias.
                    MySQL = MySQL & "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate")) & "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber")) & " AS [Shift]"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                    MySQL = MySQL & ", CS.UserCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                    MySQL = MySQL & ", CS.CashDeskModelCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                    MySQL = MySQL & ", CS.CashDeskCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCStartValidity
                    ' FillData reads StartValidityDate for start-validity grouping and turns it
                    ' into both code and label.
                    MySQL = MySQL & ", S.StartValidityDate"
            End Select

            ' The second and third levels repeat the first level's cases but are skipped when
            ' GiveNbGrp reports fewer levels, so an unused grp2 or grp3 value adds no column.
            If nbGrp >= 2 Then
                Select Case grp2
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCTime, GDeclaration.ESaleBookGrpCriteria.ESBGCTicket
                        If Not refUnit Then
                            MySQL = MySQL & ", S.TicketCode, S.TicketUsage, S.TicketMinUnit"
                        Else
                            MySQL = MySQL & ", S.TicketMinUnit"
                        End If
                    Case GDeclaration.ESaleBookGrpCriteria.ESbGCProduct, GDeclaration.ESaleBookGrpCriteria.ESBGCCustomer, GDeclaration.ESaleBookGrpCriteria.ESBGCProductCustomer
                        If (Not refUnit) And (Types Is Nothing) Then MySQL = MySQL & ", S.TicketCode"
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCTicketType, GDeclaration.ESaleBookGrpCriteria.ESBGCTicketacc
                        If Types Is Nothing Or Accs Is Nothing Or Stats Is Nothing Then
                            MySQL = MySQL & ", S.ticketMinUnit"
                            If Not refUnit Then
                                MySQL = MySQL & ", S.TicketCode"
                            End If
                        End If
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCPriceGroup
                        MySQL = MySQL & ", S.PriceGroupCode"
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                        MySQL = MySQL & "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate")) & "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber")) & " AS [Shift]"
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                        MySQL = MySQL & ", CS.UserCode"
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                        MySQL = MySQL & ", CS.CashDeskModelCode"
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                        MySQL = MySQL & ", CS.CashDeskCode"
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCStartValidity
                        MySQL = MySQL & ", S.StartValidityDate"
                End Select
            End If


            ' Third level, with the same cases, only when three levels are in use.
            If nbGrp >= 3 Then
                Select Case grp3
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCTime, GDeclaration.ESaleBookGrpCriteria.ESBGCTicket
                        If Not refUnit Then
                            MySQL = MySQL & ", S.TicketCode, S.TicketUsage, S.TicketMinUnit"
                        Else
                            MySQL = MySQL & ", S.TicketMinUnit"
                        End If
                    Case GDeclaration.ESaleBookGrpCriteria.ESbGCProduct, GDeclaration.ESaleBookGrpCriteria.ESBGCCustomer, GDeclaration.ESaleBookGrpCriteria.ESBGCProductCustomer
                        If (Not refUnit) And (Types Is Nothing) Then MySQL = MySQL & ", S.TicketCode"
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCTicketType, GDeclaration.ESaleBookGrpCriteria.ESBGCTicketacc
                        If Types Is Nothing Or Accs Is Nothing Or Stats Is Nothing Then
                            MySQL = MySQL & ", S.TicketMinUnit"
                            If Not refUnit Then
                                MySQL = MySQL & ", S.TicketCode"
                            End If
                        End If
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCPriceGroup
                        MySQL = MySQL & ", S.PriceGroupCode"
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                        MySQL = MySQL & "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate")) & "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber")) & " AS [Shift]"
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                        MySQL = MySQL & ", CS.UserCode"
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                        MySQL = MySQL & ", CS.CashDeskModelCode"
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                        MySQL = MySQL & ", CS.CashDeskCode"
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCStartValidity
                        MySQL = MySQL & ", S.StartValidityDate"
                End Select
            End If
        End If


        ' One Info and MICode pair per alias, named by number: with nbInfos 2 the row carries
        ' Info1, MICode1, Info2 and MICode2, which the row loop reads by these names.
        For NoInfo = 1 To nbInfos
            MySQL = MySQL & ", SM" & NoInfo & ".Info AS Info" & NoInfo & ", SM" & NoInfo & ".MoreInfoCode AS MICode" & NoInfo
        Next

        ' Comma-separated tables: all join conditions are in the WHERE clause below, so any added
        ' table needs its join conditions added there as well.
        MySQL = MySQL & " FROM SaleOperation AS S, CashState AS CS, SaleMoreInfo AS SM1"

        ' Extra SaleMoreInfo aliases start at 2 because SM1 is already in the FROM list.
        For NoInfo = 2 To nbInfos
            MySQL = MySQL & ", SaleMoreInfo AS SM" & NoInfo
        Next

        ' Only sales whose ticket belongs to the given company are read; VBtoSQLEgal is appended
        ' directly after the column name, so it supplies the comparison operator together with the
        ' value.
        MySQL = MySQL & " WHERE S.TicketCompanyCode " & Company.VBtoSQLEgal

        ' Ties each sale to its cash state by company and internal reference; the cash state
        ' carries the accounting date, user, cash desk, model and position used by filters and
        ' grouping.
        MySQL = MySQL & " AND CS.CompanyCode=S.CompanyCode"
        MySQL = MySQL & " AND CS.InternalRef=S.CashState_InternalRef"

        ' Without a calendar, the accounting date must lie between DateDeb and DateEnd, both
        ' bounds included.
        If CalendarCode Is Nothing Then
            MySQL = MySQL & " AND CS.AccountingDate >= " & DateDeb.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
            MySQL = MySQL & " AND CS.AccountingDate <= " & DateEnd.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
        Else
            MySQL = MySQL & sql
        End If

        ' SM1 is joined to the sale by company, cash-state reference and sale reference; the
        ' summed Quantity and the Amount both use SM1.Quantity, not a sale column.
        MySQL = MySQL & " AND S.CompanyCode = SM1.SaleOperation_CompanyCode"
        MySQL = MySQL & " AND S.CashState_InternalRef = SM1.SaleOperation_cashStateRef"
        MySQL = MySQL & " AND S.InternalRef = SM1.SaleOperation_InternalRef"

        ' Every further alias must describe the same sale and the same NumOrder as SM1, so one
        ' result row gathers the info values recorded under a single NumOrder instead of crossing
        ' values from different NumOrders.
        For NoInfo = 2 To nbInfos
            MySQL = MySQL & " AND SM1.SaleOperation_CompanyCode =SM" & NoInfo & ".SaleOperation_CompanyCode"
            MySQL = MySQL & " AND SM1.SaleOperation_CashStateRef =SM" & NoInfo & ".SaleOperation_cashStateRef"
            MySQL = MySQL & " AND SM1.SaleOperation_InternalRef =SM" & NoInfo & ".SaleOperation_InternalRef"
            MySQL = MySQL & " AND SM1.NumOrder=SM" & NoInfo & ".NumOrder"
        Next

        MySQL = MySQL & MakeMILimit(Infos, False)

        ' The shift filter is compared against the same concatenated expression as the Shift
        ' column, so shift criteria values have to follow that date, desk, model, user and
        ' position form.
        MySQL = MySQL & MakeLimit(shifts, GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate")) & "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber")))

        ' Each MakeLimit call appends a restriction on the named cash-state or price-group column
        ' from its criteria collection.
        MySQL = MySQL & MakeLimit(Users, "CS.UserCode")
        MySQL = MySQL & MakeLimit(CDs, "CS.CashDeskCode")
        MySQL = MySQL & MakeLimit(PVs, "CS.CashDeskModelCode")
        MySQL = MySQL & MakeLimit(PGs, "S.PriceGroupCode")
        ' Ticket criteria go through MakeTicketLimit and contract-customer codes through
        ' MakeCCLimit; Accs, Types, Stats, TCCs, TCs, Cs and the product, customer, unit and
        ' validity filters are not part of the SQL and are applied in the row loop instead.
        MySQL = MySQL & MakeTicketLimit(Tickets)
        MySQL = MySQL & MakeCCLimit(CCs, "S.ContractCustomerCode")
        MySQL = MySQL & MakeNumLimit(TicketPrices, "S.ticketPrice")

        ' The fixed GROUP BY columns match the fixed non-aggregated SELECT columns, so each result
        ' row is one combination of company, contract customer, ticket company, code, minimum
        ' unit, usage and info values, refined by whatever the optional blocks add.
        MySQL = MySQL & " GROUP BY S.CompanyCode, S.ContractCustomerCode" _
                & ", S.TicketCompanyCode, S.TicketCode, S.TicketMinUnit, S.TicketUsage"

        ' Info and code of each alias are grouped so that every distinct info combination stays a
        ' separate row.
        For NoInfo = 1 To nbInfos
            MySQL = MySQL & ", SM" & NoInfo & ".Info, SM" & NoInfo & ".MoreInfoCode"
        Next

        '----5
        If refUnit Then

            ' Usage and code are grouped again here whatever Types holds; columns already in the
            ' base list do not change the grouping.
            MySQL = MySQL & ", S.TicketUsage, S.TicketCode"

        End If

        ' Mirrors the SELECT block for the accounting, type and statistics filters.
        If Accs IsNot Nothing Or Types IsNot Nothing Or Stats IsNot Nothing Then
            MySQL = MySQL _
                       & ", S.ticketMinUnit" _
                       & ", S.TicketCode"
        End If

        ' Same condition as the AccountingDate column in the SELECT.
        If CalendarCode IsNot Nothing Or (DetailGroup And (grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Or grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Or grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Or grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCStartValidity Or grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCStartValidity Or grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCStartValidity)) Then
            MySQL = MySQL & ", CS.AccountingDate"
        End If

        If DetailGroup Then

            Select Case grp1
                ' Here time and ticket levels add all three ticket columns regardless of refUnit;
                ' all three are already in the base list, so the grouped rows stay the same.
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCTime, GDeclaration.ESaleBookGrpCriteria.ESBGCTicket
                    MySQL = MySQL & ", S.TicketCode, S.TicketUsage, S.TicketMinUnit"
                Case GDeclaration.ESaleBookGrpCriteria.ESbGCProduct, GDeclaration.ESaleBookGrpCriteria.ESBGCCustomer, GDeclaration.ESaleBookGrpCriteria.ESBGCProductCustomer
                    If (Not refUnit) And (Types Is Nothing) Then MySQL = MySQL & ", S.TicketCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCTicketType, GDeclaration.ESaleBookGrpCriteria.ESBGCTicketacc
                    If Types Is Nothing Or Accs Is Nothing Or Stats Is Nothing Then
                        MySQL = MySQL & ", S.ticketMinUnit"
                        If Not refUnit Then
                            MySQL = MySQL & ", S.TicketCode"
                        End If
                    End If
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCPriceGroup
                    MySQL = MySQL & ", S.PriceGroupCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                    ' Same shift expression as in the SELECT, repeated without its alias.
                    MySQL = MySQL & "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate")) & "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber"))
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                    MySQL = MySQL & ", CS.UserCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                    MySQL = MySQL & ", CS.CashDeskModelCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                    MySQL = MySQL & ", CS.CashDeskCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCStartValidity
                    MySQL = MySQL & ", S.StartValidityDate"
            End Select

            If nbGrp >= 2 Then
                Select Case grp2
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCTime, GDeclaration.ESaleBookGrpCriteria.ESBGCTicket
                        MySQL = MySQL & ", S.TicketCode, S.TicketUsage, S.TicketMinUnit"
                    Case GDeclaration.ESaleBookGrpCriteria.ESbGCProduct, GDeclaration.ESaleBookGrpCriteria.ESBGCCustomer, GDeclaration.ESaleBookGrpCriteria.ESBGCProductCustomer
                        If (Not refUnit) And (Types Is Nothing) Then MySQL = MySQL & ", S.TicketCode"
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCTicketType, GDeclaration.ESaleBookGrpCriteria.ESBGCTicketacc
                        If Types Is Nothing Or Accs Is Nothing Or Stats Is Nothing Then
                            MySQL = MySQL & ", S.ticketMinUnit"
                            If Not refUnit Then
                                MySQL = MySQL & ", S.TicketCode"
                            End If
                        End If
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCPriceGroup
                        MySQL = MySQL & ", S.PriceGroupCode"
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                        MySQL = MySQL & "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate")) & "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber"))
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                        MySQL = MySQL & ", CS.UserCode"
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                        MySQL = MySQL & ", CS.CashDeskModelCode"
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                        MySQL = MySQL & ", CS.CashDeskCode"
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCStartValidity
                        MySQL = MySQL & ", S.StartValidityDate"
                End Select
            End If


            If nbGrp >= 3 Then
                Select Case grp3
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCTime, GDeclaration.ESaleBookGrpCriteria.ESBGCTicket
                        MySQL = MySQL & ", S.TicketCode, S.TicketUsage, S.TicketMinUnit"
                    Case GDeclaration.ESaleBookGrpCriteria.ESbGCProduct, GDeclaration.ESaleBookGrpCriteria.ESBGCCustomer, GDeclaration.ESaleBookGrpCriteria.ESBGCProductCustomer
                        If (Not refUnit) And (Types Is Nothing) Then MySQL = MySQL & ", S.TicketCode"
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCTicketType, GDeclaration.ESaleBookGrpCriteria.ESBGCTicketacc
                        If Types Is Nothing Or Accs Is Nothing Or Stats Is Nothing Then
                            MySQL = MySQL & ", S.ticketMinUnit"
                            If Not refUnit Then
                                MySQL = MySQL & ", S.TicketCode"
                            End If
                        End If
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCPriceGroup
                        MySQL = MySQL & ", S.PriceGroupCode"
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                        MySQL = MySQL & "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate")) & "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber"))
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                        MySQL = MySQL & ", CS.UserCode"
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                        MySQL = MySQL & ", CS.CashDeskModelCode"
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                        MySQL = MySQL & ", CS.CashDeskCode"
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCStartValidity
                        MySQL = MySQL & ", S.StartValidityDate"
                End Select
            End If
        End If

        ' Runs the query; from here on ret carries success through every loading step, and each
        ' later step runs only while ret is still True.
        ret = GAccountGAGlobal_definst.GA.ExecuteQueryWithResultNoNbr(MySQL, MyRs)

        ' TS is filled only when at least one of the accounting, type or statistics filters is
        ' given, and the row loop consults it under the same condition.
        If ret And Not (Accs Is Nothing And Types Is Nothing And Stats Is Nothing) Then
            ret = MakeTS(Company, Stats, Accs, Types, Tickets, TS)
        End If

        If ret And refUnit Then
            ' MakeRefUnits receives USIdentic and fills RefUnits, which the reference-unit count
            ' below reads.
            ret = MakeRefUnits(Company, GData.GDeclaration.ERefUnit.USIdentic, RefUnits)
        End If

        ' Label collections are rebuilt for each used level before any row is read, so FillData
        ' finds labels for this company and these criteria.
        If ret And DetailGroup Then

            Col3 = New GCollectionGBString
            ret = MakeColLabel(Col3, Company, grp1)

            If nbGrp >= 2 And ret Then
                Col5 = New GCollectionGBString
                ret = MakeColLabel(Col5, Company, grp2)
            End If

            If nbGrp = 3 And ret Then
                Col7 = New GCollectionGBString
                ret = MakeColLabel(Col7, Company, grp3)
            End If

        End If

        If ret Then

            ' Info lists load on every run, since each row's info text uses them even without
            ' detail grouping.
            ret = MakeInfoLists(Company, InfoListCodes, InfoListLabels)

        End If

        If ret And (grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCTicketacc Or grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCTicketacc Or grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCTicketacc) Then    'traitement différent...
            ' Accounting-group labels load only for that grouping; an Accs filter alone is applied
            ' through TS and does not need them.
            ret = MakeGroupLabel(Company, Accs, TicketAccs, GDataGDGlobal_definst.GD.GetGroupTypeCode(GData.GDeclaration.EGroupTypeCode.Acc))
        End If

        ' Type labels load for type grouping and also whenever a Types filter exists.
        If ret And (grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCTicketType Or grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCTicketType Or grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCTicketType Or Types IsNot Nothing) Then
            ret = MakeGroupLabel(Company, Types, TicketTypes, GDataGDGlobal_definst.GD.GetGroupTypeCode(GData.GDeclaration.EGroupTypeCode.Type))
        End If

        If ret And (grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCStatGroup Or grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCStatGroup Or grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCStatGroup) Then
            ' Statistics-group labels load only when a level groups by statistics group.
            ret = MakeGroupLabel(Company, Stats, TicketStats, GDataGDGlobal_definst.GD.GetGroupTypeCode(GData.GDeclaration.EGroupTypeCode.Stat))
        End If

        If ret And (HaveContract Or HasContractType Or HasContract2 Or HasStatCrit Or CCs IsNot Nothing Or TCCs IsNot Nothing Or TCs IsNot Nothing Or Cs IsNot Nothing) Then
            ' Clients is filled when a contract grouping or any contract filter is present; the
            ' row loop applies it under the same condition.
            ret = MakeContractCustomer(Company, Clients, TCCs, TCs, Cs, CCs)
        End If

        '---17
        Dim ProductTypCodes As New List(Of String)
        Dim ProductTypLabels As New List(Of String)
        ' Each ticket-attribute criteria collection is split into parallel code and label lists
        ' that ValidateValueInFilter checks ticket values against.
        GetCodesInCriterion(ProductTypes, ProductTypCodes, ProductTypLabels)

        '---18
        Dim CustomerTypeCodes As New List(Of String)
        Dim CustomerTypeLabels As New List(Of String)
        GetCodesInCriterion(CustomerTypes, CustomerTypeCodes, CustomerTypeLabels)

        '---19
        Dim UnitCodes As New List(Of String)
        Dim UnitLabels As New List(Of String)
        GetCodesInCriterion(Units, UnitCodes, UnitLabels)

        '---20
        Dim ValidityCodes As New List(Of String)
        Dim ValidityLabels As New List(Of String)
        GetCodesInCriterion(Validities, ValidityCodes, ValidityLabels)
        '-----------

        If ret Then

            ' One pass over the aggregated rows; a row rejected by any filter falls through to
            ' MoveNext and produces no record.
            While Not MyRs.EOF

                ' Flags are reset per row so that one rejected row does not reject the next.
                TMMFilterFound = True
                TMMDateFilterFound = True

                ' Rows whose summed quantity and amount are both zero are skipped; a row with only
                ' one of them zero is kept.
                If CDbl(MyRs.rdoColumns("Quantity").Value) <> 0 Or MyRs.rdoColumns("Amount").Value <> 0 Then

                    ' With a calendar, a row is kept only when FindSalePeriod accepts its
                    ' accounting date, and Period then supplies the period fields of the record.
                    If CalendarCode IsNot Nothing Then
                        AccDate.Value = MyRs.rdoColumns("AccountingDate").Value
                        TMMDateFilterFound = FindSalePeriod(AccDate, Period)
                    End If

                    If TMMDateFilterFound Then 'is list of cashstates && in the selected dates

                        ' The ticket is fetched by the row's trimmed ticket company, code and
                        ' minimum unit.
                        Ticket = GData.GDataProxy.GetTicket(New GBString(TrimObj(MyRs.rdoColumns("TicketCompanyCode").Value)), New GBString(TrimObj(MyRs.rdoColumns("TicketCode").Value)), CShort(TrimObj(MyRs.rdoColumns("TicketMinUnit").Value)))

                        ' NbUnit is the row's TicketUsage, used for the validity filter key and by
                        ' FillData for ticket and time codes.
                        Dim NbUnit As Integer = Trim(MyRs.rdoColumns("TicketUsage").Value)

                        ' An unknown ticket gets a placeholder holding only its company, code and
                        ' minimum unit; it bypasses the product, customer, unit and validity
                        ' filters, so its sales still appear, labelled as not found by FillData.
                        If Ticket Is Nothing Then

                            TicketFound = False
                            Ticket = New GData.GTicket
                            Ticket.CompanyCode = New GBString(TrimObj(MyRs.rdoColumns("TicketCompanyCode").Value))
                            Ticket.Code = New GBString(TrimObj(MyRs.rdoColumns("TicketCode").Value))
                            Ticket.MinUnit = CShort(TrimObj(MyRs.rdoColumns("TicketMinUnit").Value))

                        Else

                            TicketFound = True

                            'filtre sur les criteres de type de billet
                            If TMMFilterFound Then TMMFilterFound = ValidateValueInFilter(Ticket.ProductType_Code.Value.ToUpper, ProductTypCodes, ProductTypLabels)
                            ' Each filter runs only while the previous ones passed, and ticket
                            ' values are upper-cased before comparison.
                            If TMMFilterFound Then TMMFilterFound = ValidateValueInFilter(Ticket.CustomerType_Code.Value.ToUpper, CustomerTypeCodes, CustomerTypeLabels)
                            If TMMFilterFound Then TMMFilterFound = ValidateValueInFilter(Ticket.Unit_Code.Value.ToUpper, UnitCodes, UnitLabels)
                            ' Validity key is the upper-case unit code followed by the unpadded
                            ' usage, so unit D with usage 3 gives 'D3'.
                            If TMMFilterFound Then TMMFilterFound = ValidateValueInFilter(Ticket.Unit_Code.Value.ToUpper & NbUnit.ToString, ValidityCodes, ValidityLabels)

                        End If

                        If TMMFilterFound Then

                            ' Period fields are copied for every kept row; without a calendar,
                            ' Period is never passed to FindSalePeriod and keeps what it held
                            ' after construction.
                            GrB.PeriodStartDate.Value = Period.StartDate.Value
                            GrB.PeriodEndDate.Value = Period.EndDate.Value
                            GrB.PeriodLabel.Value = Period.PeriodType_Code.Value

                            If Not (Accs Is Nothing And Types Is Nothing And Stats Is Nothing) Then
                                ' Kept only if TS has an entry for company, ticket code and
                                ' minimum unit joined without separator: company A, code T9 and
                                ' unit 2 give 'AT92'.
                                TMMFilterFound = TS.FindItem(Company.Value & TrimObj(MyRs.rdoColumns("TicketCode").Value) & TrimObj(MyRs.rdoColumns("ticketMinUnit").Value)) IsNot Nothing
                            End If

                            ' Rows without a contract customer skip this check and stay; a row
                            ' with one is dropped when any contract grouping or filter is active
                            ' and the customer is not in Clients.
                            If TMMFilterFound And Not IsDBNull(MyRs.rdoColumns("ContractCustomerCode").Value) Then
                                If HaveContract Or HasContractType Or HasContract2 Or HasStatCrit Or CCs IsNot Nothing Or TCCs IsNot Nothing Or TCs IsNot Nothing Or Cs IsNot Nothing Then
                                    Client = Clients.FindItem(TrimObj(MyRs.rdoColumns("ContractCustomerCode").Value))

                                    TMMFilterFound = Client IsNot Nothing

                                End If

                            End If

                            If TMMFilterFound Then

                                ' Fields not written for the current row keep the previous row's
                                ' values when AddNew is called, since GrB is shared by all rows.
                                GrB.CompanyCode.SQLToVB(MyRs.rdoColumns("CompanyCode").Value)
                                GrB.Quantity = MyRs.rdoColumns("Quantity").Value

                                GrB.Amount.Value = MyRs.rdoColumns("Amount").Value
                                ' The second-currency amount is set only when a second currency
                                ' exists and the conversion succeeds; the ret of the conversion is
                                ' replaced by AddNew's result below.
                                If GDataGDGlobal_definst.GD.SecondCurrency IsNot Nothing Then
                                    ret = GDataGDGlobal_definst.GD.MainCurrency.Convert(GrB.Amount.Value, GDataGDGlobal_definst.GD.SecondCurrency, TotalAmount)
                                    If ret Then
                                        GrB.euroAmount.Value = TotalAmount
                                    End If
                                End If

                                Dim MyTicketUsage As Integer

                                ' RefUnitCount is set to 0 first, so a unit with no matching
                                ' factor records zero.
                                If refUnit Then
                                    MyTicketUsage = MyRs.rdoColumns("TicketUsage").Value
                                    GrB.RefUnitCount.Value = 0
                                    ' Exact key first, unit code, a bar and usage as two digits:
                                    ' unit D with usage 3 gives 'D|03', and factor 2 with quantity
                                    ' 10 gives 20.
                                    If RefUnits.ContainsKey(Ticket.Unit_Code.Value & "|" & MyTicketUsage.ToString("00")) Then
                                        GrB.RefUnitCount.Value = (MyRs.rdoColumns("Quantity").Value) * RefUnits.Item(Ticket.Unit_Code.Value & "|" & MyTicketUsage.ToString("00"))
                                    Else
                                        ' The '**' fallback also scales by usage: usage 3,
                                        ' quantity 10 and factor 0.5 give 15.
                                        If RefUnits.ContainsKey(Ticket.Unit_Code.Value & "|**") Then
                                            GrB.RefUnitCount.Value = MyTicketUsage * MyRs.rdoColumns("Quantity").Value * RefUnits.Item(Ticket.Unit_Code.Value & "|**")
                                        End If
                                    End If
                                End If

                                ' MI gathers every info value of the row into one text used for
                                ' Col1 or for more-info grouping.
                                MI = String.Empty

                                For NoInfo = 1 To nbInfos

                                    M = String.Empty
                                    ' From the second info on, a separator is added unless MI
                                    ' already ends with CRLF: CRLF when the current or previous
                                    ' value holds a line break, otherwise one space, so values A
                                    ' and B give 'A B'.
                                    If (NoInfo > 1) Then
                                        If (Right(MI, 2) <> vbCrLf) Then
                                            If (InStr(1, MyRs.rdoColumns("Info" & NoInfo).Value, vbCrLf) <> 0) Or (InStr(1, MyRs.rdoColumns("Info" & Trim(Str(NoInfo - 1))).Value, vbCrLf) <> 0) Then
                                                M = vbCrLf
                                            Else
                                                M = " "
                                            End If
                                        End If
                                    End If

                                    ' Two-step label lookup: the info code gives a label from
                                    ' InfoListCodes, then code, that label and the trimmed value
                                    ' form the key into InfoListLabels; an empty result at either
                                    ' step leaves the raw value alone.
                                    MILabel.Value = FindLabel(InfoListCodes, TrimObj(MyRs.rdoColumns("MICode" & NoInfo).Value))
                                    If MILabel.Value <> String.Empty Then
                                        MILabel.Value = FindLabel(InfoListLabels, TrimObj(MyRs.rdoColumns("MICode" & NoInfo).Value) & MILabel.Value & TrimObj(MyRs.rdoColumns("Info" & NoInfo).Value))
                                    End If

                                    If MILabel.Value <> String.Empty Then
                                        ' RefInfoBefore puts the label first with the value in
                                        ' brackets, otherwise the value comes first, for example
                                        ' 'Label (V1)' against 'V1 (Label)'.
                                        If RefInfoBefore Then
                                            MI = MI & M & MILabel.Value & " (" & TrimObj(MyRs.rdoColumns("Info" & NoInfo).Value) & ")"
                                        Else
                                            MI = MI & M & TrimObj(MyRs.rdoColumns("Info" & NoInfo).Value) & " (" & MILabel.Value & ")"
                                        End If
                                    Else
                                        MI = MI & M & TrimObj(MyRs.rdoColumns("Info" & NoInfo).Value)
                                    End If

                                Next NoInfo

                                ' When more-info is a grouping level in detail mode, the info text
                                ' goes into that level's code and label through FillData and Col1
                                ' is left empty.
                                If DetailGroup And (grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCMoreInfo Or grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCMoreInfo Or grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCMoreInfo) Then
                                    GrB.Col1.Value = String.Empty
                                Else
                                    GrB.Col1.Value = MI
                                End If

                                ' Level one fills Col2 and Col3, level two Col4 and Col5, level
                                ' three Col6 and Col7, and unused levels are blanked; without
                                ' detail mode none of these columns is written for the row.
                                If DetailGroup Then

                                    FillData(grp1, MyRs, Ticket, NbUnit, TicketFound, MI, Col3, GrB.Col2, GrB.Col3)

                                    If nbGrp >= 2 Then
                                        FillData(grp2, MyRs, Ticket, NbUnit, TicketFound, MI, Col5, GrB.Col4, GrB.Col5)
                                    Else
                                        GrB.Col4.Value = String.Empty
                                        GrB.Col5.Value = String.Empty
                                    End If

                                    If nbGrp >= 3 Then
                                        FillData(grp3, MyRs, Ticket, NbUnit, TicketFound, MI, Col7, GrB.Col6, GrB.Col7)
                                    Else
                                        GrB.Col6.Value = String.Empty
                                        GrB.Col7.Value = String.Empty
                                    End If

                                End If

                                ' Each kept row becomes its own record; no further aggregation
                                ' happens in code.
                                ret = GrB.AddNew(True)

                                If ret Then
                                    NbTotal = NbTotal + 1
                                    ' Progress is shown at every 50th written record, such as 50
                                    ' and 100.
                                    If (NbTotal Mod 50) = 0 Then StatusBar.State(1, MMessage.FindMessage(0, 1) & " (" & CStr(NbTotal) & ")")
                                Else
                                    ' A failed write stops the run at once and returns False
                                    ' without reading the remaining rows.
                                    Make = False
                                    Exit Function
                                End If
                            End If
                        End If
                    End If
                End If

                MyRs.MoveNext()

            End While
        End If

        ' Returns the last ret: the result of the last AddNew, or of the last loading step when no
        ' row was written.
        Make = ret
    End Function

    ''' <summary>
    ''' Fills one code/label pair for one grouping level of the current row; Make calls it once per
    ''' used level with that level's label collection. Codes come from the loaded ticket, the row's
    ''' columns or Clients, and most labels are then looked up in LabelList under a key built in
    ''' TicketGroup.
    ''' </summary>
    Private Sub FillData(ByVal grp As GDeclaration.ESaleBookGrpCriteria, ByVal myResult As GMDBResultSet, ByVal Ticket As GData.GTicket,
                         ByVal TicketUsage As Integer,
                         ByVal ticketFound As Boolean,
                         ByVal MoreInfo As String,
                         ByVal LabelList As GCollectionGBString, ByRef colCode As GBString, ByRef colLabel As GBString)

        Dim TicketGroup As New GBString

        ' An unknown ticket ignores the criterion: the code is the ticket code plus the unpadded
        ' usage, so T9 with usage 3 gives 'T93', and the label is the not-found message.
        If Not ticketFound Then
            colCode.Value = Ticket.Code.Value & TicketUsage.ToString
            colLabel.Value = MMessage.FindMessage(15, Label.ETicketNotFoundMessage)
        Else


            Select Case grp
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCStatGroup
                    ' Statistics, type and accounting groups take their code from the collections
                    ' Make loaded, keyed by ticket company, code and minimum unit, and look up the
                    ' label under company, a dash and that code.
                    colCode.Value = FindLabel(TicketStats, Ticket.CompanyCode.Value & Ticket.Code.Value & CStr(Ticket.MinUnit))
                    TicketGroup.Value = Ticket.CompanyCode.Value & "-" & colCode.Value
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCTicketType
                    colCode.Value = FindLabel(TicketTypes, Ticket.CompanyCode.Value & Ticket.Code.Value & CStr(Ticket.MinUnit))
                    TicketGroup.Value = Ticket.CompanyCode.Value & "-" & colCode.Value
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCTicketacc
                    colCode.Value = FindLabel(TicketAccs, Ticket.CompanyCode.Value & Ticket.Code.Value & CStr(Ticket.MinUnit))
                    TicketGroup.Value = Ticket.CompanyCode.Value & "-" & colCode.Value
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCMoreInfo
                    ' More-info grouping uses the whole info text as the code, and the second
                    ' Select uses it as the label too.
                    colCode.Value = MoreInfo
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCTicket
                    ' Ticket code plus usage as two digits: T9 with usage 3 gives 'T903'.
                    colCode.Value = Ticket.Code.Value & TicketUsage.ToString("00")
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCTime
                    ' Unit code plus two-digit usage, so unit D with usage 3 gives 'D03'; the
                    ' label comes from FindBestValidityLabel below.
                    colCode.Value = Ticket.Unit_Code.Value & TicketUsage.ToString("00")
                Case GDeclaration.ESaleBookGrpCriteria.ESbGCProduct
                    colCode.Value = Ticket.ProductType_Code.Value
                    ' The product-type label key uses the product type's own company code, not the
                    ' ticket's.
                    TicketGroup.Value = Ticket.ProductType_CompanyCode.Value & "-" & Ticket.ProductType_Code.Value
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCCustomer
                    colCode.Value = Ticket.CustomerType_Code.Value
                    TicketGroup.Value = Ticket.CustomerType_CompanyCode.Value & "-" & Ticket.CustomerType_Code.Value
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCProductCustomer
                    ' The code joins product and customer types without separator, while the label
                    ' key separates company, product and customer with dashes.
                    colCode.Value = Ticket.ProductType_Code.Value & Ticket.CustomerType_Code.Value
                    TicketGroup.Value = Ticket.CompanyCode.Value & "-" & Ticket.ProductType_Code.Value & "-" & Ticket.CustomerType_Code.Value
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCPriceGroup
                    ' Price group and the cash-state cases below read their code from the row and
                    ' look up the label under the ticket company: company A with user U5 gives
                    ' 'A-U5'.
                    colCode.SQLToVB(myResult.rdoColumns("PriceGroupCode").Value)
                    TicketGroup.Value = Ticket.CompanyCode.Value & "-" & colCode.Value
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCDate
                    ' Date grouping sets both code and label here, the code as
                    ' DateFormatStringRevDB and the label as DateFormatString; the second Select
                    ' leaves them untouched.
                    Dim MyDate = New GBDate(myResult.rdoColumns("AccountingDate").Value)
                    colCode.Value = MyDate.DateFormatStringRevDB
                    colLabel.Value = MyDate.DateFormatString
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                    ' The shift code is the concatenated key from the query; its label is set to a
                    ' single space below.
                    colCode.SQLToVB(myResult.rdoColumns("Shift").Value)
                    TicketGroup.Value = String.Empty
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                    colCode.SQLToVB(myResult.rdoColumns("UserCode").Value)
                    TicketGroup.Value = Ticket.CompanyCode.Value & "-" & colCode.Value
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                    colCode.SQLToVB(myResult.rdoColumns("CashDeskModelCode").Value)
                    TicketGroup.Value = Ticket.CompanyCode.Value & "-" & colCode.Value
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                    colCode.SQLToVB(myResult.rdoColumns("CashDeskCode").Value)
                    TicketGroup.Value = Ticket.CompanyCode.Value & "-" & colCode.Value
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomer
                    colCode.SQLToVB(myResult.rdoColumns("ContractCustomerCode").Value)
                    TicketGroup.Value = Ticket.CompanyCode.Value & "-" & colCode.Value
                ' The contract-based cases start empty, so a row without a contract customer gets
                ' a blank code and label key; otherwise the customer is taken from Clients, which
                ' Make loaded because a contract grouping is present.
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomerType
                    TicketGroup.Value = String.Empty
                    colCode.Value = String.Empty
                    If Not IsDBNull(myResult.rdoColumns("ContractCustomerCode").Value) Then
                        Dim Client = Clients.FindItem(TrimObj(myResult.rdoColumns("ContractCustomerCode").Value))
                        colCode.Value = Client.CustomerType.Value
                        TicketGroup.Value = Client.CompanyCode.Value & "-" & Client.CustomerType.Value
                    End If
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCContract
                    TicketGroup.Value = String.Empty
                    colCode.Value = String.Empty
                    If Not IsDBNull(myResult.rdoColumns("ContractCustomerCode").Value) Then
                        Dim Client = Clients.FindItem(TrimObj(myResult.rdoColumns("ContractCustomerCode").Value))
                        colCode.Value = Client.ContractCode.Value
                        TicketGroup.Value = Client.CompanyCode.Value & "-" & Client.ContractCode.Value
                    End If
                ' The contract type code is the category 60 message for the customer's
                ' ContractType, and its label key is that type's own string form, with no company
                ' prefix.
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCContractType
                    TicketGroup.Value = String.Empty
                    colCode.Value = String.Empty
                    If Not IsDBNull(myResult.rdoColumns("ContractCustomerCode").Value) Then
                        Dim Client = Clients.FindItem(TrimObj(myResult.rdoColumns("ContractCustomerCode").Value))
                        colCode.Value = GDataGDGlobal_definst.GD.MMessage.FindMessage(60, Client.ContractType)
                        TicketGroup.Value = CType(Client.ContractType, String)
                    End If
                ' Start validity is handled like the accounting date, taking code and label from
                ' StartValidityDate.
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCStartValidity
                    Dim MyDate = New GBDate(myResult.rdoColumns("StartValidityDate").Value)
                    colCode.Value = MyDate.DateFormatStringRevDB
                    colLabel.Value = MyDate.DateFormatString
            End Select

            ' Second pass chooses the label: dates keep theirs, ticket, more-info, time and shift
            ' use their own sources, and every other criterion looks up TicketGroup in LabelList.
            Select Case grp
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCDate, GDeclaration.ESaleBookGrpCriteria.ESBGCStartValidity

                Case GDeclaration.ESaleBookGrpCriteria.ESBGCTicket
                    colLabel.Value = Ticket.Label.Value
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCMoreInfo
                    colLabel.Value = MoreInfo
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCTime
                    ' The time label comes from FindBestValidityLabel for the unit's company, the
                    ' unit code and the usage.
                    colLabel.Value = FindBestValidityLabel(Ticket.Unit_CompanyCode.Value, Ticket.Unit_Code.Value, TicketUsage)
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                    ' Shift has no separate label; a single space is stored.
                    colLabel.Value = " "
                Case Else
                    ' Cases that left TicketGroup empty look up an empty key here.
                    colLabel.Value = FindLabel(LabelList, TicketGroup.Value)
            End Select

        End If


    End Sub

    ''' <summary>
    ''' Writes header formulas 0 to 4 and one filter line per criteria collection, each prefixed
    ''' with its message text padded by Tabul; every info criterion gets its own line under its own
    ''' label.
    ''' </summary>
    Public Sub Header(ByRef Company As GData.GCompany, ByRef SCompany As String, ByRef Accs As GCollectionGCriteria, ByRef Stats As GCollectionGCriteria, ByRef shifts As GCollectionGCriteria, ByRef Users As GCollectionGCriteria, ByRef Infos As GCollectionGCriteria, ByRef Tickets As GCollectionGCriteria, ByRef Units As GCollectionGCriteria, ByRef ProductTypes As GCollectionGCriteria, ByRef CustomerTypes As GCollectionGCriteria, ByRef Validities As GCollectionGCriteria, ByRef CDs As GCollectionGCriteria, ByRef PVs As GCollectionGCriteria, ByRef Types As GCollectionGCriteria, ByRef CC As GCollectionGCriteria, ByRef TCCs As GCollectionGCriteria, ByRef TCs As GCollectionGCriteria, ByRef Cs As GCollectionGCriteria, ByRef PG As GCollectionGCriteria, ByRef TicketPrice As GCollectionGCriteria, ByRef DateDeb As GBDate, ByRef DateEnd As GBDate, ByRef CalendarCode As GBString)


        ' GRI.CR.Reset() runs before any formula is set in Header, and Edit writes its formulas
        ' after it.
        GRI.CR.Reset()
        With GRI.CR
            Dim index As Integer
            ' index is still 0 here, so this writes slot 0; the same variable is reused later as
            ' the loop counter over Infos.
            .FFormulas(index) = "FRHNow='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(1, 0)) & " " & Now & " - " & GBasicGBGlobal_definst.GB.VBtoCR(GBasicGBGlobal_definst.GB.ActiveSeasonLabel) & "'"
            ' Slot 1 shows the company name followed by its code in brackets.
            GRI.CR.FFormulas(1) = "FRHEditComp='" & Company.Name.VBtoCR & " (" & Company.Code.VBtoCR & ")'"
            GRI.CR.FFormulas(2) = "FRHCompany='" & GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(15, 18), TABUC) & ": " & GBasicGBGlobal_definst.GB.VBtoCR(SCompany) & "'"

            If CalendarCode Is Nothing Then
                ' Without a calendar, the begin and end dates fill slots 3 and 4; with a calendar
                ' slot 3 shows the calendar code and slot 4 is not set.
                GRI.CR.FFormulas(3) = "FRHBeginDate='" & GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(15, 15), TABUC) & ": " & DateDeb.DateFormatString & "'"
                GRI.CR.FFormulas(4) = "FRHEndDate='" & GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(15, 16), TABUP) & ": " & DateEnd.DateFormatString & "'"
            Else
                GRI.CR.FFormulas(3) = "FRHBeginDate='" & GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(15, 32), TABUC) & ": " & CalendarCode.Value & "'"
            End If

            'initialire filtres report
            ClearReportFilter()
            ' The order of these calls fixes the order of the filter lines; TCs is the only
            ' collection passed with True.
            MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(15, 49), TABU) & ": ", shifts, False)
            MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(15, 19), TABU) & ": ", Users, False)
            MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(15, 21), TABU) & ": ", PVs, False)
            MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(15, 20), TABU) & ": ", CDs, False)
            MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(15, 17), TABU) & ": ", Tickets, False)
            MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(15, 45), TABU) & ": ", ProductTypes, False)
            MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(15, 46), TABU) & ": ", CustomerTypes, False)
            MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(15, 44), TABU) & ": ", Units, False)
            MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(15, 47), TABU) & ": ", Validities, False)
            MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(15, 22), TABU) & ": ", Types, False)
            MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(15, 26), TABU) & ": ", PG, False)
            MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(15, 25), TABU) & ": ", CC, False)
            MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(15, 39), TABU) & ": ", TCCs, False)
            MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(15, 40), TABU) & ": ", TCs, True)
            MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(15, 41), TABU) & ": ", Cs, False)
            MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(15, 31), TABU) & ": ", TicketPrice, False)
            MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(15, 35), TABU) & ": ", Accs, False)
            MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(15, 42), TABU) & ": ", Stats, False)


            ' Info criteria are passed one item at a time, each with its own Label text, through
            ' the two-argument MakeReportFilter.
            If Infos IsNot Nothing Then
                If Infos.Count > 0 Then
                    For index = 1 To Infos.Count

                        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(Infos.Item(index).Label.Value, TABU) & ": ", Infos.Item(index))

                    Next
                End If
            End If

        End With
    End Sub

    '---------------------------------------------------------------------------------------
    ' Edit
    '---------------------------------------------------------------------------------------
    Public Sub Edit(ByRef destination As Short, ByRef grp1 As GDeclaration.ESaleBookGrpCriteria, ByRef grp2 As GDeclaration.ESaleBookGrpCriteria, ByRef grp3 As GDeclaration.ESaleBookGrpCriteria, ByRef Detail As Boolean, ByRef refUnit As Boolean, ByRef RTitle As GBString, ByRef CalendarCode As GBString)

        ' Sets the report title, currency formats, headings, grouping flags and the report file,
        ' then opens the report in a maximized window. Formulas start at slot i = 6 and run to i +
        ' 19, after Header's slots; if no report file name is configured, it returns before the
        ' grouping flags and nothing is shown.
        Dim ReportFileName As String = String.Empty

        Dim Coef As New GBDouble
        Dim CoefFound As Boolean
        Dim i As Short
        Dim EuroFormat As String
        Dim nbGrp As Integer = GiveNbGrp(grp1, grp2, grp3)


        ' An empty RTitle builds the title from the base label, one word per used level in detail
        ' mode and the reference-unit suffix; a non-empty RTitle is used as given.
        If RTitle.Value = String.Empty Then

            GRI.CR.ReportTitle = MMessage.FindMessage(15, Label.LTitle)

            If Detail Then

                ' grp1 is checked whenever Detail is set; a value with no case adds nothing to the
                ' title.
                Select Case grp1
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCTime
                        GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleTime)
                    Case GDeclaration.ESaleBookGrpCriteria.ESbGCProduct
                        GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleProd)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCCustomer
                        GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleCust)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCProductCustomer
                        GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleProdCust)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCTicket
                        GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleTicket)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCTicketType
                        GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleTicketType)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCPriceGroup
                        GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitlePriceGroup)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCDate
                        GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleDate)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                        GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.ELTitleShift)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                        GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleUser)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                        GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleCashDeskModel)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                        GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleCashDesk)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomer
                        GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleContractcustomer)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCMoreInfo
                        GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LMoreInfo)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCTicketacc
                        GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LAccGroup)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomerType
                        GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleContractCustomerType)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCContract
                        GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleContract)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCContractType
                        GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleContractType)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCStatGroup
                        GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleStatGroup)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCStartValidity
                        ' The first level uses ELTitleValidity for start validity, while the later
                        ' levels use ELTitleValidity2.
                        GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.ELTitleValidity)
                End Select


                ' Second and third levels add a word only when GiveNbGrp reports them.
                If nbGrp >= 2 Then
                    Select Case grp2
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCTime
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleTime)
                        Case GDeclaration.ESaleBookGrpCriteria.ESbGCProduct
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleProd)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCCustomer
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleCust)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCProductCustomer
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleProdCust)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCTicket
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleTicket)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCTicketType
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleTicketType)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCPriceGroup
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitlePriceGroup)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCDate
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleDate)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.ELTitleShift)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleUser)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleCashDeskModel)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleCashDesk)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomer
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleContractcustomer)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCMoreInfo
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LMoreInfo)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCTicketacc
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LAccGroup)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomerType
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleContractCustomerType)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCContract
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleContract)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCContractType
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleContractType)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCStatGroup
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleStatGroup)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCStartValidity
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.ELTitleValidity2)
                    End Select
                End If


                If nbGrp >= 3 Then
                    Select Case grp3
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCTime
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleTime)
                        Case GDeclaration.ESaleBookGrpCriteria.ESbGCProduct
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleProd)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCCustomer
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleCust)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCProductCustomer
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleProdCust)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCTicket
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleTicket)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCTicketType
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleTicketType)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCPriceGroup
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitlePriceGroup)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCDate
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleDate)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.ELTitleShift)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleUser)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleCashDeskModel)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleCashDesk)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomer
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleContractcustomer)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCMoreInfo
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LMoreInfo)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCTicketacc
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LAccGroup)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomerType
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleContractCustomerType)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCContract
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleContract)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCContractType
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleContractType)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCStatGroup
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleStatGroup)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCStartValidity
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.ELTitleValidity2)
                    End Select
                End If

            End If


            ' The reference-unit suffix is added after any group words, also when Detail is off.
            If refUnit Then
                GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(15, Label.LTitleRefUnit)
            End If

        Else
            GRI.CR.ReportTitle = RTitle.Value
        End If

        ' The window title repeats the final report title, whether built or given.
        GRI.CR.WindowTitle = GRI.CR.ReportTitle

        ' i = 6 places Edit's formulas after Header's slots; every later slot is written as an
        ' offset from i.
        i = 6
        GRI.CR.FFormulas(i + 0) = "FFormat='" & GDataGDGlobal_definst.GD.MainCurrency.CFormat.VBtoCR & "'"

        ' Currency code with an optional blank on the side facing the amount: with WithBlank, EUR
        ' becomes 'EUR ' when the symbol comes first and ' EUR' otherwise.
        EuroFormat = GDataGDGlobal_definst.GD.MainCurrency.CodeAlpha.VBtoCR
        If GDataGDGlobal_definst.GD.MainCurrency.WithBlank.Value Then
            If GDataGDGlobal_definst.GD.MainCurrency.SymbolFirst.Value Then
                EuroFormat = EuroFormat & " "
            Else
                EuroFormat = " " & EuroFormat
            End If
        End If
        GRI.CR.FFormulas(i + 1) = "FCodeAlpha='" & EuroFormat & "'"

        ' Second-currency formulas in slots i + 2 to i + 4 are set only when a second currency
        ' exists and a rate to it is found; the rate is rounded to 8 decimals.
        If GDataGDGlobal_definst.GD.SecondCurrency IsNot Nothing Then


            CoefFound = GDataGDGlobal_definst.GD.MainCurrency.FindConvertRateIn(GDataGDGlobal_definst.GD.SecondCurrency, Coef)

            If CoefFound Then
                GRI.CR.FFormulas(i + 2) = "FSecondFormat='" & GDataGDGlobal_definst.GD.SecondCurrency.CFormat.VBtoCR & "'"
                GRI.CR.FFormulas(i + 3) = "FSecondCodeAlpha='" & GDataGDGlobal_definst.GD.SecondCurrency.CodeAlpha.VBtoCR & "'"
                GRI.CR.FFormulas(i + 4) = "FSecondRate='" & GBasicGBGlobal_definst.GB.RoundDouble(Coef.Value, 8) & "'"
            End If

        End If

        ' Column and total headings come from category 15 messages.
        GRI.CR.FFormulas(i + 5) = "FGH1Quantity='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(15, Label.LQuantity)) & "'"
        GRI.CR.FFormulas(i + 6) = "FGH1Amount='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(15, Label.LAmount)) & "'"
        GRI.CR.FFormulas(i + 7) = "FGF1Total='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(15, Label.LTotal)) & "'"
        GRI.CR.FFormulas(i + 8) = "FRFGeneral='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(15, Label.LGeneral)) & "'"

        'récuperation du progId de l'état
        CoefFound = Config.ReadString("ReportMoreInfoBook", "Report", String.Empty, ReportFileName, False)
        ' CoefFound is reused for the configuration read; without a Report entry under
        ' ReportMoreInfoBook, Edit returns before setting the file, the grouping flags or opening
        ' the viewer.
        If Not CoefFound Then Exit Sub
        ' The configured name is joined to G7Path with a backslash.
        GRI.CR.ReportFileName = GBasicGBGlobal_definst.GB.G7Path & "\" & ReportFileName

        ' Each FIsDate flag is '1' when its level groups by date or start validity; these flags
        ' are written only in detail mode, while FNbGrp is written in both modes and is '0'
        ' without detail.
        If Detail Then

            If grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Or grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCStartValidity Then
                GRI.CR.FFormulas(i + 9) = "FIsDate1='1'"
            Else
                GRI.CR.FFormulas(i + 9) = "FIsDate1='0'"
            End If
            If grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Or grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCStartValidity Then
                GRI.CR.FFormulas(i + 10) = "FIsDate2='1'"
            Else
                GRI.CR.FFormulas(i + 10) = "FIsDate2='0'"
            End If
            If grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Or grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCStartValidity Then
                GRI.CR.FFormulas(i + 11) = "FIsDate3='1'"
            Else
                GRI.CR.FFormulas(i + 11) = "FIsDate3='0'"
            End If

            GRI.CR.FFormulas(i + 12) = "FNbGrp='" & Trim(Str(nbGrp)) & "'"

        Else
            GRI.CR.FFormulas(i + 12) = "FNbGrp='0'"
        End If

        ' More-info flags are '1' only when that level is more-info grouping and Detail is on, and
        ' they are written in both modes.
        GRI.CR.FFormulas(i + 13) = "FIsMoreInfo1='" & IIf(grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCMoreInfo And Detail, 1, 0) & "'"
        GRI.CR.FFormulas(i + 14) = "FIsMoreInfo2='" & IIf(grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCMoreInfo And Detail, 1, 0) & "'"
        GRI.CR.FFormulas(i + 15) = "FIsMoreInfo3='" & IIf(grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCMoreInfo And Detail, 1, 0) & "'"

        ' FRefUnit and its heading follow refUnit; without it the heading formula holds an empty
        ' string.
        If refUnit Then
            GRI.CR.FFormulas(i + 16) = "FRefUnit='1'"
            GRI.CR.FFormulas(i + 17) = "FGH1RefUnit='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(15, Label.ELHRefUnit)) & "'"
        Else
            GRI.CR.FFormulas(i + 16) = "FRefUnit='0'"
            GRI.CR.FFormulas(i + 17) = "FGH1RefUnit=''"
        End If

        ' An empty FCalendarCode marks a run over the DateDeb/DateEnd range.
        If CalendarCode IsNot Nothing Then
            GRI.CR.FFormulas(i + 18) = "FCalendarCode='" & CalendarCode.Value & "'" 'Task 8564
        Else
            GRI.CR.FFormulas(i + 18) = "FCalendarCode=''" 'Task 8564
        End If
        ' FSymbolPlace gives 'Before' or 'After' from SymbolFirst, the same setting that placed
        ' the blank in FCodeAlpha.
        GRI.CR.FFormulas(i + 19) = "FSymbolPlace='" & IIf(GDataGDGlobal_definst.GD.MainCurrency.SymbolFirst.Value, "Before", "After") & "'"

        ' Display settings and InitCR come after every formula and the file name are assigned;
        ' Action is set to 1 last.
        GRI.CR.WindowState = FormWindowState.Maximized
        GRI.CR.Destination = GUI.GReportViewer.DestinationEnum.crptToWindow

        GRI.InitCR()
        GRI.CR.Action = 1

    End Sub

    '===========================
    Private Sub Class_Terminate_Renamed()

        ' Sets to Nothing each field that Make fills, the lookup collections and the
        ' reference-unit dictionary alike.
        Clients = Nothing

        InfoListCodes = Nothing
        InfoListLabels = Nothing

        TicketTypes = Nothing
        TicketAccs = Nothing
        TicketStats = Nothing

        RefUnits = Nothing

        Col3 = Nothing
        Col5 = Nothing
        Col7 = Nothing


    End Sub


End Class
