' Produces a report of free, zero-amount ticket sales. Make flags the zero-amount sale operations
' that carry the company's free-code extra information, then runs one query: a single SELECT when
' free codes are filtered, or further UNION parts when they are not. It merges the result rows and
' writes them as GRFreeBook records, with FillData turning each row into up to three code/label
' column pairs. Make also fills the collections FillData reads and the Info1/Info2 flags that
' Header and Edit read. Header resets the report engine and sets formula slots 0 to 5; Edit sets
' slots 6 to 22 and starts output, so it runs last.
Option Strict Off
Option Explicit On

Imports GData
Imports GBasic
Imports GUI
Imports GTempo
''' <summary>
''' No member is Shared, so a new instance starts with empty collections and Info1/Info2 False until
''' Make runs. Every report run on the instance then overwrites these fields.
''' </summary>
Public Class GReportFreeBook
    'Constantes
    Private Const TABU As Short = 20
    ''' <summary>
    ''' TABU and TABUP are the padding widths passed to GB.Tabul in Header. TABU pads the caption of
    ''' each filter line and the begin date. TABUP pads only the end-date caption, which is written
    ''' into its own formula right after the begin date.
    ''' </summary>
    Private Const TABUP As Short = 8
    ''' <summary>
    ''' The numbering mirrors the second argument of the MMessage.FindMessage(14, n) calls in Edit
    ''' and Header. For example, LTitleProd = 7 matches the product title and ELHShift = 68 matches
    ''' the shift filter caption. Those calls pass the literal numbers rather than these members.
    ''' </summary>
    Private Enum Label
        LTitle = 0
        LTicket = 1
        LLabel = 2
        LInfoQte = 3
        LInfoLabel = 4
        LTotal = 5
        LGeneral = 6
        LTitleProd = 7
        LTitleCust = 8
        LTitleProdCust = 9
        LTitleTicket = 10
        LTitleTicketType = 11
        LTitleTicketAcc = 12
        ELHCompany = 13
        ELHUser = 14
        ELHCashDeskModel = 15
        ELHCashDesk = 16
        ELHTicket = 17
        ELHAccGrp = 18
        ELHtype = 19
        ''' <summary>
        ''' ELBeginDate and ELEndDate (20 and 21) match the captions Header places before the two
        ''' dates when no calendar is used.
        ''' </summary>
        ELBeginDate = 20
        ELEndDate = 21
        ELHFree = 22
        LTitleFree = 23
        LNumTicket = 24
        LTitleDate = 25
        LTitlePriceGroup = 26
        ELHPriceGroup = 27
        LPriceGroup = 28
        LTitleUser = 29
        LTitleCashDeskModel = 30
        ''' <summary>
        ''' Members ending in 2 match the suffixes Edit appends for the second and third grouping
        ''' levels. For example, LTitleProd2 = 32 follows LTitleProd = 7 for a product grouping.
        ''' </summary>
        LTitle2 = 31
        LTitleProd2 = 32
        LTitleCust2 = 33
        LTitleProdCust2 = 34
        LTitleTicket2 = 35
        LTitleTicketType2 = 36
        LTitleTicketAcc2 = 37
        LTitleDate2 = 38
        LTitlePriceGroup2 = 39
        LTitleUser2 = 40
        LTitleCashDeskModel2 = 41
        LTitleDetail = 42
        LTitleCashDesk2 = 43
        LTitleContractcustomer2 = 44
        LTitleCashDesk = 45
        LTitleContractcustomer = 46
        LTitleFree2 = 47
        LInfo1 = 48
        LInfo2 = 49
        ''' <summary>
        ''' ECalendar = 50 matches the caption Header uses instead of the date range when a calendar
        ''' code is given. EYLabelGraph = 52 matches the graph text set in Edit.
        ''' </summary>
        ECalendar = 50
        ETitleSimple = 51
        EYLabelGraph = 52
        LTitleContractCustomerType = 53
        LTitleContract = 54
        LTitleContractType = 55
        LTitleContractCustomerType2 = 56
        LTitleContract2 = 57
        LTitleContractType2 = 58
        ELHStats = 59
        LTitleStats = 60
        LTitleStats2 = 61
        ELHUnit = 62
        ELHProductType = 63
        ELHCustomerType = 64
        ELHValidity = 65
        ELTitleShift = 66
        ELTitleShift2 = 67
        ELHShift = 68
    End Enum

    'Tableaux de labels
    Private Col2 As New GCollectionGBString
    ''' <summary>
    ''' Col2 serves grouping level 1, Col4 level 2 and Col6 level 3. Make fills each one through
    ''' MakeColLabel for the criterion of that level, and FillData receives it as LabelList. A
    ''' level's collection is filled and read only when ctrGrp2 counts that level.
    ''' </summary>
    Private Col4 As New GCollectionGBString
    Private Col6 As New GCollectionGBString
    ''' <summary>
    ''' TicketTypes, TicketAccs and TicketStats map a ticket key to its group code. The key is
    ''' company code + ticket code + min unit, the same key FillData passes to FindLabel. Make fills
    ''' each one with MakeGroupLabel only when one of the three levels groups by that kind of group.
    ''' </summary>
    Private TicketTypes As New GCollectionGBString
    Private TicketAccs As New GCollectionGBString
    ''' <summary>
    ''' Free-code labels keyed by company code directly followed by the free code. MakeFreeCodes
    ''' rebuilds this collection on every Make, and the row loop reads it to fill InfoLabel.
    ''' </summary>
    Private FreeCodes As New GCollectionGBString
    Private TicketStats As New GCollectionGBString
    ''' <summary>
    ''' Customers read by FillData for the three contract groupings. Make replaces this with an
    ''' empty collection each run and fills it through MakeContractCustomer only when a level uses
    ''' one of those criteria, which are the only cases that read it.
    ''' </summary>
    Private Clients As New GCollectionGCustomer

    'Info	: Iinfo supplémentaires gratuites?
    Private Info1, Info2 As Boolean

    ''' <summary>
    ''' Returns False when clearing the report table, building calendar periods or running the main
    ''' query fails, or when the last lookup before the row loop fails. Otherwise it returns the
    ''' result of the last write. Consecutive result rows with equal keys are merged, their
    ''' quantities summed, and each merged run becomes one GRFreeBook record through AddNew. The
    ''' parameters are ByRef, but only the module fields and the database are changed.
    ''' </summary>
    Public Function Make( _
            ByRef Company As GCompany, _
            ByRef Stats As GCollectionGCriteria, _
            ByRef shifts As GCollectionGCriteria, _
            ByRef Users As GCollectionGCriteria, _
            ByRef CDMs As GCollectionGCriteria, _
            ByRef PGs As GCollectionGCriteria, _
            ByRef CDs As GCollectionGCriteria, _
            ByRef Tickets As GCollectionGCriteria, _
            ByRef Units As GCollectionGCriteria, _
            ByRef ProductTypes As GCollectionGCriteria, _
            ByRef CustomerTypes As GCollectionGCriteria, _
            ByRef Validities As GCollectionGCriteria, _
            ByRef Types As GCollectionGCriteria, _
            ByRef Accs As GCollectionGCriteria, _
            ByRef Frees As GCollectionGCriteria, _
            ByRef Info1s As GCollectionGCriteria, _
            ByRef Info2s As GCollectionGCriteria, _
            ByRef DateDeb As GBDate, _
            ByRef DateEnd As GBDate, _
            ByRef CalendarCode As GBString, _
            ByRef grp1 As GDeclaration.ESaleBookGrpCriteria, _
            ByRef grp2 As GDeclaration.ESaleBookGrpCriteria, _
            ByRef grp3 As GDeclaration.ESaleBookGrpCriteria, _
            ByRef Detail As Boolean, _
            ByRef DetailGroup As Boolean, _
            ByVal StatusBar As GUI.GStatusBar) As Boolean

        Dim MyResult As GMDBResultSet = Nothing
        ' ReturnFree holds the pending record that is not yet written, and rfBo is the buffer
        ' refilled from each result row. rfBo is reused across rows, so any field a row does not
        ' set keeps the value from an earlier row.
        Dim ReturnFree As New GRFreeBook
        Dim rfBo As New GRFreeBook
        Dim Client As New GCustomer
        ' Running quantity of the current merged run. It is reset to 1 after each write and
        ' applied to the pending record only when NumMi says at least one later row was merged
        ' into it.
        Dim Quantity As Short
        ' Ticket number of the first row in the current merged run. It becomes the NumTicket of
        ' the written record, replacing the number of the last merged row that the copy left in
        ' ReturnFree.
        Dim NumFirstTicket As Integer
        ' True when a free-code filter is given. Then only the first SELECT runs, because the
        ' UNION parts produce rows with Free = NULL, and the free-code filter is applied only to
        ' the first part.
        Dim Mi As Boolean

        'NumMi : numéro d'ordre de l'info gratituite par ticket vendu
        Dim NumMi As Boolean
        ' These locals are declared but not read in the method body below; the comments that
        ' follow concern the locals that are used.
        Dim LM As New GBString
        Dim Where As New GBString
        Dim FileSucceded As Boolean
        Dim Month As New GBDate
        Dim Labels As New GCollectionGBString
        Dim Period As New GPeriod
        ' Ok starts True and is reassigned per row only in calendar mode. There, a date for which
        ' FindSalePeriod finds no period drops the row. Without a calendar it stays True for every
        ' row.
        Dim Ok, TicketOk, ProductTypeOk, ContractCustomerOk, ContractOk, ContractTypeOK As Boolean
        ' MakeTMPPeriods fills this with a condition fragment. The fragment is appended directly
        ' after other conditions in place of the date-range test, so it must carry its own leading
        ' AND.
        Dim QCalendarLimit As String = String.Empty
        ' Count of records written, used only to refresh the status bar every 50 writes.
        Dim I As Integer
        Dim MInfo As New GMoreInfo
        ' These flags are passed to AddNew for every written record. Each is True only when its
        ' extra-information criterion is active and the configured extra information is found with
        ' type EMITFree.
        Dim MI1Ok, MI2Ok As Boolean
        Dim MyMark As String
        ' myGBool (False) and myGBool2 (True) supply the database-specific boolean literals for
        ' BMoreInfo in the two marking updates and in the third query part.
        Dim myGBool As GBBoolean = New GBBoolean
        Dim myGBool2 As GBBoolean = New GBBoolean

        Dim ctrGrp2 As Integer

        ' Number of grouping levels in use. Every later grp2 and grp3 branch is guarded by ctrGrp2
        ' >= 2 or >= 3, so a criterion set for a level beyond that count is ignored in the query,
        ' in FillData and in the written columns.
        ctrGrp2 = GGlobal.GiveNbGrp(grp1, grp2, grp3)

        myGBool.Value = False
        myGBool2.Value = True
        Ok = True
        FileSucceded = True
        Mi = False
        NumMi = False
        Quantity = 1
        ' Info1 and Info2 are class fields, so they are reset here before being recomputed from
        ' this run's criteria. A previous run's settings therefore do not carry into this run or
        ' into the Header and Edit calls that follow it.
        Info1 = False
        Info2 = False

        'Réinitialisation de la collection des clients
        Clients = New GCollectionGCustomer

        StatusBar.State(GUI.GStatusBar.PanelState.gbspMessage, MMessage.FindMessage(0, 0) & "...")

        ' Empties the report table before it is refilled. A failure returns False before any sale
        ' operation is touched by the marking updates below.
        FileSucceded = MRFreeBook.DeleteAllGRFreeBook(True)
        If Not FileSucceded Then
            Return False
        End If

        ' With a calendar, MakeTMPPeriods also returns the calendar condition in QCalendarLimit.
        ' From here on, DateDeb and DateEnd are used only when CalendarCode is Nothing.
        If Not CalendarCode Is Nothing Then
            FileSucceded = MakeTMPPeriods(Company.Code, CalendarCode, QCalendarLimit)
            If Not FileSucceded Then
                Return False
            End If
        End If

        ' Each flag switches on only when its criteria collection has items. It then joins its own
        ' SaleMoreInfo alias (MI1 or MI2) into every query part as an inner join, so giving such a
        ' criterion also drops operations that have no entry with that code.
        If Not Info1s Is Nothing Then
            If Info1s.Count > 0 Then
                Info1 = True
            End If
        End If
        If Not Info2s Is Nothing Then
            If Info2s.Count > 0 Then
                Info2 = True
            End If
        End If

        Dim myNumTk As String
        ' The ticket number shown in detail comes from either the control-number column or the
        ' first-ticket column of SaleOperation, chosen by configuration. The column name is
        ' spliced into the SELECT and GROUP BY of every query part.
        If GD.GDConfig.UseControlTicketNumber.Value = True Then
            myNumTk = "NumControlTicket"
        Else
            myNumTk = "NumFirstTicket"
        End If

        ' First marking pass: clears BMoreInfo on every zero-amount operation inside the date
        ' range or calendar limit. Access and SQL Server need different multi-table UPDATE syntax,
        ' so only the head of the statement differs. The conditions appended below are shared.
        Select Case GA.BaseType
            Case GBasic.GDeclaration.EDBDriverType.EAccess
                MyMark = "UPDATE SaleOperation,CashState as CS set BMoreInfo=" & myGBool.VBtoSQL(GA.BaseType)
            Case GBasic.GDeclaration.EDBDriverType.ESQLServer
                MyMark = "UPDATE SaleOperation"
                MyMark = MyMark & " SET SaleOperation.BMoreInfo=" & myGBool.VBtoSQL(GA.BaseType)
                MyMark = MyMark & " FROM CashState AS CS"

        End Select

        MyMark = MyMark & " WHERE CS.CompanyCode=SaleOperation.CompanyCode"
        MyMark = MyMark & " AND CS.InternalRef=SaleOperation.CashState_InternalRef"
        MyMark = MyMark & " AND SaleOperation.Amount=0"

        If CalendarCode Is Nothing Then
            ' Both bounds are inclusive and compared against the cash state's accounting date, not
            ' the time of sale.
            MyMark = MyMark & " AND CS.AccountingDate >= " & DateDeb.DateTimeVBtoSQL(GAccount.GAGlobal.GA.BaseType)
            MyMark = MyMark & " AND CS.AccountingDate <= " & DateEnd.DateTimeVBtoSQL(GAccount.GAGlobal.GA.BaseType)
        Else
            MyMark = MyMark & QCalendarLimit
        End If

        ' Clearing first and setting second leaves BMoreInfo True for the in-range free operations
        ' that own a free-code entry, and False for all others. The third UNION part selects on
        ' False to find free operations without such an entry.
        FileSucceded = GA.ExecuteQuery(MyMark)

        Select Case GA.BaseType
            Case GBasic.GDeclaration.EDBDriverType.EAccess
                ' Second marking pass: sets BMoreInfo on the in-range zero-amount operations that
                ' own at least one SaleMoreInfo row whose code is the company's
                ' FreeBookSaleDiscount_Code.
                MyMark = "UPDATE SaleOperation,CashState as CS,SaleMoreInfo SET SaleOperation.BMoreInfo=" & myGBool2.VBtoSQL(GA.BaseType)
            Case GBasic.GDeclaration.EDBDriverType.ESQLServer
                MyMark = "UPDATE SaleOperation"
                MyMark = MyMark & " SET SaleOperation.BMoreInfo=" & myGBool2.VBtoSQL(GA.BaseType)
                MyMark = MyMark & " FROM CashState AS CS, SaleMoreInfo"
        End Select
        MyMark = MyMark & " WHERE CS.CompanyCode=SaleOperation.CompanyCode"
        MyMark = MyMark & " AND CS.InternalRef=SaleOperation.CashState_InternalRef"
        If CalendarCode Is Nothing Then
            MyMark = MyMark & " AND CS.AccountingDate >= " & DateDeb.DateTimeVBtoSQL(GA.BaseType)
            MyMark = MyMark & " AND CS.AccountingDate <= " & DateEnd.DateTimeVBtoSQL(GA.BaseType)
        Else
            MyMark = MyMark & QCalendarLimit
        End If
        MyMark = MyMark & " AND SaleMoreInfo.MoreInfoCode " & Company.FreeBookSaleDiscount_Code.VBtoSQLEgal()
        ' A SaleMoreInfo row belongs to its operation through the three-part key: company, cash
        ' state reference and operation reference. All three must match, or entries of other
        ' operations would be joined.
        MyMark = MyMark & " AND SaleOperation.CompanyCode=SaleMoreInfo.SaleOperation_CompanyCode"
        MyMark = MyMark & " AND SaleOperation.CashState_InternalRef=SaleMoreInfo.SaleOperation_CashStateRef"
        MyMark = MyMark & " AND SaleOperation.InternalRef=SaleMoreInfo.SaleOperation_InternalRef"
        MyMark = MyMark & " AND SaleOperation.Amount=0"

        FileSucceded = GAccount.GAGlobal.GA.ExecuteQuery(MyMark)

        'remplissage de la table TMP
        MyMark = "( SELECT S.TicketCompanyCode,S.TicketCode,S.TicketMinUnit,S.TicketUsage"
        ' First query part: one row per group of free-code entries. Each SaleMoreInfo row (MI)
        ' with the free-discount code adds its own Quantity, and its Info value is upper-cased as
        ' Free. The bare NULL keeps column positions aligned with the third part, which places
        ' S.InternalRef there.
        MyMark = MyMark & ",S.TicketPrice,S.PriceGroupCode"
        MyMark = MyMark & ", S.ContractCustomerCode"

        MyMark = MyMark & "," & GB.SQLConverter.GUCase(GA.BaseType, "MI.Info")
        MyMark = MyMark & " as Free"
        MyMark = MyMark & ", Sum(MI.Quantity) AS Quantity, NULL"
        If Detail = True Then
            ' A free entry's ticket number is the operation's first number offset by the entry's
            ' NumOrder. With first number 1000 and NumOrder 3, the value is (1000 + 3) - 1 = 1002,
            ' so NumOrder 1 maps to the first ticket itself.
            MyMark = MyMark & ", (S." & myNumTk & "+MI.NumOrder)-1 as NumTicket"
        End If
        If Info1 = True Then
            MyMark = MyMark & "," & GB.SQLConverter.GUCase(GA.BaseType, "MI1.info") & " aS Info1"
        End If
        If Info2 = True Then
            MyMark = MyMark & "," & GB.SQLConverter.GUCase(GA.BaseType, "MI2.info") & " as Info2"
        End If
        ' AccountingDate is selected whenever something downstream reads it: calendar mode needs
        ' it to find each row's period, and the Date grouping reads it in FillData for the column
        ' code.
        If Not CalendarCode Is Nothing Or grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Or grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Or grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Then
            MyMark = MyMark & ", CS.AccountingDate as AccountingDate"
        End If
        ' Grouping-level columns are selected under the names FillData reads. The shift key is
        ' aliased Shift, and the others keep their CashState names. Criteria taken from the
        ' ticket, price group or contract customer need no extra column, because those values are
        ' always present.
        Select Case grp1
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                ' The shift key is text built from trimmed parts: the accounting date as a string,
                ' a space, then cash desk, cash desk model, user and position number, each
                ' separated by a hyphen. Filters on shifts must use this same form.
                MyMark = MyMark & "," & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.AccountingDate"))
                MyMark = MyMark & "+' '+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskCode")
                MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskModelCode")
                MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.UserCode")
                MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.PositionNumber"))
                MyMark = MyMark & " AS [Shift]"
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                MyMark = MyMark & ", CS.UserCode"
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                MyMark = MyMark & ", CS.CashDeskModelCode"
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                MyMark = MyMark & ", CS.CashDeskCode"
        End Select
        ' Same column choice as level one, added only when ctrGrp2 counts this level.
        If ctrGrp2 >= 2 Then
            Select Case grp2
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                    MyMark = MyMark & "," & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.AccountingDate"))
                    MyMark = MyMark & "+' '+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskCode")
                    MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskModelCode")
                    MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.UserCode")
                    MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.PositionNumber"))
                    MyMark = MyMark & " AS [Shift]"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                    MyMark = MyMark & ", CS.UserCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                    MyMark = MyMark & ", CS.CashDeskModelCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                    MyMark = MyMark & ", CS.CashDeskCode"
            End Select
        End If
        If ctrGrp2 >= 3 Then
            Select Case grp3
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                    MyMark = MyMark & "," & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.AccountingDate"))
                    MyMark = MyMark & "+' '+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskCode")
                    MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskModelCode")
                    MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.UserCode")
                    MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.PositionNumber"))
                    MyMark = MyMark & " AS [Shift]"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                    MyMark = MyMark & ", CS.UserCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                    MyMark = MyMark & ", CS.CashDeskModelCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                    MyMark = MyMark & ", CS.CashDeskCode"
            End Select
        End If
        ' Tables are listed with commas and joined through conditions in the WHERE clause. Every
        ' query part repeats the CashState link and the zero-amount test.
        MyMark = MyMark & " FROM SaleOperation AS S, CashState as CS, SaleMoreInfo as MI"
        If Info1 Then
            MyMark = MyMark & ", SaleMoreInfo as MI1"
        End If
        If Info2 Then
            MyMark = MyMark & ", SaleMoreInfo as MI2"
        End If
        MyMark = MyMark & " WHERE CS.CompanyCode=S.CompanyCode"
        MyMark = MyMark & " AND CS.InternalRef=S.CashState_InternalRef"
        MyMark = MyMark & " AND S.Amount=0"
        If CalendarCode Is Nothing Then
            MyMark = MyMark & " AND CS.AccountingDate >= " & DateDeb.DateTimeVBtoSQL(GAccount.GAGlobal.GA.BaseType)
            MyMark = MyMark & " AND CS.AccountingDate <= " & DateEnd.DateTimeVBtoSQL(GAccount.GAGlobal.GA.BaseType)
        Else
            MyMark = MyMark & QCalendarLimit
        End If
        MyMark = MyMark & " AND S.CompanyCode=MI.SaleOperation_CompanyCode"
        MyMark = MyMark & " AND S.CashState_InternalRef=MI.SaleOperation_CashStateRef"
        MyMark = MyMark & " AND S.InternalRef=MI.SaleOperation_InternalRef"
        ' Only entries carrying the company's free-discount code are counted, and only tickets
        ' belonging to the reporting company.
        MyMark = MyMark & " AND MI.MoreInfoCode " & Company.FreeBookSaleDiscount_Code.VBtoSQLEgal()
        MyMark = MyMark & " AND S.TicketCompanyCode " & Company.Code.VBtoSQLEgal()
        ' MI1 and MI2 are matched on the same NumOrder as MI. Each free entry is therefore paired
        ' with the extra information recorded at the same position in the operation, instead of
        ' with every entry of that operation.
        If Info1 = True Then
            MyMark = MyMark & " AND MI.SaleOperation_CompanyCode=MI1.SaleOperation_CompanyCode"
            MyMark = MyMark & " AND MI.SaleOperation_CashStateRef=MI1.SaleOperation_CashStateRef"
            MyMark = MyMark & " AND MI.SaleOperation_InternalRef=MI1.SaleOperation_InternalRef"
            MyMark = MyMark & " AND MI.NumOrder=MI1.NumOrder"
            MyMark = MyMark & " AND MI1.MoreInfoCode " & Company.FreeBookInfo1_Code.VBtoSQLEgal()
        End If
        If Info2 = True Then
            MyMark = MyMark & " AND MI.SaleOperation_CompanyCode=MI2.SaleOperation_CompanyCode"
            MyMark = MyMark & " AND MI.SaleOperation_CashStateRef=MI2.SaleOperation_CashStateRef"
            MyMark = MyMark & " AND MI.SaleOperation_InternalRef=MI2.SaleOperation_InternalRef"
            MyMark = MyMark & " AND MI.NumOrder=MI2.NumOrder"
            MyMark = MyMark & " AND MI2.MoreInfoCode " & Company.FreeBookInfo2_Code.VBtoSQLEgal()
        End If
        ' The shift filter compares the same concatenated expression the Shift column uses. The
        ' other MakeLimit calls each restrict one column, and their text is appended unchanged
        ' after the preceding condition.
        MyMark = MyMark & MakeLimit(shifts, GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.AccountingDate")) & "+' '+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskCode") & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskModelCode") & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.UserCode") & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.PositionNumber")))
        MyMark = MyMark & MakeLimit(Users, "CS.UserCode")
        MyMark = MyMark & MakeLimit(CDs, "CS.CashDeskCode")
        MyMark = MyMark & MakeLimit(CDMs, "CS.CashDeskModelCode")
        MyMark = MyMark & MakeLimit(PGs, "S.PriceGroupCode")
        MyMark = MyMark & MakeLimit(Info1s, "MI1.Info")
        MyMark = MyMark & MakeLimit(Info2s, "MI2.Info")
        MyMark = MyMark & MakeTicketLimit(Tickets)
        ' The free-code filter restricts MI.Info, which only this first part joins. That is why
        ' Mi, set just below, suppresses the UNION parts.
        MyMark = MyMark & MakeLimit(Frees, "MI.Info")
        If Not Frees Is Nothing Then
            If Frees.Count > 0 Then
                Mi = True
            End If
        End If
        ' Every non-aggregated select expression is repeated here, including the upper-cased Info
        ' and the NumTicket formula, because SQL requires each selected expression to be
        ' aggregated or grouped. Any column added to the SELECT needs its twin in this list.
        MyMark = MyMark & " GROUP BY S.TicketCompanyCode,S.TicketCode,S.TicketMinUnit,S.TicketUsage"
        MyMark = MyMark & ",S.TicketPrice, S.PriceGroupCode"
        MyMark = MyMark & "," & GB.SQLConverter.GUCase(GA.BaseType, "MI.Info")
        MyMark = MyMark & ",S.ContractCustomerCode"
        If Info1 = True Then
            MyMark = MyMark & ", MI1.Info "
        End If
        If Info2 = True Then
            MyMark = MyMark & ", MI2.Info "
        End If
        If Detail = True Then
            ' Grouping by the computed ticket number keeps one row per free ticket in detail mode.
            ' The summary instead sums all entries of a ticket, price group and free code into one
            ' row.
            MyMark = MyMark & ", (S." & myNumTk & "+MI.NumOrder)-1"
        End If
        If Not CalendarCode Is Nothing Or grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Or grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Or grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Then
            MyMark = MyMark & ", CS.AccountingDate"
        End If
        Select Case grp1
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                MyMark = MyMark & "," & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.AccountingDate"))
                MyMark = MyMark & "+' '+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskCode")
                MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskModelCode")
                MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.UserCode")
                MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.PositionNumber"))
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                MyMark = MyMark & ",CS.UserCode"
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                MyMark = MyMark & ",CS.CashDeskModelCode"
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                MyMark = MyMark & ",CS.CashDeskCode"
        End Select
        If ctrGrp2 >= 2 Then
            Select Case grp2
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                    MyMark = MyMark & "," & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.AccountingDate"))
                    MyMark = MyMark & "+' '+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskCode")
                    MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskModelCode")
                    MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.UserCode")
                    MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.PositionNumber"))
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                    MyMark = MyMark & ",CS.UserCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                    MyMark = MyMark & ",CS.CashDeskModelCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                    MyMark = MyMark & ",CS.CashDeskCode"
            End Select
        End If
        If ctrGrp2 >= 3 Then
            Select Case grp3
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                    MyMark = MyMark & "," & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.AccountingDate"))
                    MyMark = MyMark & "+' '+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskCode")
                    MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskModelCode")
                    MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.UserCode")
                    MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.PositionNumber"))
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                    MyMark = MyMark & ",CS.UserCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                    MyMark = MyMark & ",CS.CashDeskModelCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                    MyMark = MyMark & ",CS.CashDeskCode"
            End Select
        End If
        MyMark = MyMark & " )"

        ' Without a free-code filter, the report also counts tickets not covered by a free-code
        ' entry. They come from one or two further UNION parts whose Free is NULL.
        If Not Mi Then

            ' Second part, added only when neither extra-information criterion is set. It covers
            ' operations that have free-code entries but fewer than their ticket count.
            ' QSaleMoreInfoFree supplies the operation key (CC, CI, I), the code MIC and a
            ' quantity Q, and this part reports TicketQuantity - Q. For example, 5 tickets with Q
            ' = 2 give 3.
            If Not Info1 And Not Info2 Then

                MyMark = MyMark & "UNION ( SELECT S.TicketCompanyCode,S.TicketCode,S.TicketMinUnit,S.TicketUsage"
                MyMark = MyMark & ", S.TicketPrice,S.PriceGroupCode,S.ContractCustomerCode"
                MyMark = MyMark & ", NULL as Free"
                MyMark = MyMark & ", SUM(S.TicketQuantity-Q) AS Quantity, NULL"
                If Detail = True Then
                    MyMark = MyMark & ",S." & myNumTk & " as NumTicket"
                End If
                If Info1 = True Then
                    MyMark = MyMark & "," & GB.SQLConverter.GUCase(GA.BaseType, "MI1.info") & " aS Info1"
                End If
                If Info2 = True Then
                    MyMark = MyMark & "," & GB.SQLConverter.GUCase(GA.BaseType, "MI2.info") & " as Info2"
                End If
                If Not CalendarCode Is Nothing Or grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Or grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Or grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Then
                    MyMark = MyMark & ", CS.AccountingDate as AccountingDate"
                End If
                Select Case grp1
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                        MyMark = MyMark & "," & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.AccountingDate"))
                        MyMark = MyMark & "+' '+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskCode")
                        MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskModelCode")
                        MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.UserCode")
                        MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.PositionNumber"))
                        MyMark = MyMark & " AS [Shift]"
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                        MyMark = MyMark & ", CS.UserCode"
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                        MyMark = MyMark & ", CS.CashDeskModelCode"
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                        MyMark = MyMark & ", CS.CashDeskCode"
                End Select
                If ctrGrp2 >= 2 Then
                    Select Case grp2
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                            MyMark = MyMark & "," & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.AccountingDate"))
                            MyMark = MyMark & "+' '+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskCode")
                            MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskModelCode")
                            MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.UserCode")
                            MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.PositionNumber"))
                            MyMark = MyMark & " AS [Shift]"
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                            MyMark = MyMark & ", CS.UserCode"
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                            MyMark = MyMark & ", CS.CashDeskModelCode"
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                            MyMark = MyMark & ", CS.CashDeskCode"
                    End Select
                End If
                If ctrGrp2 >= 3 Then
                    Select Case grp3
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                            MyMark = MyMark & "," & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.AccountingDate"))
                            MyMark = MyMark & "+' '+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskCode")
                            MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskModelCode")
                            MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.UserCode")
                            MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.PositionNumber"))
                            MyMark = MyMark & " AS [Shift]"
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                            MyMark = MyMark & ", CS.UserCode"
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                            MyMark = MyMark & ", CS.CashDeskModelCode"
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                            MyMark = MyMark & ", CS.CashDeskCode"
                    End Select
                End If
                MyMark = MyMark & " FROM SaleOperation AS S, CashState as CS, QSaleMoreInfoFree"
                If Info1 Then
                    MyMark = MyMark & ", SaleMoreInfo as MI1"
                End If
                If Info2 Then
                    MyMark = MyMark & ", SaleMoreInfo as MI2"
                End If
                MyMark = MyMark & " WHERE CS.CompanyCode=S.CompanyCode"
                MyMark = MyMark & " AND CS.InternalRef=S.CashState_InternalRef "
                If CalendarCode Is Nothing Then
                    MyMark = MyMark & " AND CS.AccountingDate >= " & DateDeb.DateTimeVBtoSQL(GAccount.GAGlobal.GA.BaseType)
                    MyMark = MyMark & " AND CS.AccountingDate <= " & DateEnd.DateTimeVBtoSQL(GAccount.GAGlobal.GA.BaseType)
                Else
                    MyMark = MyMark & QCalendarLimit
                End If
                MyMark = MyMark & " AND S.Amount=0 "
                MyMark = MyMark & " AND S.CompanyCode=QSaleMoreInfoFree.CC"
                MyMark = MyMark & " AND S.CashState_InternalRef=QSaleMoreInfoFree.CI"
                MyMark = MyMark & " AND S.InternalRef=QSaleMoreInfoFree.I"
                MyMark = MyMark & " AND QSaleMoreInfoFree.MIC " & Company.FreeBookSaleDiscount_Code.VBtoSQLEgal()
                ' Operations whose entries cover every ticket (TicketQuantity = Q) are left out,
                ' so a fully covered operation appears only in the first part.
                MyMark = MyMark & " AND S.TicketQuantity <> Q "
                MyMark = MyMark & " AND S.TicketCompanyCode " & Company.Code.VBtoSQLEgal()
                If Info1 = True Then
                    MyMark = MyMark & " AND S.CompanyCode=MI1.SaleOperation_CompanyCode"
                    MyMark = MyMark & " AND S.CashState_InternalRef=MI1.SaleOperation_CashStateRef"
                    MyMark = MyMark & " AND S.InternalRef=MI1.SaleOperation_InternalRef"
                    MyMark = MyMark & " AND MI1.MoreInfoCode " & Company.FreeBookInfo1_Code.VBtoSQLEgal()
                End If
                If Info2 = True Then
                    MyMark = MyMark & " AND S.CompanyCode=MI2.SaleOperation_CompanyCode"
                    MyMark = MyMark & " AND S.CashState_InternalRef=MI2.SaleOperation_CashStateRef"
                    MyMark = MyMark & " AND S.InternalRef=MI2.SaleOperation_InternalRef"
                    MyMark = MyMark & " AND MI2.MoreInfoCode " & Company.FreeBookInfo2_Code.VBtoSQLEgal()
                End If
                If Info1 And Info2 Then
                    MyMark = MyMark & " AND MI1.NumOrder = MI2.NumOrder"
                End If
                MyMark = MyMark & MakeLimit(shifts, GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.AccountingDate")) & "+' '+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskCode") & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskModelCode") & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.UserCode") & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.PositionNumber")))
                MyMark = MyMark & MakeLimit(Users, "CS.UserCode")
                MyMark = MyMark & MakeLimit(CDs, "CS.CashDeskCode")
                MyMark = MyMark & MakeLimit(CDMs, "CS.CashDeskModelCode")
                MyMark = MyMark & MakeLimit(PGs, "S.PriceGroupCode")
                MyMark = MyMark & MakeTicketLimit(Tickets)
                MyMark = MyMark & MakeLimit(Info1s, "MI1.Info")
                MyMark = MyMark & MakeLimit(Info2s, "MI2.Info")
                MyMark = MyMark & " GROUP BY S.TicketCompanyCode,S.TicketCode,S.TicketMinUnit,S.TicketUsage"
                MyMark = MyMark & ",S.TicketPrice, S.PriceGroupCode, S.ContractCustomerCode"
                If Info1 = True Then
                    MyMark = MyMark & ", MI1.Info"
                End If
                If Info2 = True Then
                    MyMark = MyMark & ", MI2.Info"
                End If
                If Detail = True Then
                    ' In detail mode, the uncovered tickets of an operation are grouped under the
                    ' operation's own first number rather than one number per ticket.
                    MyMark = MyMark & ", S." & myNumTk
                End If
                If Not CalendarCode Is Nothing Or grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Or grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Or grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Then
                    MyMark = MyMark & ", CS.AccountingDate"
                End If
                Select Case grp1
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                        MyMark = MyMark & "," & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.AccountingDate"))
                        MyMark = MyMark & "+' '+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskCode")
                        MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskModelCode")
                        MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.UserCode")
                        MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.PositionNumber"))
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                        MyMark = MyMark & ",CS.UserCode"
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                        MyMark = MyMark & ",CS.CashDeskModelCode"
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                        MyMark = MyMark & ",CS.CashDeskCode"
                End Select
                If ctrGrp2 >= 2 Then
                    Select Case grp2
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                            MyMark = MyMark & "," & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.AccountingDate"))
                            MyMark = MyMark & "+' '+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskCode")
                            MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskModelCode")
                            MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.UserCode")
                            MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.PositionNumber"))
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                            MyMark = MyMark & ",CS.UserCode"
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                            MyMark = MyMark & ",CS.CashDeskModelCode"
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                            MyMark = MyMark & ",CS.CashDeskCode"
                    End Select
                End If
                If ctrGrp2 >= 3 Then
                    Select Case grp3
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                            MyMark = MyMark & "," & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.AccountingDate"))
                            MyMark = MyMark & "+' '+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskCode")
                            MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskModelCode")
                            MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.UserCode")
                            MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.PositionNumber"))
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                            MyMark = MyMark & ",CS.UserCode"
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                            MyMark = MyMark & ",CS.CashDeskModelCode"
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                            MyMark = MyMark & ",CS.CashDeskCode"
                    End Select
                End If
                MyMark = MyMark & " ) "
            End If

            ' Third part: zero-amount operations whose BMoreInfo is False, meaning they have no
            ' free-code entry. Without extra-information criteria, the quantity is the ticket
            ' count. With one or both criteria, it is the Quantity of the joined entries, using
            ' MI1 when both are set.
            MyMark = MyMark & " UNION ( SELECT S.TicketCompanyCode,S.TicketCode,S.TicketMinUnit,S.TicketUsage"
            MyMark = MyMark & ",S.TicketPrice, S.PriceGroupCode, S.ContractCustomerCode"
            MyMark = MyMark & ", NULL AS Free"
            If Not Info1 And Not Info2 Then
                ' S.InternalRef is selected and grouped so that each operation stays a separate
                ' row. It fills the column the other parts set to NULL.
                MyMark = MyMark & ", Sum(S.TicketQuantity) AS Quantity,S.InternalRef"
            ElseIf Info1 And Info2 Then
                MyMark = MyMark & ", SUM(MI1.Quantity) AS Quantity,S.InternalRef"
            Else
                If Info1 Then
                    MyMark = MyMark & ", SUM(MI1.Quantity) AS Quantity,S.InternalRef"
                End If
                If Info2 Then
                    MyMark = MyMark & ", SUM(MI2.Quantity) AS Quantity,S.InternalRef"
                End If
            End If
            If Detail = True Then
                MyMark = MyMark & ", S." & myNumTk & " as NumTicket"
            End If
            If Info1 Then
                MyMark = MyMark & ", " & GB.SQLConverter.GUCase(GA.BaseType, "MI1.info") & " AS Info1"
            End If
            If Info2 Then
                MyMark = MyMark & ", " & GB.SQLConverter.GUCase(GA.BaseType, "MI2.info") & " AS Info2"
            End If
            If Not CalendarCode Is Nothing Or grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Or grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Or grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Then
                MyMark = MyMark & ", CS.AccountingDate as AccountingDate"
            End If
            Select Case grp1
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                    MyMark = MyMark & "," & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.AccountingDate"))
                    MyMark = MyMark & "+' '+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskCode")
                    MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskModelCode")
                    MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.UserCode")
                    MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.PositionNumber"))
                    MyMark = MyMark & " AS [Shift]"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                    MyMark = MyMark & ",CS.UserCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                    MyMark = MyMark & ",CS.CashDeskModelCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                    MyMark = MyMark & ",CS.CashDeskCode"
            End Select
            If ctrGrp2 >= 2 Then
                Select Case grp2
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                        MyMark = MyMark & "," & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.AccountingDate"))
                        MyMark = MyMark & "+' '+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskCode")
                        MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskModelCode")
                        MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.UserCode")
                        MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.PositionNumber"))
                        MyMark = MyMark & " AS [Shift]"
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                        MyMark = MyMark & ", CS.UserCode"
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                        MyMark = MyMark & ", CS.CashDeskModelCode"
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                        MyMark = MyMark & ", CS.CashDeskCode"
                End Select
            End If
            If ctrGrp2 >= 3 Then
                Select Case grp3
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                        MyMark = MyMark & "," & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.AccountingDate"))
                        MyMark = MyMark & "+' '+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskCode")
                        MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskModelCode")
                        MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.UserCode")
                        MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.PositionNumber"))
                        MyMark = MyMark & " AS [Shift]"
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                        MyMark = MyMark & ", CS.UserCode"
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                        MyMark = MyMark & ", CS.CashDeskModelCode"
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                        MyMark = MyMark & ", CS.CashDeskCode"
                End Select
            End If
            MyMark = MyMark & " FROM SaleOperation AS S, CashState as CS"
            If Info1 = True Then
                MyMark = MyMark & ",SaleMoreInfo as MI1 "
            End If
            If Info2 = True Then
                MyMark = MyMark & ",SaleMoreInfo as MI2 "
            End If
            MyMark = MyMark & " WHERE CS.CompanyCode=S.CompanyCode"
            MyMark = MyMark & " AND CS.InternalRef=S.CashState_InternalRef "
            If CalendarCode Is Nothing Then
                MyMark = MyMark & " AND CS.AccountingDate >= " & DateDeb.DateTimeVBtoSQL(GA.BaseType)
                MyMark = MyMark & " AND CS.AccountingDate <= " & DateEnd.DateTimeVBtoSQL(GA.BaseType)
            Else
                MyMark = MyMark & QCalendarLimit
            End If
            MyMark = MyMark & " AND S.Amount=0"
            ' The False literal here must match the literal used by the first marking pass,
            ' because this part keeps exactly the operations that pass left unmarked.
            MyMark = MyMark & " AND S.BMoreInfo=" & myGBool.VBtoSQL(GA.BaseType)
            MyMark = MyMark & " AND S.TicketCompanyCode " & Company.Code.VBtoSQLEgal()
            If Info1 = True Then
                MyMark = MyMark & " AND S.CompanyCode=MI1.SaleOperation_CompanyCode"
                MyMark = MyMark & " AND S.CashState_InternalRef=MI1.SaleOperation_CashStateRef"
                MyMark = MyMark & " AND S.InternalRef=MI1.SaleOperation_InternalRef"
                MyMark = MyMark & " AND MI1.MoreInfoCode " & Company.FreeBookInfo1_Code.VBtoSQLEgal()
            End If
            If Info2 = True Then
                MyMark = MyMark & " AND S.CompanyCode=MI2.SaleOperation_CompanyCode"
                MyMark = MyMark & " AND S.CashState_InternalRef=MI2.SaleOperation_CashStateRef"
                MyMark = MyMark & " AND S.InternalRef=MI2.SaleOperation_InternalRef"
                MyMark = MyMark & " AND MI2.MoreInfoCode " & Company.FreeBookInfo2_Code.VBtoSQLEgal()
            End If
            ' When both extra-information joins are active, MI1 and MI2 are paired on NumOrder.
            ' One entry's two values then share a row instead of forming every combination.
            If Info1 And Info2 Then
                MyMark = MyMark & " AND MI1.NumOrder = MI2.NumOrder"
            End If
            MyMark = MyMark & MakeLimit(shifts, GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.AccountingDate")) & "+' '+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskCode") & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskModelCode") & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.UserCode") & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.PositionNumber")))
            MyMark = MyMark & MakeLimit(Users, "CS.UserCode")
            MyMark = MyMark & MakeLimit(CDs, "CS.CashDeskCode")
            MyMark = MyMark & MakeLimit(CDMs, "CS.CashDeskModelCode")
            MyMark = MyMark & MakeLimit(PGs, "S.PriceGroupCode")
            MyMark = MyMark & MakeTicketLimit(Tickets)
            MyMark = MyMark & MakeLimit(Info1s, "MI1.Info")
            MyMark = MyMark & MakeLimit(Info2s, "MI2.Info")
            MyMark = MyMark & " GROUP BY S.TicketCompanyCode,S.TicketCode,S.TicketMinUnit,S.TicketUsage"
            MyMark = MyMark & ",S.TicketPrice, S.PriceGroupCode, S.ContractCustomerCode,S.InternalRef"
            If Info1 = True Then
                MyMark = MyMark & ", MI1.Info "
            End If
            If Info2 = True Then
                MyMark = MyMark & ", MI2.Info "
            End If
            If Detail = True Then
                MyMark = MyMark & ", Abs(S.TicketQuantity), S." & myNumTk
            End If
            If Not CalendarCode Is Nothing Or grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Or grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Or grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Then
                MyMark = MyMark & ", CS.AccountingDate"
            End If
            Select Case grp1
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                    MyMark = MyMark & "," & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.AccountingDate"))
                    MyMark = MyMark & "+' '+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskCode")
                    MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskModelCode")
                    MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.UserCode")
                    MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.PositionNumber"))
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                    MyMark = MyMark & ",CS.UserCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                    MyMark = MyMark & ",CS.CashDeskModelCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                    MyMark = MyMark & ",CS.CashDeskCode"
            End Select
            If ctrGrp2 >= 2 Then
                Select Case grp2
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                        MyMark = MyMark & "," & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.AccountingDate"))
                        MyMark = MyMark & "+' '+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskCode")
                        MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskModelCode")
                        MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.UserCode")
                        MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.PositionNumber"))
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                        MyMark = MyMark & ",CS.UserCode"
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                        MyMark = MyMark & ",CS.CashDeskModelCode"
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                        MyMark = MyMark & ",CS.CashDeskCode"
                End Select
            End If
            If ctrGrp2 >= 3 Then
                Select Case grp3
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                        MyMark = MyMark & "," & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.AccountingDate"))
                        MyMark = MyMark & "+' '+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskCode")
                        MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskModelCode")
                        MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.UserCode")
                        MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.PositionNumber"))
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                        MyMark = MyMark & ",CS.UserCode"
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                        MyMark = MyMark & ",CS.CashDeskModelCode"
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                        MyMark = MyMark & ",CS.CashDeskCode"
                End Select
            End If
            MyMark = MyMark & " ) "

        End If

        ' MyResult stays open for the row loop. A failure here returns False after the report
        ' table has already been emptied and BMoreInfo rewritten.
        FileSucceded = GA.ExecuteQueryWithResultNoNbr(MyMark, MyResult)

        If Not FileSucceded Then
            Return False
        Else

            ' MakeTS builds Labels from the statistic, accounting, type and ticket criteria. The
            ' row loop looks up company + ticket code + min unit in it, and a row with no
            ' non-empty label is skipped. This collection therefore decides which tickets reach
            ' the report.
            FileSucceded = MakeTS(Company.Code, Stats, Accs, Types, Tickets, Labels)

            ' FileSucceded is overwritten by each helper call here and by the FindMoreInfo lookups
            ' below. The check before the loop sees the latest of them. MakeColLabel for levels
            ' two and three runs only while the previous call succeeded.
            FileSucceded = MakeFreeCodes(Company.Code)
            FileSucceded = MakeColLabel(Col2, Company.Code, grp1)
            If ctrGrp2 >= 2 AndAlso FileSucceded Then
                FileSucceded = MakeColLabel(Col4, Company.Code, grp2)
            End If
            If ctrGrp2 >= 3 AndAlso FileSucceded Then
                FileSucceded = MakeColLabel(Col6, Company.Code, grp3)
            End If
            ' Group-code collections are built only for criteria that one of the levels actually
            ' uses. These are the same cases in which FillData reads them.
            If grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCTicketType Or grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCTicketType Or grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCTicketType Then
                FileSucceded = MakeGroupLabel(Company.Code, Types, TicketTypes, GD.GetGroupTypeCode(GData.GDeclaration.EGroupTypeCode.EGCTicketType))
            End If
            If grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCTicketacc Or grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCTicketacc Or grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCTicketacc Then
                FileSucceded = MakeGroupLabel(Company.Code, Accs, TicketAccs, GD.GetGroupTypeCode(GData.GDeclaration.EGroupTypeCode.EGCTicketAcc))
            End If
            If grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCStatGroup Or grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCStatGroup Or grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCStatGroup Then
                FileSucceded = MakeGroupLabel(Company.Code, Stats, TicketStats, GD.GetGroupTypeCode(GData.GDeclaration.EGroupTypeCode.EGCStats))
            End If
            Dim bCust As Boolean = ((grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomerType) Or (grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomerType) Or (grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomerType))
            Dim bContract As Boolean = ((grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCContract) Or (grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCContract) Or (grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCContract))
            Dim bContractType As Boolean = ((grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCContractType) Or (grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCContractType) Or (grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCContractType))
            ' Clients is needed only for the contract customer type, contract and contract type
            ' groupings, all of which look customers up by ContractCustomerCode.
            If bCust = True Or bContract = True Or bContractType = True Then
                FileSucceded = MakeContractCustomer(Company.Code, Clients, Nothing, Nothing, Nothing, Nothing)
            End If

            MI1Ok = False
            MI2Ok = False
            ' MInfo is reused for both lookups. Only its MIType is read, right after each call, so
            ' the second lookup overwriting the first is harmless.
            If Info1 Then
                FileSucceded = GD.FindMoreInfo(Company.FreeBookInfo1_CompanyCode, Company.FreeBookInfo1_Code, MInfo)
                If FileSucceded Then
                    If MInfo.MIType = GData.GDeclaration.EMoreInfoType.EMITFree Then
                        MI1Ok = True
                    End If
                End If
            End If
            If Info2 Then
                FileSucceded = GD.FindMoreInfo(Company.FreeBookInfo2_CompanyCode, Company.FreeBookInfo2_Code, MInfo)
                If FileSucceded Then
                    If MInfo.MIType = GData.GDeclaration.EMoreInfoType.EMITFree Then
                        MI2Ok = True
                    End If
                End If
            End If

            ' GetCodesInCriterion splits each criteria collection into codes to keep and codes to
            ' exclude. ValidateValueInFilter then tests one ticket attribute against both lists.
            ' These four filters need ticket master data, so they run per row here rather than in
            ' the SQL.
            Dim SearchProductTypes As New List(Of String)
            Dim ValueNotInProductType As New List(Of String)
            GetCodesInCriterion(ProductTypes, SearchProductTypes, ValueNotInProductType)

            Dim SearchCustomerTypes As New List(Of String)
            Dim ValueNotInCustomderType As New List(Of String)
            GetCodesInCriterion(CustomerTypes, SearchCustomerTypes, ValueNotInCustomderType)
            Dim SearchUnits As New List(Of String)
            Dim ValueNotInUnit As New List(Of String)
            GetCodesInCriterion(Units, SearchUnits, ValueNotInUnit)
            Dim SearchValididies As New List(Of String)
            Dim ValueNotInValidity As New List(Of String)
            GetCodesInCriterion(Validities, SearchValididies, ValueNotInValidity)

            ' FileSucceded holds the result of the most recent helper or lookup above. When it is
            ' False, the method returns False without writing any row. When the query returned no
            ' rows, it returns True with an empty report table.
            If FileSucceded Then
                If Not MyResult.EOF Then
                    If Detail Then
                        ' The first row seeds NumFirstTicket, since there is no earlier row to
                        ' take it from when the first run is written.
                        NumFirstTicket = CInt(MyResult.rdoColumns("NumTicket").Value)
                    End If
                    ' The loop also stops as soon as a write fails. The last pending row is then
                    ' not written after the loop.
                    Do While Not (MyResult.EOF Or Not FileSucceded)
                        'Final Select
                        rfBo.PriceGroupCode.SQLToVB(MyResult.rdoColumns("PriceGroupCode").Value)

                        ' When the key has no label, rfBo is replaced by a fresh record so the
                        ' previous row's label is not reused. The non-empty label test below then
                        ' decides whether the row is kept.
                        rfBo.Label = Labels.FindItem(TrimObj(MyResult.rdoColumns("TicketCompanyCode").Value) & TrimObj(MyResult.rdoColumns("TicketCode").Value) & TrimObj(MyResult.rdoColumns("TicketMinUnit").Value))
                        If rfBo.Label Is Nothing Then
                            rfBo = New GRFreeBook
                        End If
                        If rfBo.Label.Value <> String.Empty Then

                            'periode
                            If Not CalendarCode Is Nothing Then
                                Month.Value = CDate(MyResult.rdoColumns("AccountingDate").Value)
                                Ok = FindSalePeriod(Month, Period)
                            End If

                            If Ok Then

                                ' The ticket master is fetched per row. It supplies the product
                                ' type, customer type, unit and code used by the filters, by
                                ' rfBo.Ticket and by FillData.
                                Dim Tk As GTicket = GDataProxy.GetTicket(New GBasic.GBString(TrimObj(MyResult.rdoColumns("TicketCompanyCode").Value)), New GBasic.GBString(TrimObj(MyResult.rdoColumns("TicketCode").Value)), TrimObj(MyResult.rdoColumns("TicketMinUnit").Value))

                                ' The trimmed text is converted to Integer implicitly, which
                                ' Option Strict Off allows. Text that is not a number throws here.
                                Dim TicketUsage As Integer = Trim(CStr(MyResult.rdoColumns("TicketUsage").Value))

                                TicketOk = True

                                ' Each filter runs only while the earlier ones passed. The
                                ' ticket's codes are upper-cased before comparison.
                                If TicketOk Then
                                    TicketOk = ValidateValueInFilter(Tk.ProductType_Code.Value.ToUpper, SearchProductTypes, ValueNotInProductType)
                                End If
                                If TicketOk Then
                                    TicketOk = ValidateValueInFilter(Tk.CustomerType_Code.Value.ToUpper, SearchCustomerTypes, ValueNotInCustomderType)
                                End If
                                If TicketOk Then
                                    TicketOk = ValidateValueInFilter(Tk.Unit_Code.Value.ToUpper, SearchUnits, ValueNotInUnit)
                                End If
                                If TicketOk Then
                                    ' The validity key is the unit code followed by the usage
                                    ' without padding, so unit J with usage 5 gives J5. The stored
                                    ' ticket value below pads the usage to two digits.
                                    TicketOk = ValidateValueInFilter(Tk.Unit_Code.Value.ToUpper & TicketUsage.ToString, SearchValididies, ValueNotInValidity)
                                End If
                                If TicketOk Then

                                    rfBo.PeriodStartDate.Value = Period.StartDate.Value
                                    rfBo.PeriodEndDate.Value = Period.EndDate.Value
                                    rfBo.PeriodLabel.Value = Period.PeriodType_Code.Value

                                    rfBo.CompanyCode.SQLToVB(MyResult.rdoColumns("TicketCompanyCode").Value)
                                    ' The stored ticket is the code plus the usage padded to two
                                    ' digits: code ABC with usage 7 gives ABC07. Two usages of one
                                    ' ticket code are therefore kept apart when merging.
                                    rfBo.Ticket.Value = Tk.Code.Value & TicketUsage.ToString("00")
                                    If Detail Then
                                        rfBo.NumTicket = CInt(MyResult.rdoColumns("NumTicket").Value)
                                    Else
                                        rfBo.NumTicket = 0
                                    End If

                                    ' A NULL quantity leaves InfoQte unchanged in the reused rfBo,
                                    ' so the row carries the previous value.
                                    If Not IsDBNull(MyResult.rdoColumns("Quantity").Value) Then
                                        rfBo.InfoQte = CInt(MyResult.rdoColumns("Quantity").Value)
                                    End If

                                    ' Free is NULL for rows from the UNION parts. The label is
                                    ' looked up with company code + free code, the key
                                    ' MakeFreeCodes builds.
                                    rfBo.Info.SQLToVB(MyResult.rdoColumns("Free"))
                                    rfBo.InfoLabel.Value = FindLabel(FreeCodes, rfBo.CompanyCode.Value & rfBo.Info.Value)

                                    ' The Info1 and Info2 columns exist in the result only when
                                    ' their flags added them to the query, so they are read only
                                    ' under the same flags.
                                    If Info1 Then
                                        rfBo.Info1.SQLToVB(MyResult.rdoColumns("Info1"))

                                    End If
                                    If Info2 Then
                                        rfBo.Info2.SQLToVB(MyResult.rdoColumns("Info2"))
                                    End If

                                    ' Without DetailGroup, the six Col fields are not set here.
                                    ' They keep whatever rfBo held and are compared unchanged in
                                    ' the merge test below.
                                    If DetailGroup Then
                                        FillData(grp1, Detail, MyResult, Tk, TicketUsage, Col2, rfBo.Info.Value, rfBo.Col1, rfBo.Col2)
                                        ' A missing level is blanked so that stale values from an
                                        ' earlier row do not split or join runs.
                                        If ctrGrp2 >= 2 Then
                                            FillData(grp2, Detail, MyResult, Tk, TicketUsage, Col4, rfBo.Info.Value, rfBo.Col3, rfBo.Col4)
                                        Else
                                            rfBo.Col3.Value = String.Empty
                                            rfBo.Col4.Value = String.Empty
                                        End If
                                        If ctrGrp2 >= 3 Then
                                            FillData(grp3, Detail, MyResult, Tk, TicketUsage, Col6, rfBo.Info.Value, rfBo.Col5, rfBo.Col6)
                                        Else
                                            rfBo.Col5.Value = String.Empty
                                            rfBo.Col6.Value = String.Empty
                                        End If
                                    End If

                                    ' Consecutive rows form one run when they agree on price
                                    ' group, ticket, free code, both extra values, period and all
                                    ' six group columns. The row's quantity is then added to the
                                    ' pending total. NumTicket is not compared, so equal detail
                                    ' rows merge. For example, quantities 2 then 3 leave InfoQte =
                                    ' 5 after the copy below.
                                    If (rfBo.PriceGroupCode.Value = ReturnFree.PriceGroupCode.Value) And _
                                            (rfBo.Ticket.Value = ReturnFree.Ticket.Value) And _
                                            (rfBo.Info.Value = ReturnFree.Info.Value) And _
                                            (rfBo.Info1.Value = ReturnFree.Info1.Value) And _
                                            (rfBo.Info2.Value = ReturnFree.Info2.Value) And _
                                            (rfBo.PeriodStartDate.Value = ReturnFree.PeriodStartDate.Value) And _
                                            (rfBo.PeriodEndDate.Value = ReturnFree.PeriodEndDate.Value) And _
                                            (rfBo.Col1.Value = ReturnFree.Col1.Value) And _
                                            (rfBo.Col2.Value = ReturnFree.Col2.Value) And _
                                            (rfBo.Col3.Value = ReturnFree.Col3.Value) And _
                                            (rfBo.Col4.Value = ReturnFree.Col4.Value) And _
                                            (rfBo.Col5.Value = ReturnFree.Col5.Value) And _
                                            (rfBo.Col6.Value = ReturnFree.Col6.Value) Then
                                        NumMi = True
                                        Quantity = ReturnFree.InfoQte + rfBo.InfoQte
                                        rfBo.InfoQte = Quantity
                                    ElseIf (ReturnFree.PriceGroupCode.Value <> String.Empty) _
                                            And ReturnFree.Ticket.Value <> String.Empty Then

                                        ' Keys differ, so the pending record is complete and is
                                        ' written. The empty price-group or ticket test above
                                        ' skips the write while ReturnFree is still the blank
                                        ' initial record. At that point Quantity already equals
                                        ' ReturnFree.InfoQte because of the previous copy.
                                        If NumMi Then
                                            ReturnFree.InfoQte = Quantity
                                        End If
                                        ReturnFree.NumTicket = NumFirstTicket
                                        FileSucceded = ReturnFree.AddNew(True, MI1Ok, MI2Ok)

                                        ' The current row starts a new run. Its ticket number
                                        ' becomes the run's first number, and the merge state
                                        ' returns to its initial values.
                                        NumFirstTicket = rfBo.NumTicket
                                        NumMi = False
                                        Quantity = 1

                                        If FileSucceded Then
                                            I = I + 1
                                            ' The status bar is refreshed only on every 50th write
                                            ' (50, 100, …) to limit screen updates during long
                                            ' loops.
                                            If I Mod 50 = 0 Then
                                                DisplayStatus(StatusBar, _
                                                    MMessage.FindMessage(0, 1) & " (" & I & ")")
                                            End If
                                        End If
                                    End If

                                    ' And, unlike AndAlso, evaluates CopyRFreeBook even after a
                                    ' failed write, so ReturnFree always ends up holding the
                                    ' current row. A write failure still ends the loop through
                                    ' FileSucceded.
                                    FileSucceded = CopyRFreeBook(ReturnFree, rfBo) And FileSucceded

                                End If

                            End If

                        End If
                        ' MoveNext runs for skipped rows as well. A filtered-out row neither joins
                        ' nor breaks the current run.
                        MyResult.MoveNext()
                    Loop

                    ' The last pending record is still in ReturnFree when the loop ends, so it is
                    ' written here with the ticket number of the first row of its merged run.
                    If FileSucceded And ReturnFree.PriceGroupCode.Value <> String.Empty _
                            And ReturnFree.Ticket.Value <> String.Empty Then
                        ReturnFree.NumTicket = NumFirstTicket
                        FileSucceded = ReturnFree.AddNew(True, MI1Ok, MI2Ok)
                    End If

                    ' The counter and progress message run whenever FileSucceded is still True
                    ' here.
                    If FileSucceded Then
                        I = I + 1
                        If I Mod 50 = 0 Then
                            DisplayStatus(StatusBar, _
                                MMessage.FindMessage(0, 1) & " (" & I & ")")
                        End If
                    End If
                End If
            Else
                Return False
            End If

            Return FileSucceded

        End If

    End Function

    ''' <summary>
    ''' Computes one grouping level's column pair for the current row: colCode is the grouping value
    ''' and colLabel its display text. The first Select sets colCode and, for most criteria, a
    ''' search key. The second Select takes the label from that key, the ticket or the validity
    ''' lookup. colCode and colLabel are rfBo fields passed ByRef, so an unassigned one keeps the
    ''' previous row's value.
    ''' </summary>
    Private Sub FillData(ByVal grp As GDeclaration.ESaleBookGrpCriteria, ByVal detail As Boolean, ByVal myResult As GMDBResultSet, ByVal Ticket As GData.GTicket, ByVal TicketUsage As Integer, ByVal LabelList As GCollectionGBString, ByVal Info As String, ByRef colCode As GBString, ByRef colLabel As GBString)

        ' searchCode starts empty on each call and is passed to FindLabel only in the final Case
        ' Else.
        Dim searchCode As New GBString

        Select Case grp

            Case GDeclaration.ESaleBookGrpCriteria.ESBGCTime
                ' The code is the unit code plus the usage padded to two digits: unit J with usage
                ' 3 gives J03. The label comes from FindBestValidityLabel in the second Select,
                ' not from LabelList.
                colCode.Value = Ticket.Unit_Code.Value & TicketUsage.ToString("00")

            Case GDeclaration.ESaleBookGrpCriteria.ESbGCProduct
                colCode.Value = Ticket.ProductType_Code.Value
                ' Search keys join company and code with a hyphen, so company C1 and product type
                ' P2 give C1-P2. FindLabel finds a label in LabelList only under that exact form.
                searchCode.Value = Ticket.ProductType_CompanyCode.Value & "-" & Ticket.ProductType_Code.Value

            Case GDeclaration.ESaleBookGrpCriteria.ESBGCCustomer
                colCode.Value = Ticket.CustomerType_Code.Value
                searchCode.Value = Ticket.CustomerType_CompanyCode.Value & "-" & Ticket.CustomerType_Code.Value

            Case GDeclaration.ESaleBookGrpCriteria.ESBGCProductCustomer
                colCode.Value = Ticket.ProductType_Code.Value & Ticket.CustomerType_Code.Value
                ' The code concatenates both type codes without a separator, while the search key
                ' uses the ticket's own company and hyphens between all three parts.
                searchCode.Value = Ticket.CompanyCode.Value & "-" & Ticket.ProductType_Code.Value & "-" & Ticket.CustomerType_Code.Value

            Case GDeclaration.ESaleBookGrpCriteria.ESBGCTicket
                colCode.Value = Ticket.Code.Value & TicketUsage.ToString("00")
                searchCode.Value = String.Empty

            Case GDeclaration.ESaleBookGrpCriteria.ESBGCStatGroup
                ' The group code is found in TicketStats under company + ticket code + min unit,
                ' the same key used for Labels. Its label is then searched under
                ' company-groupcode.
                colCode.Value = FindLabel(TicketStats, Ticket.CompanyCode.Value & Ticket.Code.Value & Ticket.MinUnit)
                searchCode.Value = Ticket.CompanyCode.Value & "-" & colCode.Value

            Case GDeclaration.ESaleBookGrpCriteria.ESBGCTicketType
                colCode.Value = FindLabel(TicketTypes, Ticket.CompanyCode.Value & Ticket.Code.Value & Ticket.MinUnit)
                searchCode.Value = Ticket.CompanyCode.Value & "-" & colCode.Value

            Case GDeclaration.ESaleBookGrpCriteria.ESBGCTicketacc
                colCode.Value = FindLabel(TicketAccs, Ticket.CompanyCode.Value & Ticket.Code.Value & Ticket.MinUnit)
                searchCode.Value = Ticket.CompanyCode.Value & "-" & colCode.Value

            Case GDeclaration.ESaleBookGrpCriteria.ESBGCFreeCode
                ' Info is the upper-cased Free column passed in from rfBo, so grouping by free
                ' code uses the same value as the merge test.
                colCode.Value = Info
                searchCode.Value = Ticket.CompanyCode.Value & "-" & colCode.Value

            ' The Date case sets both the code and the label here. The second Select has an empty
            ' Date case so that this label is kept.
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCDate

                Dim bDate As New GBDate
                bDate.Value = CDate(myResult.rdoColumns("AccountingDate").Value)

                colCode.Value = bDate.DateFormatStringRevDB
                colLabel.Value = bDate.DateFormatString

            Case GDeclaration.ESaleBookGrpCriteria.ESBGCPriceGroup
                ' These columns are read straight from the result. PriceGroupCode and
                ' ContractCustomerCode are always selected; Shift, UserCode, CashDeskModelCode and
                ' CashDeskCode are selected only when a level uses them, which is when these cases
                ' are reached.
                colCode.SQLToVB(myResult.rdoColumns("PriceGroupCode").Value)
                searchCode.Value = Ticket.CompanyCode.Value & "-" & colCode.Value

            Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                colCode.SQLToVB(myResult.rdoColumns("Shift").Value)
                searchCode.Value = String.Empty

            Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                colCode.SQLToVB(myResult.rdoColumns("UserCode").Value)
                searchCode.Value = Ticket.CompanyCode.Value & "-" & colCode.Value

            Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                colCode.SQLToVB(myResult.rdoColumns("CashDeskModelCode").Value)
                searchCode.Value = Ticket.CompanyCode.Value & "-" & colCode.Value

            Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                colCode.SQLToVB(myResult.rdoColumns("CashDeskCode").Value)
                searchCode.Value = Ticket.CompanyCode.Value & "-" & colCode.Value

            Case GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomer
                colCode.SQLToVB(myResult.rdoColumns("ContractCustomerCode").Value)
                searchCode.Value = Ticket.CompanyCode.Value & "-" & colCode.Value

            ' Rows without a contract customer get an empty code and search key. Otherwise the
            ' customer comes from Clients, which Make fills when one of these three criteria is in
            ' use.
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomerType
                searchCode.Value = String.Empty
                colCode.Value = String.Empty
                If Not IsDBNull(myResult.rdoColumns("ContractCustomerCode").Value) Then
                    Dim Cust As GCustomer = Clients.FindItem(TrimObj(myResult.rdoColumns("ContractCustomerCode").Value))
                    colCode.Value = Cust.CustomerType.Value
                    searchCode.Value = Cust.CompanyCode.Value & "-" & colCode.Value
                End If

            Case GDeclaration.ESaleBookGrpCriteria.ESBGCContract
                searchCode.Value = String.Empty
                colCode.Value = String.Empty
                If Not IsDBNull(myResult.rdoColumns("ContractCustomerCode").Value) Then
                    Dim Cust As GCustomer = Clients.FindItem(TrimObj(myResult.rdoColumns("ContractCustomerCode").Value))
                    colCode.Value = Cust.ContractCode.Value
                    searchCode.Value = Cust.CompanyCode.Value & "-" & Cust.ContractCode.Value

                End If

            Case GDeclaration.ESaleBookGrpCriteria.ESBGCContractType
                searchCode.Value = String.Empty
                colCode.Value = String.Empty
                If Not IsDBNull(myResult.rdoColumns("ContractCustomerCode").Value) Then
                    Dim Cust As GCustomer = Clients.FindItem(TrimObj(myResult.rdoColumns("ContractCustomerCode").Value))
                    ' The code shown is the text of message table 60 for the contract type. The
                    ' search key is the bare type value with no company prefix.
                    colCode.Value = GD.MMessage.FindMessage(60, Cust.ContractType)
                    searchCode.Value = Cust.ContractType

                End If

        End Select

        ' Label selection runs after the code is known, because the stat, type and account cases
        ' search with a key built from colCode.
        Select Case grp

            Case GDeclaration.ESaleBookGrpCriteria.ESBGCDate

            Case GDeclaration.ESaleBookGrpCriteria.ESBGCTicket

                ' With detail on, the ticket label is not assigned, so colLabel keeps its previous
                ' value.
                If Not detail Then
                    colLabel.Value = Ticket.Label.Value
                End If

            Case GDeclaration.ESaleBookGrpCriteria.ESBGCTime
                ' The validity label depends on the unit and usage together, so it is looked up
                ' directly instead of through LabelList.
                colLabel.Value = FindBestValidityLabel(Ticket.Unit_CompanyCode.Value, Ticket.Unit_Code.Value, TicketUsage)

            Case Else
                ' All remaining criteria, including Shift with its empty search key, take their
                ' label from the level's collection.
                colLabel.Value = FindLabel(LabelList, searchCode.Value)
        End Select

    End Sub

    ''' <summary>
    ''' Copies every field of newRFreeBook into oldRFreeBook value by value, so the pending record
    ''' stays as it is while Make refills rfBo for the next row. It always returns True. A field
    ''' added to GRFreeBook but not copied here would be written with the value from an older row.
    ''' </summary>
    Private Function CopyRFreeBook(ByRef oldRFreeBook As GRFreeBook, ByRef newRFreeBook As GRFreeBook) As Boolean

        oldRFreeBook.CompanyCode.Value = newRFreeBook.CompanyCode.Value
        oldRFreeBook.PriceGroupCode.Value = newRFreeBook.PriceGroupCode.Value

        oldRFreeBook.Ticket.Value = newRFreeBook.Ticket.Value
        oldRFreeBook.Label.Value = newRFreeBook.Label.Value
        oldRFreeBook.NumTicket = newRFreeBook.NumTicket
        oldRFreeBook.Info.Value = newRFreeBook.Info.Value
        oldRFreeBook.InfoLabel.Value = newRFreeBook.InfoLabel.Value
        oldRFreeBook.InfoQte = newRFreeBook.InfoQte
        oldRFreeBook.Info1.Value = newRFreeBook.Info1.Value
        oldRFreeBook.Info2.Value = newRFreeBook.Info2.Value

        oldRFreeBook.Col1.Value = newRFreeBook.Col1.Value
        oldRFreeBook.Col2.Value = newRFreeBook.Col2.Value
        oldRFreeBook.Col3.Value = newRFreeBook.Col3.Value
        oldRFreeBook.Col4.Value = newRFreeBook.Col4.Value
        oldRFreeBook.Col5.Value = newRFreeBook.Col5.Value
        oldRFreeBook.Col6.Value = newRFreeBook.Col6.Value

        oldRFreeBook.PeriodStartDate.Value = newRFreeBook.PeriodStartDate.Value
        oldRFreeBook.PeriodEndDate.Value = newRFreeBook.PeriodEndDate.Value
        oldRFreeBook.PeriodLabel.Value = newRFreeBook.PeriodLabel.Value

        Return True

    End Function

    ''' <summary>
    ''' Sets the title, formula slots 6 to 22, section formats and graph options on GRI.CR. It then
    ''' points the engine at the configured report file and starts output with Action = 1. It reads
    ''' Info1 and Info2 as left by the last Make. It returns without printing when the report file
    ''' name cannot be read from configuration.
    ''' </summary>
    Public Sub Edit( _
            ByVal Company As GCompany, _
            ByVal destination As Short, _
            ByVal grp1 As GDeclaration.ESaleBookGrpCriteria, _
            ByVal grp2 As GDeclaration.ESaleBookGrpCriteria, _
            ByVal grp3 As GDeclaration.ESaleBookGrpCriteria, _
            ByVal companys As GBString, _
            ByVal Detail As Boolean, _
            ByVal DetailGroup As Boolean, _
            ByVal RTitle As GBString, _
            ByVal CalendarCode As GBString, _
            ByVal Graph As GDeclaration.EGraphicType)

        Dim rFileName As String = String.Empty
        Dim MIPost As New GMoreInfo
        Dim MIFree As New GMoreInfo
        Dim Section As Short
        Dim Res As Boolean
        Dim ctrGrp2 As Integer

        ctrGrp2 = GGlobal.GiveNbGrp(grp1, grp2, grp3)

        Res = True

        ' A title passed in RTitle replaces the generated one. Only with an empty RTitle and
        ' DetailGroup on is the title built from the grouping criteria, one message from table 14
        ' per level.
        If RTitle.Value = String.Empty Then

            If DetailGroup Then

                'Titre de l'état
                Select Case grp1
                    ' The level-one title is chosen from message table 14. For example, a product
                    ' grouping uses message 7 and a shift grouping uses message 66.
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCTime
                        GRI.CR.ReportTitle = MMessage.FindMessage(14, 0)
                    Case GDeclaration.ESaleBookGrpCriteria.ESbGCProduct
                        GRI.CR.ReportTitle = MMessage.FindMessage(14, 7)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCCustomer
                        GRI.CR.ReportTitle = MMessage.FindMessage(14, 8)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCProductCustomer
                        GRI.CR.ReportTitle = MMessage.FindMessage(14, 9)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCTicket
                        GRI.CR.ReportTitle = MMessage.FindMessage(14, 10)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCTicketType
                        GRI.CR.ReportTitle = MMessage.FindMessage(14, 11)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCTicketacc
                        GRI.CR.ReportTitle = MMessage.FindMessage(14, 12)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCFreeCode
                        GRI.CR.ReportTitle = MMessage.FindMessage(14, 23)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCDate
                        GRI.CR.ReportTitle = MMessage.FindMessage(14, 25)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCPriceGroup
                        GRI.CR.ReportTitle = MMessage.FindMessage(14, 26)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                        GRI.CR.ReportTitle = MMessage.FindMessage(14, 66)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                        GRI.CR.ReportTitle = MMessage.FindMessage(14, 29)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                        GRI.CR.ReportTitle = MMessage.FindMessage(14, 30)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                        GRI.CR.ReportTitle = MMessage.FindMessage(14, 45)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomer
                        GRI.CR.ReportTitle = MMessage.FindMessage(14, 46)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomerType
                        GRI.CR.ReportTitle = MMessage.FindMessage(14, 53)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCContract
                        GRI.CR.ReportTitle = MMessage.FindMessage(14, 54)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCContractType
                        GRI.CR.ReportTitle = MMessage.FindMessage(14, 55)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCStatGroup
                        GRI.CR.ReportTitle = MMessage.FindMessage(14, 60)
                End Select
                ' Levels two and three append a suffix message, such as 32 for a product grouping
                ' or 67 for a shift grouping. Both levels share the same table of suffixes.
                If ctrGrp2 >= 2 Then
                    Select Case grp2
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCTime
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(14, 31)
                        Case GDeclaration.ESaleBookGrpCriteria.ESbGCProduct
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(14, 32)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCCustomer
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(14, 33)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCProductCustomer
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(14, 34)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCTicket
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(14, 35)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCTicketType
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(14, 36)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCTicketacc
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(14, 37)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCDate
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(14, 38)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCPriceGroup
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(14, 39)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(14, 67)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(14, 40)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(14, 41)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(14, 43)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomer
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(14, 44)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCFreeCode
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(14, 47)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomerType
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(14, 56)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCContract
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(14, 57)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCContractType
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(14, 58)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCStatGroup
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(14, 61)
                    End Select
                End If
                ' Level three is named in the title only when no graph is requested.
                If ctrGrp2 >= 3 And Graph = GDeclaration.EGraphicType.EGTNone Then
                    Select Case grp3
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCTime
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(14, 31)
                        Case GDeclaration.ESaleBookGrpCriteria.ESbGCProduct
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(14, 32)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCCustomer
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(14, 33)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCProductCustomer
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(14, 34)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCTicket
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(14, 35)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCTicketType
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(14, 36)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCTicketacc
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(14, 37)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCDate
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(14, 38)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCPriceGroup
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(14, 39)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(14, 67)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(14, 40)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(14, 41)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(14, 43)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomer
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(14, 44)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCFreeCode
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(14, 47)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomerType
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(14, 56)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCContract
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(14, 57)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCContractType
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(14, 58)
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCStatGroup
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(14, 61)
                    End Select
                End If

                ' Without Detail, section format 0 is applied to the detail section for the
                ' summary layout. With Detail, the title instead gets the detail suffix, message
                ' 42.
                If Not Detail Then
                    GRI.CR.SectionFormat(0) = "DETAIL.0.0;F;X;X;T;X;X;X;X"
                Else
                    GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(14, 42)
                End If
                'FIN Rapport détaillé
            Else
                ' Without DetailGroup, the fixed title message 51 is used and no section format is
                ' set, even when Detail is off.
                GRI.CR.ReportTitle = MMessage.FindMessage(14, 51)
            End If
        Else
            If Not Detail Then
                GRI.CR.SectionFormat(0) = "DETAIL.0.0;F;X;X;T;X;X;X;X"
            End If
            GRI.CR.ReportTitle = RTitle.Value
        End If
        GRI.CR.WindowTitle = GRI.CR.ReportTitle

        'Titres
        Section = 6
        ' Slots start at 6 because Header uses 0 to 5. The offsets here run up to Section + 16 =
        ' 22.
        GRI.CR.FFormulas(Section + 0) = "FGH1InfoQte='" & GB.VBtoCR(MMessage.FindMessage(14, 3)) & "'"
        GRI.CR.FFormulas(Section + 1) = "FGF1Total='" & GB.VBtoCR(MMessage.FindMessage(14, 5)) & "'"
        GRI.CR.FFormulas(Section + 2) = "FRFGeneral='" & GB.VBtoCR(MMessage.FindMessage(14, 6)) & "'"

        ' Each level gets its own date flag. The report file can then treat a level's column as a
        ' date, matching the Date case in FillData.
        If grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Then
            GRI.CR.FFormulas(Section + 3) = "FIsDate='1'"
        Else
            GRI.CR.FFormulas(Section + 3) = "FIsDate='0'"
        End If
        If grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Then
            GRI.CR.FFormulas(Section + 4) = "FIsDate2='1'"
        Else
            GRI.CR.FFormulas(Section + 4) = "FIsDate2='0'"
        End If
        If grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Then
            GRI.CR.FFormulas(Section + 5) = "FIsDate3='1'"
        Else
            GRI.CR.FFormulas(Section + 5) = "FIsDate3='0'"
        End If

        ' Str puts a leading space before positive numbers and Trim removes it, so two levels give
        ' FNbGrp='2'.
        GRI.CR.FFormulas(Section + 6) = "FNbGrp='" & Trim(Str(ctrGrp2)) & "'"

        If Not CalendarCode Is Nothing Then
            GRI.CR.FFormulas(Section + 7) = "FCalendarCode='" & CalendarCode.Value & "'"
        Else
            GRI.CR.FFormulas(Section + 7) = "FCalendarCode=''"
        End If
        ' IIf turns the flag into 1 or 0, giving FDetailGroup='1' or FDetailGroup='0'.
        GRI.CR.FFormulas(Section + 8) = "FDetailGroup='" & IIf(DetailGroup, 1, 0) & "'"

        If Detail Then
            ' Detail and summary use different report files named in configuration. If the entry
            ' is missing, nothing is printed.
            Res = Config.ReadString("ReportFreeBook", "Report", String.Empty, rFileName, False)
            If Not Res Then Exit Sub
            ' Column headings used only by the detail report: ticket, label, ticket number,
            ' free-code label and, further down, price group.
            GRI.CR.FFormulas(Section + 9) = "FGH1Ticket='" & GB.VBtoCR(MMessage.FindMessage(14, 1)) & "'"
            GRI.CR.FFormulas(Section + 10) = "FGH1Label='" & GB.VBtoCR(MMessage.FindMessage(14, 2)) & "'"
            GRI.CR.FFormulas(Section + 11) = "FGH1NumTicket='" & GB.VBtoCR(MMessage.FindMessage(14, 24)) & "'"
            GRI.CR.FFormulas(Section + 12) = "FGH1InfoLabel='" & GB.VBtoCR(MMessage.FindMessage(14, 4)) & "'"
            ' The extra-information headings use the label of the configured extra information.
            ' Res holds the lookup result but does not stop the report.
            If Info1 Then
                Res = GD.FindMoreInfo(Company.FreeBookInfo1_CompanyCode, Company.FreeBookInfo1_Code, MIPost)
                GRI.CR.FFormulas(Section + 13) = "FGH1Info1='" & MIPost.Label.VBtoCR & "'"
            End If
            If Info2 Then
                Res = GD.FindMoreInfo(Company.FreeBookInfo2_CompanyCode, Company.FreeBookInfo2_Code, MIFree)
                GRI.CR.FFormulas(Section + 14) = "FGH1Info2='" & MIFree.Label.VBtoCR & "'"
            End If
            GRI.CR.FFormulas(Section + 15) = "FGH1PriceGroup='" & GB.VBtoCR(MMessage.FindMessage(14, 28)) & "'"
        Else
            Res = Config.ReadString("ReportFreeBook", "ReportSimple", String.Empty, rFileName, False)
            If Not Res Then Exit Sub
        End If

        ' Graph is compared with 0 as a number. Bars and pie each select a chart style for the
        ' chart placed in the report header section. A graph also sets a format on the report
        ' footer and the FGraph formula.
        If Graph <> 0 Then
            Select Case Graph
                Case GDeclaration.EGraphicType.EGTBars
                    GRI.CR.GraphType(0) = "REPORTHDR.0.4;0;SIDEBYSIDE"
                Case GDeclaration.EGraphicType.EGTPie
                    GRI.CR.GraphType(0) = "REPORTHDR.0.4;0;PIE"
            End Select
            GRI.CR.SectionFormat(1) = "REPORTFTR.0.0;F;;;;;;;;"
            GRI.CR.FFormulas(Section + 16) = "FGraph='TRUE'"
            GRI.CR.GraphText(0) = "REPORTHDR.0.4;0;;;;;;;" & MMessage.FindMessage(14, 52) & ";"
        Else
            GRI.CR.FFormulas(Section + 16) = "FGraph='FALSE'"
        End If

        ' The report file name from configuration is resolved relative to GB.G7Path.
        GRI.CR.ReportFileName = GB.G7Path & "\" & rFileName
        GRI.CR.Destination = destination
        GRI.CR.WindowState = Windows.Forms.FormWindowState.Maximized
        ' InitCR runs after all settings are in place, and setting Action to 1 starts the output
        ' to the chosen destination.
        GRI.InitCR()
        GRI.CR.Action = 1

    End Sub

    ''' <summary>
    ''' Resets the report engine, then writes header formulas 0 to 5 and one filter line per
    ''' criteria collection. It reads Info1 and Info2, so it follows Make. Because it begins with
    ''' Reset and Edit starts output at its end, it must run before Edit.
    ''' </summary>
    Public Sub Header(ByRef Company As GCompany, ByRef companys As String, ByRef Stats As GCollectionGCriteria, ByRef shifts As GCollectionGCriteria, ByRef Users As GCollectionGCriteria, ByRef CDMs As GCollectionGCriteria, ByRef PGs As GCollectionGCriteria, ByRef CDs As GCollectionGCriteria, ByRef Tickets As GCollectionGCriteria, ByRef Units As GCollectionGCriteria, ByRef ProductTypes As GCollectionGCriteria, ByRef CustomerTypes As GCollectionGCriteria, ByRef Validities As GCollectionGCriteria, ByRef Types As GCollectionGCriteria, ByRef Accs As GCollectionGCriteria, ByRef Frees As GCollectionGCriteria, ByRef Info1s As GCollectionGCriteria, ByRef Info2s As GCollectionGCriteria, ByRef DateDeb As GBDate, ByRef DateEnd As GBDate, ByRef CalendarCode As GBString)

        Dim MyPosition1 As New GMoreInfo
        Dim MyPosition2 As New GMoreInfo
        Dim Res As Boolean

        GRI.CR.Reset()

        ' The print line combines the message text, the current date and time, and the active
        ' season label.
        GRI.CR.FFormulas(0) = "FRHNow='" & GB.VBtoCR(MMessage.FindMessage(1, 0)) & " " & Now & " - " & GB.VBtoCR(GB.ActiveSeasonLabel) & "'"
        GRI.CR.FFormulas(1) = "FRHEditComp='" & Company.Name.VBtoCR & " (" & Company.Code.VBtoCR & ")'"
        GRI.CR.FFormulas(2) = "FRHCompany='" & GB.Tabul(MMessage.FindMessage(14, 13), TABU) & ": " & GB.VBtoCR(companys) & "'"

        ' In calendar mode, slots 3 and 4 are left unset and slot 5 carries the calendar code
        ' under the name FRHBeginDate. With dates, slot 5 is left unset.
        If CalendarCode Is Nothing Then
            GRI.CR.FFormulas(3) = "FRHBeginDate='" & GB.Tabul(MMessage.FindMessage(14, 20), TABU) & ": " & DateDeb.DateFormatString & "'"
            GRI.CR.FFormulas(4) = "FRHEndDate='" & GB.Tabul(MMessage.FindMessage(14, 21), TABUP) & ": " & DateEnd.DateFormatString & "'"
        Else
            GRI.CR.FFormulas(5) = "FRHBeginDate='" & GB.Tabul(MMessage.FindMessage(14, 50), TABU) & ": " & CalendarCode.Value & "'"
        End If

        ' The filter list is cleared first. Each MakeReportFilter call then adds a caption padded
        ' to TABU and followed by ': ' for one criteria collection.
        ClearReportFilter()

        MakeReportFilter(GB.Tabul(MMessage.FindMessage(14, 68), TABU) & ": ", shifts, False)
        MakeReportFilter(GB.Tabul(MMessage.FindMessage(14, 14), TABU) & ": ", Users, False)
        MakeReportFilter(GB.Tabul(MMessage.FindMessage(14, 15), TABU) & ": ", CDMs, False)
        MakeReportFilter(GB.Tabul(MMessage.FindMessage(14, 16), TABU) & ": ", CDs, False)
        MakeReportFilter(GB.Tabul(MMessage.FindMessage(14, 17), TABU) & ": ", Tickets, False)
        MakeReportFilter(GB.Tabul(MMessage.FindMessage(14, 63), TABU) & ": ", ProductTypes, False)
        MakeReportFilter(GB.Tabul(MMessage.FindMessage(14, 64), TABU) & ": ", CustomerTypes, False)
        MakeReportFilter(GB.Tabul(MMessage.FindMessage(14, 62), TABU) & ": ", Units, False)
        MakeReportFilter(GB.Tabul(MMessage.FindMessage(14, 65), TABU) & ": ", Validities, False)
        MakeReportFilter(GB.Tabul(MMessage.FindMessage(14, 18), TABU) & ": ", Accs, False)
        MakeReportFilter(GB.Tabul(MMessage.FindMessage(14, 19), TABU) & ": ", Types, False)
        MakeReportFilter(GB.Tabul(MMessage.FindMessage(14, 22), TABU) & ": ", Frees, False)
        MakeReportFilter(GB.Tabul(MMessage.FindMessage(14, 27), TABU) & ": ", PGs, False)

        ' The caption is the extra information's label when the lookup finds it, and falls back to
        ' its code otherwise. The line is added only when that criterion is active in the last
        ' Make.
        If Info1 Then
            Res = GD.FindMoreInfo(Company.FreeBookInfo1_CompanyCode, Company.FreeBookInfo1_Code, MyPosition1)
            If Res Then
                MakeReportFilter(GB.Tabul(MyPosition1.Label.Value, TABU) & ": ", Info1s, False)
            Else
                MakeReportFilter(GB.Tabul(Company.FreeBookInfo1_Code.Value, TABU) & ": ", Info1s, False)
            End If
        End If

        If Info2 Then
            Res = GD.FindMoreInfo(Company.FreeBookInfo2_CompanyCode, Company.FreeBookInfo2_Code, MyPosition2)
            If Res Then
                MakeReportFilter(GB.Tabul(MyPosition2.Label.Value, TABU) & ": ", Info2s, False)
            Else
                MakeReportFilter(GB.Tabul(Company.FreeBookInfo2_Code.Value, TABU) & ": ", Info2s, False)
            End If
        End If

        MakeReportFilter(GB.Tabul(MMessage.FindMessage(14, 59), TABU) & ": ", Stats, False)

    End Sub

    'Fonction de création de la collection des labels
    Private Function MakeFreeCodes(ByRef Company As GBString) As Boolean
        ' Rebuilds FreeCodes from the items of the system free-code info list for the given
        ' company. Each label is keyed by the trimmed CompanyCode directly followed by the trimmed
        ' Code, so C1 and GR give C1GR. This is the same concatenation Make uses to find
        ' InfoLabel. If the query fails, the collection stays empty and False is returned.
        Dim MDB As GMDBResultSet = Nothing
        Dim Table As String
        Dim Label As GBString
        Dim Res As Boolean

        ' A new collection is created on each call, so codes from a previous Make do not remain.
        FreeCodes = New GCollectionGBString
        Table = "SELECT CompanyCode,Code,Label from InfoListItem "
        Table = Table & " WHERE CompanyCode " & Company.VBtoSQLEgal
        Table = Table & " AND InfoList_Code " & New GBasic.GBString(GD.GetSystemInfoList(GData.GDeclaration.EInfoListType.EILTFree).Code).VBtoSQLEgal
        Res = GD.ExecuteQueryWithResultNoNbr(Table, MDB)
        If Res Then
            Do While Not MDB.EOF
                Label = New GBString
                Label.SQLToVB(MDB.rdoColumns("Label").Value)
                ' The label is stored as a GBString through SQLToVB, while the key is built from
                ' the raw column values trimmed of spaces.
                FreeCodes.Add(Label, Trim(MDB.rdoColumns("CompanyCode").Value) & Trim(MDB.rdoColumns("Code").Value), Nothing, Nothing)
                MDB.MoveNext()
            Loop
        End If
        Return Res
    End Function
End Class
