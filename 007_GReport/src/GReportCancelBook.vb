' Builds and launches a report of cancelled ticket sales. Make runs one grouped SQL query over
' sale operations joined to their cash states, then filters the rows again in memory on ticket
' attributes, contract customers and calendar periods, and writes each surviving row as a
' GRCancelBook record. For each record it fills up to three grouping column pairs through
' FillData, which reads the label lists and customer collection that Make has just loaded into the
' class fields, so FillData only works inside a Make run. Header and Edit then prepare the shared
' GGlobal.GRI.CR report object with header, filter, caption, currency and grouping formulas, and
' Edit picks the report file and starts it. Test and BasicTest run Make over rotating grouping
' combinations and log each outcome.
Option Strict Off
Option Explicit On

Imports GBasic
Imports GData
Imports GSale
Imports GTempo
Imports GUI
Imports GDeclaration

''' <summary>
''' Lookup data built by Make is kept in instance fields and reused by FillData for every row, so
''' these fields always reflect the most recent Make call on this instance.
''' </summary>
Public Class GReportCancelBook

    'Lignes maximales par pages ( exceptés grp et titre)
    Private Const TABU As Short = 25
    ''' <summary>
    ''' Pad width passed to Tabul in Header, used only for the end-date caption; every other caption
    ''' is padded to TABUC.
    ''' </summary>
    Private Const TABUP As Short = 8
    ''' <summary>
    ''' Pad width used by Header for the company caption, the start-date or calendar caption and
    ''' every filter caption built through MakeReportFilter.
    ''' </summary>
    Private Const TABUC As Short = 15

    ''' <summary>
    ''' Members are message numbers looked up with FindMessage, mostly under ESMTitle, so a member's
    ''' numeric value matters and not only its name. Numbering is implicit from ELTitleTime = 0 to
    ''' ELCompany = 10, then a block of explicit values, then implicit again from ELBeginDate = 15.
    ''' Inserting a member in an implicit run shifts every later member onto a different message.
    ''' </summary>
    Private Enum Label
        ELTitleTime = 0
        ELTicket
        ELLabel
        ELQuantity
        ELAmount
        ELTotal
        ELGeneral
        ELAmountEuro
        ELPrice
        ELPriceEuro
        ELCompany
        ''' <summary>
        ''' From here the product, customer, product-customer and ticket titles are pinned to
        ''' messages 11 to 14, in an order that differs from their declaration order; the implicit
        ''' ELCompany just above takes 10.
        ''' </summary>
        ELTitleTicket = 14
        ELTitleProd = 11
        ELTitleProdCust = 13
        ELTitleCust = 12
        ''' <summary>
        ''' Pinned to 15 so numbering resumes after the explicit block; every following member takes
        ''' the next number, so ELEndDate is 16, ELHTicket 17 and so on down to the last member.
        ''' </summary>
        ELBeginDate = 15
        ELEndDate
        ELHTicket
        ELHCompany
        ELHAccGrp
        ELHUser
        ELHCashDesk
        ELHCashDeskModel
        ELHtype
        ELTitleTicketType
        ELTitleTicketAcc
        ELTitleDate
        ELTitlePriceGroup
        ELPriceGroup
        ELTitleUser
        ELTitleCashDeskModel
        ELTitle2
        ELTitleProd2
        ELTitleCust2
        ELTitleProdCust2
        ELTitleTicket2
        ELTitleTicketType2
        ELTitleTicketAcc2
        ELTitleDate2
        ELTitlePriceGroup2
        ELTitleUser2
        ELTitleCashDeskModel2
        ELTitleDetail
        ELTitleCashDesk2
        ELTitleContractcustomer2
        ELTitleCashDesk
        ELTitleContractcustomer
        ELHPG
        ELHCC
        ELNumTicket
        ELTitleTransaction
        ELTitleTransaction2
        ECalendar
        ELTitleSimple
        ''' <summary>
        ''' Edit looks this member up in message group 11, not in ESMTitle, when it writes the graph
        ''' text.
        ''' </summary>
        EYLabelGraph
        LTitleContractCustomerType
        LTitleContract
        LTitleContractType
        LTitleContractCustomerType2
        LTitleContract2
        LTitleContractType2
        LHAmount
        ELHTCC
        ELHTC
        ELHC
        ELHStats
        ELTitleStats
        ELTitleStats2
        ELHUnit
        ELHProductType
        ELHCustomerType
        ELHValidity
        ELTitleShift
        ELTitleShift2
        ELHShift
        ELHSupers
        ELOpeType
        ELHExternalRefs
        ELTitleExternalRef
        ELTitleExternalRef2
    End Enum

    ''' <summary>
    ''' Label lists for the first, second and third grouping levels, filled by GGlobal.MakeColLabel
    ''' in Make for the active levels and searched by FillData with the Key it builds for each row.
    ''' </summary>
    Private Col2 As New GCollectionGBString
    Private Col4 As New GCollectionGBString
    Private Col6 As New GCollectionGBString

    ''' <summary>
    ''' Ticket type, accounting group and statistical group lists, filled by GGlobal.MakeGroupLabel
    ''' only when some level groups by that criterion. FillData searches them with company code,
    ''' ticket code and minimum unit concatenated without separators, and the value found becomes
    ''' part of the key into the level's label list.
    ''' </summary>
    Private TicketTypes As New GCollectionGBString
    Private TicketAccs As New GCollectionGBString
    Private TicketStats As New GCollectionGBString
    ''' <summary>
    ''' Contract customers loaded by GGlobal.MakeContractCustomer. Make replaces the collection at
    ''' the start of each call; both the contract check in Make's row loop and the contract cases of
    ''' FillData find customers here by their trimmed contract customer code.
    ''' </summary>
    Private Clients As New GCollectionGCustomer


    '----------------------------------------------------------------------
    'Créé une base de données des annulés
    '----------------------------------------------------------------------
    Public Function Make(ByVal Company As GBasic.GBString _
                         , ByVal Stats As GCollectionGCriteria _
                         , ByVal shifts As GCollectionGCriteria _
                         , ByVal Users As GCollectionGCriteria _
                         , ByVal CDMs As GCollectionGCriteria _
                         , ByVal CDs As GCollectionGCriteria _
                         , ByVal Tickets As GCollectionGCriteria _
                         , ByVal Units As GCollectionGCriteria _
                         , ByVal ProductTypes As GCollectionGCriteria _
                         , ByVal CustomerTypes As GCollectionGCriteria _
                         , ByVal Validities As GCollectionGCriteria _
                         , ByVal Types As GCollectionGCriteria _
                         , ByVal Accs As GCollectionGCriteria _
                         , ByVal PGs As GCollectionGCriteria _
                         , ByVal CCs As GCollectionGCriteria _
                         , ByVal TCCs As GCollectionGCriteria _
                         , ByVal TCs As GCollectionGCriteria _
                         , ByVal Cs As GCollectionGCriteria _
                         , ByVal Amounts As GCollectionGCriteria _
                         , ByVal Supers As GCollectionGCriteria _
                         , ByVal OperationTypes As GCollectionGCriteria _
                         , ByVal ExternalRef As GCollectionGCriteria _
                         , ByVal DateDeb As GBDate _
                         , ByVal DateEnd As GBDate _
                         , ByVal CalendarCode As GBasic.GBString _
                         , ByVal grp1 As GDeclaration.ESaleBookGrpCriteria _
                         , ByVal grp2 As GDeclaration.ESaleBookGrpCriteria _
                         , ByVal grp3 As GDeclaration.ESaleBookGrpCriteria _
                         , ByVal Detail As Boolean _
                         , ByVal DetailGroup As Boolean _
                         , ByVal StatusBar As GUI.GStatusBar) As Boolean

        ' A single record object is reused for every row written. Any field not assigned during an
        ' iteration, such as the grouping columns when DetailGroup is off or a euro value whose
        ' conversion failed, keeps the value from the previous row when AddNew is called again.
        Dim R40 As New GRCancelBook
        Dim Contract As GCustomer
        Dim Amount As Double
        Dim Price As Double
        Dim OperationFilter As String = String.Empty
        Dim saveres As String
        Dim rdo As GBasic.GMDBResultSet = Nothing
        Dim Res As Boolean
        Dim Key As New GBasic.GBString
        Dim ClientKey As New GBasic.GBString
        Dim SaleOperationBaseFilter As New GBasic.GCollectionGBString
        ' When no calendar is given, myPeriod is never filled, yet its start date, end date and
        ' period type code are still copied into every record.
        Dim myPeriod As New GData.GPeriod
        Dim PeriodFound As Boolean
        Dim ti As GData.GTicket
        Dim n As Integer
        Dim val As Boolean
        Dim Num As New GBasic.GBString
        Dim c As Integer
        Dim OperationDate As New GBasic.GBDate
        Dim NumTicket As String
        Dim nbgrp As Integer

        ' nbgrp gives how many of grp1, grp2 and grp3 are active; the second-level blocks below
        ' run only when it is at least 2 and the third-level blocks only when it is at least 3.
        nbgrp = GGlobal.GiveNbGrp(grp1, grp2, grp3)


        ' Configuration chooses which ticket number column is read. The chosen name is spliced
        ' into both the SELECT, under the alias NumTicket, and the GROUP BY, so both clauses
        ' always refer to the same column.
        If GDataGDGlobal_definst.GD.GDConfig.UseControlTicketNumber.Value Then
            NumTicket = "NumControlTicket"
        Else
            NumTicket = "NumFirstTicket"
        End If

        ' PeriodFound starts True so rows pass the period test when no calendar is used; it is
        ' recomputed for each row only when CalendarCode is set.
        PeriodFound = True

        Res = True

        Num.Value = String.Empty

        ' A fresh collection ensures customers loaded by an earlier run can neither satisfy the
        ' contract check nor be found by FillData in this one.
        Clients = New GCollectionGCustomer

        StatusBar.State(GStatusBar.EState.EWorking, GGlobal.MMessage.FindMessage(0, 0) & "...")

        ' Previous report rows are deleted before any new one is added; if the deletion fails,
        ' Make stops at once and returns False without querying.
        Res = GGlobal.MRCancelBook.DeleteAllGRCancelBook(True)
        If Not Res Then Return Res

        ' With a calendar, temporary periods are built for the company and OperationFilter is
        ' later appended to the WHERE clause in place of the DateDeb/DateEnd bounds; a failure
        ' here also ends Make.
        If CalendarCode IsNot Nothing Then
            Res = GGlobal.MakeTMPPeriods(Company, CalendarCode, OperationFilter)
            If Not Res Then Return Res
        End If

        'Calcul la table de base des ventes
        Dim AccountNeeded As Boolean = grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomer Or _
        grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomer Or _
        grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomer

        ' Together with AccountNeeded above, these flags record whether any level groups by
        ' contract customer, customer type, contract or contract type. With the four contract
        ' criterion collections they decide whether customers are loaded and whether each row's
        ' contract customer is checked.
        Dim CTypeNeeded As Boolean = grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomerType Or _
        grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomerType Or _
        grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomerType

        Dim ContractNeeded As Boolean = grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCContract Or _
        grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCContract Or _
        grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCContract

        Dim ContractTypeNeeded As Boolean = grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCContractType Or _
        grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCContractType Or _
        grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCContractType

        ' The query yields one row per ticket company, ticket, minimum unit, usage, unit price,
        ' price group, ticket number and contract customer, plus the optional date and grouping
        ' columns added below.
        saveres = "SELECT S.TicketCompanyCode,S.TicketCode,S.TicketMinUnit,S.TicketUsage,"
        saveres &= "S.TicketPrice,S.PriceGroupCode,"
        saveres &= "S." & NumTicket & " AS NumTicket"
        ' Both totals are negated: a group whose quantities sum to -2 and whose amount plus
        ' difference sums to -30 comes back as Quantity 2 and SAmount 30.
        saveres &= ", -Sum(S.TicketQuantity) AS Quantity"
        ' Amount and Difference are added per row before summing, so SAmount is the negated total
        ' of both columns together.
        saveres &= ", -Sum(S.Amount+ S.Difference) AS SAmount"
        saveres &= ", S.ContractCustomerCode"

        ' AccountingDate is selected when a calendar needs it for the period lookup or a level
        ' groups by date. The identical condition adds it to GROUP BY below, and the row loop and
        ' FillData read the column only in those cases.
        If CalendarCode IsNot Nothing Or grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Or _
        grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Or _
        grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Then
            saveres &= ", CS.AccountingDate as AccountingDate"
        End If

        ' Each grouping level adds at most one column. Shift and Transaction build a composite
        ' text key with the SQL converter's trim and string functions for the current database
        ' type and give it an alias so FillData can read it by name. Contract, free code,
        ' product-customer-unit, unit and other criteria add nothing, since their values come from
        ' the ticket or customer data instead.
        Select Case grp1
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                ' Shift key: the accounting date as text, a space, then cash desk, cash desk
                ' model, user and position number joined by hyphens. The shift filter below is
                ' matched against this same expression.
                saveres &= "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate"))
                saveres &= "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode")
                saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode")
                saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode")
                saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, _
                                               GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber"))
                saveres &= " AS [Shift]"
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                saveres &= ", CS.UserCode"
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                saveres &= ", CS.CashDeskModelCode"
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                saveres &= ", CS.CashDeskCode"
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCTransaction
                ' Transaction key: user, cash desk model, cash desk, position number and
                ' transaction code, each trimmed and joined by hyphens.
                saveres &= "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode")
                saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode")
                saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode")
                saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, _
                                               GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber"))
                saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "S.TransactionCode"))
                saveres &= " as [Transaction]"
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCExternalRef
                saveres &= ", S.ExternalRef"
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomer
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCFreeCode
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCProductCustomerUnit
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCUnit
            Case Else
        End Select

        ' The second and third levels offer the same choices as the first. If two levels pick the
        ' same criterion, its column or alias appears twice in the SELECT.
        If nbgrp >= 2 Then
            Select Case grp2
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                    saveres &= "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate"))
                    saveres &= "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode")
                    saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode")
                    saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode")
                    saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, _
                                                   GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber"))
                    saveres &= " AS [Shift]"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                    saveres &= ", CS.UserCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                    saveres &= ", CS.CashDeskModelCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                    saveres &= ", CS.CashDeskCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCTransaction
                    saveres &= "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode")
                    saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode")
                    saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode")
                    saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, _
                                                   GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber"))
                    saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "S.TransactionCode"))
                    saveres &= " as [Transaction]"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCExternalRef
                    saveres &= ", S.ExternalRef"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomer
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCFreeCode
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCProductCustomerUnit
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCUnit
                Case Else
            End Select
        End If

        If nbgrp >= 3 Then
            Select Case grp3
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                    saveres &= "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate"))
                    saveres &= "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode")
                    saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode")
                    saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode")
                    saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, _
                                                   GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber"))
                    saveres &= " AS [Shift]"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                    saveres &= ", CS.UserCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                    saveres &= ", CS.CashDeskModelCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                    saveres &= ", CS.CashDeskCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCTransaction
                    saveres &= "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode")
                    saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode")
                    saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode")
                    saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, _
                                                   GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber"))
                    saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, _
                                               GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "S.TransactionCode"))
                    saveres &= " as [Transaction]"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCExternalRef
                    saveres &= ", S.ExternalRef"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomer
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCFreeCode
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCProductCustomerUnit
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCUnit
                Case Else
            End Select
        End If

        ' Only operation types 4 and 10 are read. Each sale operation is joined to its cash state
        ' through company code and internal reference, and restricted to the selected ticket
        ' company.
        saveres &= " FROM SaleOperation AS S, CashState AS CS"
        saveres &= " WHERE (S.OperationType=" & 4 & " OR S.OperationType=" & 10 & ")"
        saveres &= " AND CS.CompanyCode=S.CompanyCode"
        saveres &= " AND CS.InternalRef=S.CashState_InternalRef"
        saveres &= " AND S.TicketCompanyCode " & Company.VBtoSQLEgal

        ' Without a calendar the accounting date is bounded inclusively by DateDeb and DateEnd;
        ' with one, the calendar filter replaces both bounds entirely.
        If CalendarCode Is Nothing Then
            saveres &= " AND CS.AccountingDate >= " & DateDeb.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
            saveres &= " AND CS.AccountingDate <= " & DateEnd.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
        Else
            saveres &= OperationFilter
        End If

        ' Each criterion collection adds its own condition through a GGlobal helper. The shift
        ' filter compares against the same composite key the Shift grouping selects, so the two
        ' expressions have to be changed together.
        saveres = saveres & GGlobal.MakeLimit(shifts, GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate")) & "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber")))
        saveres = saveres & GGlobal.MakeLimit(Users, "CS.UserCode")
        saveres = saveres & GGlobal.MakeLimit(CDs, "CS.CashDeskCode")
        saveres = saveres & GGlobal.MakeLimit(CDMs, "CS.CashDeskModelCode")
        saveres = saveres & GGlobal.MakeLimit(PGs, "S.PriceGroupCode")
        ' Tickets, contract customers, amounts and operation types use dedicated helpers. Amounts
        ' are compared with the unit ticket price, not with the summed amount, and operation types
        ' are matched against the transaction code.
        saveres &= GGlobal.MakeTicketLimit(Tickets)
        saveres = saveres & GGlobal.MakeCCLimit(CCs, "S.ContractCustomerCode")
        saveres = saveres & GGlobal.MakeNumLimit(Amounts, "S.TicketPrice")
        ' Supers is matched against the sale operation's own user code, a different column from
        ' the cash state user code restricted by Users.
        saveres = saveres & GGlobal.MakeLimit(Supers, "S.Usercode")
        saveres = saveres & GGlobal.MakeOperationTypeLimit(OperationTypes, "S.TransactionCode")
        saveres = saveres & GGlobal.MakeLimit(ExternalRef, "S.ExternalRef")

        ' GROUP BY has to list every non-aggregated SELECT expression, so it repeats the base
        ' columns, the optional AccountingDate and the same per-level grouping expressions without
        ' their aliases. Any change to the SELECT blocks above needs the identical change here, or
        ' the query fails or groups differently.
        saveres = saveres & " GROUP BY S.TicketCompanyCode,S.TicketCode,S." & NumTicket & ","
        saveres &= "S.TicketMinUnit,S.TicketUsage,S.TicketPrice, S.PriceGroupCode,"

        saveres &= "S.ContractCustomerCode"

        If CalendarCode IsNot Nothing Or grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Or _
        grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Or _
        grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Then
            saveres &= ", CS.AccountingDate"
        End If

        ' Same per-level choices as in the SELECT section, under the same nbgrp conditions, so
        ' each grouped expression matches its selected counterpart.
        Select Case grp1
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                saveres &= "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate"))
                saveres &= "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode")
                saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode")
                saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode")
                saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, _
                                        GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber"))
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                saveres &= ", CS.UserCode"
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                saveres &= ", CS.CashDeskModelCode"
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                saveres &= ", CS.CashDeskCode"
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCTransaction
                saveres &= "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode")
                saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode")
                saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode")
                saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, _
                                        GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber"))
                saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "S.TransactionCode"))
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCExternalRef
                saveres &= ", S.ExternalRef"
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomer
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCFreeCode
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCProductCustomerUnit
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCUnit
            Case Else
        End Select

        If nbgrp >= 2 Then
            Select Case grp2
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                    saveres &= "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate"))
                    saveres &= "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode")
                    saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode")
                    saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode")
                    saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, _
                                            GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber"))
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                    saveres &= ", CS.UserCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                    saveres &= ", CS.CashDeskModelCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                    saveres &= ", CS.CashDeskCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCTransaction
                    saveres &= "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode")
                    saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode")
                    saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode")
                    saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, _
                                            GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber"))
                    saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "S.TransactionCode"))
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCExternalRef
                    saveres &= ", S.ExternalRef"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomer
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCFreeCode
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCProductCustomerUnit
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCUnit
                Case Else
            End Select
        End If

        If nbgrp >= 3 Then
            Select Case grp3
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                    saveres &= "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate"))
                    saveres &= "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode")
                    saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode")
                    saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode")
                    saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, _
                                            GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber"))
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                    saveres &= ", CS.UserCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                    saveres &= ", CS.CashDeskModelCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                    saveres &= ", CS.CashDeskCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCTransaction
                    saveres &= "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode")
                    saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode")
                    saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode")
                    saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, _
                                            GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber"))
                    saveres &= "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "S.TransactionCode"))
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCExternalRef
                    saveres &= ", S.ExternalRef"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomer
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCFreeCode
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCProductCustomerUnit
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCUnit
                Case Else
            End Select
        End If

        ' Rows come back by ticket code and then by usage, both descending, and records are added
        ' in that order.
        saveres &= " ORDER BY S.TicketCode DESC,S.TicketUsage DESC"

        ' If the query fails, Make returns False before any label list or customer collection is
        ' built.
        Res = GAccountGAGlobal_definst.GA.ExecuteQueryWithResultNoNbr(saveres, rdo)
        If Not Res Then

            Make = Res
            Exit Function

        End If

        ' SaleOperationBaseFilter becomes the per-ticket label lookup used for each row. A row
        ' whose key finds no label, or finds an empty one, is not written.
        Res = GGlobal.MakeTS(Company, Stats, Accs, Types, Tickets, SaleOperationBaseFilter)
        If Not Res Then Return Res

        ' Label lists are built only for the active levels, and a failure on one level skips the
        ' following ones. Res is reassigned by the group and customer loads below, so their
        ' results decide whether the row loop runs.
        Res = GGlobal.MakeColLabel(Col2, Company, grp1)

        If nbgrp >= 2 AndAlso Res Then
            Res = GGlobal.MakeColLabel(Col4, Company, grp2)
        End If

        If nbgrp >= 3 AndAlso Res Then
            Res = GGlobal.MakeColLabel(Col6, Company, grp3)
        End If

        ' Ticket type, accounting and statistical labels are loaded only when some level groups by
        ' them. FillData reads them from the class fields rather than receiving them as arguments.
        If grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCTicketType Or _
        grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCTicketType Or _
        grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCTicketType Then
            Res = GGlobal.MakeGroupLabel(Company, Types, TicketTypes, GDataGDGlobal_definst.GD.GetGroupTypeCode(GData.GDeclaration.EGroupTypeCode.TicketType))
        End If

        If grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCTicketacc Or _
        grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCTicketacc Or _
        grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCTicketacc Then
            Res = GGlobal.MakeGroupLabel(Company, Accs, TicketAccs, GDataGDGlobal_definst.GD.GetGroupTypeCode(GData.GDeclaration.EGroupTypeCode.TicketAcc))
        End If

        If Res And grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCStatGroup Or _
        grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCStatGroup Or _
        grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCStatGroup Then
            Res = GGlobal.MakeGroupLabel(Company, Stats, TicketStats, GDataGDGlobal_definst.GD.GetGroupTypeCode(GData.GDeclaration.EGroupTypeCode.Statistical))
        End If

        ' Customers are loaded when a level groups by contract data or any contract-related
        ' collection is given, because the row loop then drops rows whose contract customer is
        ' missing from Clients.
        If AccountNeeded Or CTypeNeeded Or ContractNeeded Or ContractTypeNeeded Or CCs IsNot Nothing _
        Or TCCs IsNot Nothing Or TCs IsNot Nothing Or Cs IsNot Nothing Then
            Res = GGlobal.MakeContractCustomer(Company, Clients, TCCs, TCs, Cs, CCs)
        End If

        ' Product type, customer type, unit and validity criteria are split into include and
        ' exclude code lists and applied in memory to each row's ticket, since the SQL query does
        ' not filter on these attributes.
        Dim ProductTypeIncludeList As New List(Of String)
        Dim ProductTypeExcludeList As New List(Of String)
        Call GGlobal.GetCodesInCriterion(ProductTypes, ProductTypeIncludeList, ProductTypeExcludeList)
        Dim CustomerTypeIncludeList As New List(Of String)
        Dim CustomerTypeExcludeList As New List(Of String)
        Call GGlobal.GetCodesInCriterion(CustomerTypes, CustomerTypeIncludeList, CustomerTypeExcludeList)
        Dim UnitIncludeList As New List(Of String)
        Dim UnitExcludeList As New List(Of String)
        Call GGlobal.GetCodesInCriterion(Units, UnitIncludeList, UnitExcludeList)
        Dim ValiditiesIncludeList As New List(Of String)
        Dim ValiditiesExcludeList As New List(Of String)
        Call GGlobal.GetCodesInCriterion(Validities, ValiditiesIncludeList, ValiditiesExcludeList)

        ' The loop ends at end of data or at the first failure. MoveNext runs only while Res is
        ' True, so a failing AddNew stops the run with that row unconsumed and Make returns False.
        If Res Then
            If Not rdo.EOF Then
                Do While Not (rdo.EOF Or Not Res)

                    ' The label key is the trimmed ticket company code, ticket code and minimum
                    ' unit run together without separators; for example company 01, ticket ABC and
                    ' unit 1 give the key 01ABC1.
                    R40.Label = SaleOperationBaseFilter.FindItem(GGlobal.TrimObj(rdo.rdoColumns("TicketCompanyCode").Value) & GGlobal.TrimObj(rdo.rdoColumns("TicketCode").Value) & GGlobal.TrimObj(rdo.rdoColumns("TicketMinUnit").Value))

                    ' val starts True, so rows without a contract customer, and runs that load no
                    ' customers, are never rejected by this check.
                    val = True
                    If Not IsDBNull(rdo.rdoColumns("ContractCustomerCode").Value) Then
                        If AccountNeeded Or CTypeNeeded Or ContractNeeded Or ContractTypeNeeded Or CCs IsNot Nothing _
                            Or TCCs IsNot Nothing Or TCs IsNot Nothing Or Cs IsNot Nothing Then
                            Contract = Clients.FindItem(GGlobal.TrimObj(rdo.rdoColumns("ContractCustomerCode").Value))
                            val = Not Contract Is Nothing
                        End If
                    End If

                    ' A row is written only when its label is present and non-empty, it passes the
                    ' contract check, and its quantity or amount is non-zero; a group whose
                    ' cancellations net to zero on both totals is skipped.
                    If (R40.Label IsNot Nothing AndAlso R40.Label.Value <> String.Empty) And val And (CDbl(rdo.rdoColumns("Quantity").Value) <> 0 Or CDbl(rdo.rdoColumns("SAmount").Value) <> 0) Then
                        If CalendarCode IsNot Nothing Then
                            ' With a calendar, FindSalePeriod must find a period for the row's
                            ' accounting date, and it fills myPeriod for the record; when none is
                            ' found the row is skipped.
                            OperationDate.Value = CDate(rdo.rdoColumns("AccountingDate").Value)
                            PeriodFound = GGlobal.FindSalePeriod(OperationDate, myPeriod)
                        End If

                        If PeriodFound Then
                            ' The ticket is loaded from company, code and minimum unit to reach
                            ' its product type, customer type, unit and code, which the query does
                            ' not return.
                            ti = GData.GDataProxy.GetTicket(New GBasic.GBString(GGlobal.TrimObj(rdo.rdoColumns("TicketCompanyCode").Value)), New GBasic.GBString(GGlobal.TrimObj(rdo.rdoColumns("TicketCode").Value)), CShort(GGlobal.TrimObj(rdo.rdoColumns("TicketMinUnit").Value)))
                            ' Usage is kept as an integer because it is used both unpadded in the
                            ' validity key and two-digit padded in the ticket code.
                            c = CInt(Trim(CStr(rdo.rdoColumns("TicketUsage").Value)))
                            Dim isok As Boolean = True
                            If (isok) Then
                                ' Filters are applied in sequence and each runs only if the
                                ' previous one passed; all comparisons use the uppercase form of
                                ' the ticket's code.
                                isok = GGlobal.ValidateValueInFilter(ti.ProductType_Code.Value.ToUpper, ProductTypeIncludeList, ProductTypeExcludeList)
                            End If
                            If (isok) Then
                                isok = GGlobal.ValidateValueInFilter(ti.CustomerType_Code.Value.ToUpper, CustomerTypeIncludeList, CustomerTypeExcludeList)
                            End If
                            If (isok) Then
                                isok = GGlobal.ValidateValueInFilter(ti.Unit_Code.Value.ToUpper, UnitIncludeList, UnitExcludeList)
                            End If
                            If (isok) Then
                                ' Validity codes join the uppercase unit code and the usage
                                ' without padding, so unit J with usage 3 gives J3, unlike the
                                ' two-digit padding used for the record's ticket code.
                                isok = GGlobal.ValidateValueInFilter(ti.Unit_Code.Value.ToUpper & c.ToString, ValiditiesIncludeList, ValiditiesExcludeList)
                            End If
                            If (isok) Then
                                ' Period fields come from myPeriod, which holds the period found
                                ' for this row when a calendar is used.
                                R40.PeriodStartDate.Value = myPeriod.StartDate.Value
                                R40.PeriodEndDate.Value = myPeriod.EndDate.Value
                                R40.PeriodLabel.Value = myPeriod.PeriodType_Code.Value
                                R40.CompanyCode.SQLToVB(rdo.rdoColumns("TicketCompanyCode").Value)
                                ' The ticket column is the ticket code followed by a two-digit
                                ' usage: code ABC with usage 3 gives ABC03, and a usage of 100 or
                                ' more produces three digits.
                                R40.Ticket.Value = ti.Code.Value & c.ToString("00")
                                R40.Price.Value = CDbl(rdo.rdoColumns("TicketPrice").Value)
                                R40.Quantity = CInt(rdo.rdoColumns("Quantity").Value)
                                R40.Amount.Value = CDbl(rdo.rdoColumns("SAmount").Value)
                                R40.PriceGroup.Value = GGlobal.TrimObj(rdo.rdoColumns("PriceGroupCode").Value)
                                ' NumTicket holds whichever ticket number column the configuration
                                ' selected at the start of Make.
                                R40.NumTicket = CInt(rdo.rdoColumns("numTicket").Value)

                                ' With a second currency, price and amount are converted into it
                                ' one by one. A failed conversion leaves that euro field
                                ' unassigned for this row; Res is then set again by AddNew before
                                ' it is tested.
                                If GDataGDGlobal_definst.GD.SecondCurrency IsNot Nothing Then
                                    Res = GDataGDGlobal_definst.GD.MainCurrency.Convert(R40.Price.Value, GDataGDGlobal_definst.GD.SecondCurrency, Price)
                                    If Res Then R40.EuroPrice.Value = Price
                                    Res = GDataGDGlobal_definst.GD.MainCurrency.Convert(R40.Amount.Value, GDataGDGlobal_definst.GD.SecondCurrency, Amount)
                                    If Res Then R40.euroAmount.Value = Amount
                                End If

                                ' Grouping columns are filled only in DetailGroup mode. Unused
                                ' second and third levels are set to empty strings so they do not
                                ' carry values from the previous row; without DetailGroup, Col1 to
                                ' Col6 are never assigned here.
                                If DetailGroup Then

                                    FillData(grp1, Detail, rdo, ti, c, Col2, R40.Col1, R40.Col2)

                                    If nbgrp >= 2 Then
                                        FillData(grp2, Detail, rdo, ti, c, Col4, R40.Col3, R40.Col4)
                                    Else
                                        R40.Col3.Value = String.Empty
                                        R40.Col4.Value = String.Empty
                                    End If

                                    If nbgrp >= 3 Then
                                        FillData(grp3, Detail, rdo, ti, c, Col6, R40.Col5, R40.Col6)
                                    Else
                                        R40.Col5.Value = String.Empty
                                        R40.Col6.Value = String.Empty
                                    End If
                                End If

                                ' AddNew stores the record. Each success increments n, and the
                                ' status bar shows the running count after every 50th record, such
                                ' as 50, 100 and 150.
                                Res = R40.AddNew(True)
                                If Res Then
                                    n += 1

                                    If n Mod 50 = 0 Then
                                        StatusBar.State(GUI.GStatusBar.EState.EWorking, GGlobal.MMessage.FindMessage(0, 1) & " (" & n & ")")
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' Advancing only on success means the loop condition, not MoveNext, ends the
                    ' run when a step fails.
                    If Res Then
                        rdo.MoveNext()
                    End If
                Loop
            End If

        End If

        ' True when every step succeeded, including a query that returned no rows; False from the
        ' first failing step otherwise.
        Make = Res
    End Function

    ''' <summary>
    ''' Sets colCode to one row's value for one grouping level and colLabel to its caption. The
    ''' first Select builds the code and a Key shaped like the entries of that level's label list;
    ''' the second picks the caption, from LabelList for most criteria. It relies on Clients and the
    ''' ticket group lists that Make fills beforehand.
    ''' </summary>
    Private Sub FillData(ByVal grp As ESaleBookGrpCriteria, ByVal detail As Boolean, ByVal myResult As GBasic.GMDBResultSet, ByVal Ticket As GData.GTicket, ByVal TicketUsage As Integer, ByVal LabelList As GCollectionGBString, ByRef colCode As GBasic.GBString, ByRef colLabel As GBasic.GBString)
        Dim Key As New GBasic.GBString

        Select Case grp
            Case ESaleBookGrpCriteria.ESBGCTime
                ' Time grouping uses unit code plus two-digit usage, so unit J with usage 7 gives
                ' J07; its caption comes from FindBestValidityLabel rather than LabelList.
                colCode.Value = Ticket.Unit_Code.Value & TicketUsage.ToString("00")
            Case ESaleBookGrpCriteria.ESbGCProduct
                colCode.Value = Ticket.ProductType_Code.Value
                Key.Value = Ticket.ProductType_CompanyCode.Value & "-" & Ticket.ProductType_Code.Value
            Case ESaleBookGrpCriteria.ESBGCCustomer
                colCode.Value = Ticket.CustomerType_Code.Value
                Key.Value = Ticket.CustomerType_CompanyCode.Value & "-" & Ticket.CustomerType_Code.Value
            Case ESaleBookGrpCriteria.ESBGCProductCustomer
                ' Product-customer code runs the two codes together, while its Key puts the
                ' ticket's company code first and separates all three parts with hyphens.
                colCode.Value = Ticket.ProductType_Code.Value & Ticket.CustomerType_Code.Value
                Key.Value = Ticket.CompanyCode.Value & "-" & Ticket.ProductType_Code.Value & "-" & Ticket.CustomerType_Code.Value
            Case ESaleBookGrpCriteria.ESBGCTicket
                ' Ticket grouping leaves Key empty; its caption is the ticket's own label,
                ' assigned only when detail is off.
                colCode.Value = Ticket.Code.Value & TicketUsage.ToString("00")
                Key.Value = String.Empty
            Case ESaleBookGrpCriteria.ESBGCTicketType
                ' Type, accounting and statistical codes are looked up in the class-level lists by
                ' company, ticket code and minimum unit, and the value found then becomes part of
                ' the Key into LabelList.
                colCode.Value = GGlobal.FindLabel(TicketTypes, Ticket.CompanyCode.Value & Ticket.Code.Value & Ticket.MinUnit)
                Key.Value = Ticket.CompanyCode.Value & "-" & colCode.Value
            Case ESaleBookGrpCriteria.ESBGCTicketacc
                colCode.Value = GGlobal.FindLabel(TicketAccs, Ticket.CompanyCode.Value & Ticket.Code.Value & Ticket.MinUnit)
                Key.Value = Ticket.CompanyCode.Value & "-" & colCode.Value
            Case ESaleBookGrpCriteria.ESBGCStatGroup
                colCode.Value = GGlobal.FindLabel(TicketStats, Ticket.CompanyCode.Value & Ticket.Code.Value & Ticket.MinUnit)
                Key.Value = Ticket.CompanyCode.Value & "-" & colCode.Value
            Case ESaleBookGrpCriteria.ESBGCDate
                Dim myDate As New GBasic.GBDate
                ' Date grouping takes both code and caption from the row's accounting date, in two
                ' formats, and performs no label lookup.
                myDate.Value = CDate(myResult.rdoColumns("AccountingDate").Value)
                colCode.Value = myDate.DateFormatStringRevDB
                colLabel.Value = myDate.DateFormatString
            Case ESaleBookGrpCriteria.ESBGCPriceGroup
                colCode.SQLToVB(myResult.rdoColumns("PriceGroupCode").Value)
                Key.Value = Ticket.CompanyCode.Value & "-" & colCode.Value
            Case ESaleBookGrpCriteria.ESBGCShift
                ' Shift and transaction values are the composite keys built in the query, read by
                ' their aliases; their Key stays empty before the caption lookup.
                colCode.SQLToVB(myResult.rdoColumns("Shift").Value)
                Key.Value = String.Empty
            Case ESaleBookGrpCriteria.ESBGCUser
                colCode.SQLToVB(myResult.rdoColumns("UserCode").Value)
                Key.Value = Ticket.CompanyCode.Value & "-" & colCode.Value
            Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                colCode.SQLToVB(myResult.rdoColumns("CashDeskModelCode").Value)
                Key.Value = Ticket.CompanyCode.Value & "-" & colCode.Value
            Case ESaleBookGrpCriteria.ESBGCCashdesk
                colCode.SQLToVB(myResult.rdoColumns("CashDeskCode").Value)
                Key.Value = Ticket.CompanyCode.Value & "-" & colCode.Value
            Case ESaleBookGrpCriteria.ESBGCContractCustomer
                ' Contract customer grouping reads the code directly from the row and prefixes the
                ' ticket's company code for the Key.
                colCode.SQLToVB(myResult.rdoColumns("ContractCustomerCode").Value)
                Key.Value = Ticket.CompanyCode.Value & "-" & colCode.Value
            Case ESaleBookGrpCriteria.ESBGCProductCustomerUnit
                ' Product-customer-unit and unit levels show the ticket code as their value but
                ' find their caption through wider keys built from the ticket's attributes.
                colCode.Value = Ticket.Code.Value
                Key.Value = Ticket.CompanyCode.Value & "-" & Ticket.ProductType_Code.Value & "-" & Ticket.CustomerType_Code.Value & "-" & Ticket.Unit_Code.Value
            Case ESaleBookGrpCriteria.ESBGCUnit
                colCode.Value = Ticket.Code.Value
                Key.Value = Ticket.CompanyCode.Value & "-" & Ticket.Unit_Code.Value
            Case ESaleBookGrpCriteria.ESBGCTransaction
                colCode.Value = CStr(myResult.rdoColumns("Transaction").Value)
                Key.Value = String.Empty
            Case ESaleBookGrpCriteria.ESBGCContractCustomerType
                Dim Contract As GCustomer

                ' Contract levels start blank, so rows without a contract customer group under an
                ' empty code and Key.
                Key.Value = String.Empty
                colCode.Value = String.Empty

                If Not IsDBNull(myResult.rdoColumns("ContractCustomerCode").Value) Then
                    ' The customer is taken from Clients, which Make loads whenever a level groups
                    ' by contract data.
                    Contract = Clients.FindItem(GGlobal.TrimObj(myResult.rdoColumns("ContractCustomerCode").Value))
                    colCode.Value = Contract.CustomerType.Value
                    Key.Value = Contract.CompanyCode.Value & "-" & colCode.Value
                End If

            Case ESaleBookGrpCriteria.ESBGCContract
                Dim Contract As GCustomer

                Key.Value = String.Empty
                colCode.Value = String.Empty

                If Not IsDBNull(myResult.rdoColumns("ContractCustomerCode").Value) Then
                    Contract = Clients.FindItem(GGlobal.TrimObj(myResult.rdoColumns("ContractCustomerCode").Value))
                    colCode.Value = Contract.ContractCode.Value
                    Key.Value = Contract.CompanyCode.Value & "-" & Contract.ContractCode.Value
                End If

            Case ESaleBookGrpCriteria.ESBGCContractType
                Dim Contract As GCustomer

                Key.Value = String.Empty
                colCode.Value = String.Empty

                If Not IsDBNull(myResult.rdoColumns("ContractCustomerCode").Value) Then
                    Contract = Clients.FindItem(GGlobal.TrimObj(myResult.rdoColumns("ContractCustomerCode").Value))
                    ' The caption is message group 60 at the numeric contract type, and the Key is
                    ' that same number as text.
                    colCode.Value = GDataGDGlobal_definst.GD.MMessage.FindMessage(60, CInt(Contract.ContractType))
                    Key.Value = CStr(CInt(Contract.ContractType))
                End If

            Case ESaleBookGrpCriteria.ESBGCExternalRef
                colCode.SQLToVB(myResult.rdoColumns("ExternalRef").Value)
                ' External reference Key is the reference itself, with no company prefix.
                Key.Value = colCode.Value
            Case Else
        End Select

        ' Dates keep the caption set above, tickets use their own label only when detail is off,
        ' time uses the best validity label for unit and usage, and every other criterion,
        ' including those with an empty Key, is looked up in LabelList.
        Select Case grp
            Case ESaleBookGrpCriteria.ESBGCDate
            Case ESaleBookGrpCriteria.ESBGCTicket
                If Not detail Then colLabel.Value = Ticket.Label.Value
            Case ESaleBookGrpCriteria.ESBGCTime
                colLabel.Value = GGlobal.FindBestValidityLabel(Ticket.Unit_CompanyCode.Value, Ticket.Unit_Code.Value, TicketUsage)
            Case Else
                colLabel.Value = GGlobal.FindLabel(LabelList, Key.Value)
        End Select
    End Sub

    '----------------------------------------------------------------------
    'Lance l'edition
    '----------------------------------------------------------------------
    Public Sub Edit(ByRef destination As Short _
                    , ByRef grp1 As GDeclaration.ESaleBookGrpCriteria _
                    , ByRef grp2 As GDeclaration.ESaleBookGrpCriteria _
                    , ByRef grp3 As GDeclaration.ESaleBookGrpCriteria _
                    , ByRef Detail As Boolean _
                    , ByRef DetailGroup As Boolean _
                    , ByRef RTitle As GBasic.GBString _
                    , ByRef CalendarCode As GBasic.GBString _
                    , ByRef Graph As GDeclaration.EGraphicType)

        ' Writes the title, column captions, currency, grouping and graph settings onto the shared
        ' report object, picks the report file from configuration and starts the report. Formula
        ' slots start at Col = 6; Header writes slots 0 to 4 on the same object.
        Dim Col As Short
        Dim ReportName As String = String.Empty
        Dim nbgrp As Integer
        Dim EuroRate As New GBasic.GBDouble
        Dim Res As Boolean

        ' nbgrp decides whether the second and third level titles are appended and is passed to
        ' the report as FNbGrp.
        nbgrp = GGlobal.GiveNbGrp(grp1, grp2, grp3)

        Res = True

        ' A non-empty RTitle replaces the whole built title. Otherwise, with DetailGroup, the
        ' title is the first level's title message, then the second and third levels' variant
        ' messages each preceded by a space, then the detail suffix when Detail is set; without
        ' DetailGroup the simple title is used.
        If RTitle.Value = String.Empty Then
            If DetailGroup Then
                Select Case grp1
                    Case ESaleBookGrpCriteria.ESBGCTime
                        GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleTime)
                    Case ESaleBookGrpCriteria.ESbGCProduct
                        GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleProd)
                    Case ESaleBookGrpCriteria.ESBGCCustomer
                        GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleCust)
                    Case ESaleBookGrpCriteria.ESBGCProductCustomer
                        GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleProdCust)
                    Case ESaleBookGrpCriteria.ESBGCTicket
                        GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleTicket)
                    Case ESaleBookGrpCriteria.ESBGCTicketType
                        GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleTicketType)
                    Case ESaleBookGrpCriteria.ESBGCTicketacc
                        GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleTicketAcc)
                    Case ESaleBookGrpCriteria.ESBGCDate
                        GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleDate)
                    Case ESaleBookGrpCriteria.ESBGCPriceGroup
                        GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitlePriceGroup)
                    Case ESaleBookGrpCriteria.ESBGCShift
                        GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleShift)
                    Case ESaleBookGrpCriteria.ESBGCUser
                        GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleUser)
                    Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                        GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleCashDeskModel)
                    Case ESaleBookGrpCriteria.ESBGCCashdesk
                        GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleCashDesk)
                    Case ESaleBookGrpCriteria.ESBGCContractCustomer
                        GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleContractcustomer)
                    Case ESaleBookGrpCriteria.ESBGCTransaction
                        GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleTransaction)
                    Case ESaleBookGrpCriteria.ESBGCContractCustomerType
                        GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(ESMTitle, Label.LTitleContractCustomerType)
                    Case ESaleBookGrpCriteria.ESBGCContract
                        GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(ESMTitle, Label.LTitleContract)
                    Case ESaleBookGrpCriteria.ESBGCContractType
                        GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(ESMTitle, Label.LTitleContractType)
                    Case ESaleBookGrpCriteria.ESBGCStatGroup
                        GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleStats)
                    Case ESaleBookGrpCriteria.ESBGCExternalRef
                        GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleExternalRef)
                    Case Else
                End Select

                If nbgrp >= 2 Then
                    Select Case grp2
                        Case ESaleBookGrpCriteria.ESBGCTime
                            ' Time at the second and third levels uses ELTitle2 rather than a
                            ' time-specific message.
                            GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitle2)
                        Case ESaleBookGrpCriteria.ESbGCProduct
                            GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleProd2)
                        Case ESaleBookGrpCriteria.ESBGCCustomer
                            GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleCust2)
                        Case ESaleBookGrpCriteria.ESBGCProductCustomer
                            GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleProdCust2)
                        Case ESaleBookGrpCriteria.ESBGCTicket
                            GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleTicket2)
                        Case ESaleBookGrpCriteria.ESBGCTicketType
                            GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleTicketType2)
                        Case ESaleBookGrpCriteria.ESBGCTicketacc
                            GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleTicketAcc2)
                        Case ESaleBookGrpCriteria.ESBGCDate
                            GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleDate2)
                        Case ESaleBookGrpCriteria.ESBGCPriceGroup
                            GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitlePriceGroup2)
                        Case ESaleBookGrpCriteria.ESBGCShift
                            GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleShift2)
                        Case ESaleBookGrpCriteria.ESBGCUser
                            GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleUser2)
                        Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                            GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleCashDeskModel2)
                        Case ESaleBookGrpCriteria.ESBGCCashdesk
                            GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleCashDesk2)
                        Case ESaleBookGrpCriteria.ESBGCContractCustomer
                            GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleContractcustomer2)
                        Case ESaleBookGrpCriteria.ESBGCTransaction
                            GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleTransaction2)
                        Case ESaleBookGrpCriteria.ESBGCContractCustomerType
                            GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(ESMTitle, Label.LTitleContractCustomerType2)
                        Case ESaleBookGrpCriteria.ESBGCContract
                            GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(ESMTitle, Label.LTitleContract2)
                        Case ESaleBookGrpCriteria.ESBGCContractType
                            GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(ESMTitle, Label.LTitleContractType2)
                        Case ESaleBookGrpCriteria.ESBGCStatGroup
                            GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleStats2)
                        Case ESaleBookGrpCriteria.ESBGCExternalRef
                            GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleExternalRef2)
                        Case Else
                    End Select
                End If

                If nbgrp >= 3 Then
                    Select Case grp3
                        Case ESaleBookGrpCriteria.ESBGCTime
                            GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitle2)
                        Case ESaleBookGrpCriteria.ESbGCProduct
                            GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleProd2)
                        Case ESaleBookGrpCriteria.ESBGCCustomer
                            GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleCust2)
                        Case ESaleBookGrpCriteria.ESBGCProductCustomer
                            GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleProdCust2)
                        Case ESaleBookGrpCriteria.ESBGCTicket
                            GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleTicket2)
                        Case ESaleBookGrpCriteria.ESBGCTicketType
                            GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleTicketType2)
                        Case ESaleBookGrpCriteria.ESBGCTicketacc
                            GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleTicketAcc2)
                        Case ESaleBookGrpCriteria.ESBGCDate
                            GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleDate2)
                        Case ESaleBookGrpCriteria.ESBGCPriceGroup
                            GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitlePriceGroup2)
                        Case ESaleBookGrpCriteria.ESBGCShift
                            GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleShift2)
                        Case ESaleBookGrpCriteria.ESBGCUser
                            GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleUser2)
                        Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                            GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleCashDeskModel2)
                        Case ESaleBookGrpCriteria.ESBGCCashdesk
                            GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleCashDesk2)
                        Case ESaleBookGrpCriteria.ESBGCContractCustomer
                            GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleContractcustomer2)
                        Case ESaleBookGrpCriteria.ESBGCTransaction
                            GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleTransaction2)
                        Case ESaleBookGrpCriteria.ESBGCContractCustomerType
                            GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(ESMTitle, Label.LTitleContractCustomerType2)
                        Case ESaleBookGrpCriteria.ESBGCContract
                            GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(ESMTitle, Label.LTitleContract2)
                        Case ESaleBookGrpCriteria.ESBGCContractType
                            GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(ESMTitle, Label.LTitleContractType2)
                        Case ESaleBookGrpCriteria.ESBGCStatGroup
                            GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleStats2)
                        Case ESaleBookGrpCriteria.ESBGCExternalRef
                            GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleExternalRef2)
                        Case Else
                    End Select
                End If

                ' The detail suffix is appended only in the DetailGroup branch.
                If Detail Then GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleDetail)
            Else
                GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTitleSimple)
            End If
        Else
            GGlobal.GRI.CR.ReportTitle = RTitle.Value
        End If

        ' The window shows the same text as the report title, whether built or supplied.
        GGlobal.GRI.CR.WindowTitle = GGlobal.GRI.CR.ReportTitle

        ' From here slots 6 to 9 hold the quantity, amount, total and general captions, each
        ' passed through VBtoCR inside single quotes.
        Col = 6

        '' Totaux
        GGlobal.GRI.CR.FFormulas(Col + 0) = "FGH1Quantity='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(ESMTitle, Label.ELQuantity)) & "'"
        GGlobal.GRI.CR.FFormulas(Col + 1) = "FGH1Amount='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(ESMTitle, Label.ELAmount)) & "'"
        GGlobal.GRI.CR.FFormulas(Col + 2) = "FGF1Total='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTotal)) & "'"
        GGlobal.GRI.CR.FFormulas(Col + 3) = "FRFGeneral='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(ESMTitle, Label.ELGeneral)) & "'"

        ' With WithBlank set, a symbol printed first gets a trailing space and one printed last a
        ' leading space: code EUR becomes 'EUR ' or ' EUR'. Without it the code is used as is.
        Dim Temp As String
        Temp = GDataGDGlobal_definst.GD.MainCurrency.CodeAlpha.VBtoCR
        If GDataGDGlobal_definst.GD.MainCurrency.WithBlank.Value Then
            If GDataGDGlobal_definst.GD.MainCurrency.SymbolFirst.Value Then
                Temp &= " "
            Else
                Temp = " " & Temp
            End If
        End If
        GGlobal.GRI.CR.FFormulas(Col + 4) = "FCodeAlpha='" & Temp & "'"

        '' Format pour les nombres a l'édition
        GGlobal.GRI.CR.FFormulas(Col + 5) = "FFormat='" & GDataGDGlobal_definst.GD.MainCurrency.CFormat.VBtoCR & "'"

        ' Second-currency slots 12 to 14 are written only when a conversion rate is found; the
        ' rate is rounded to 8 decimals, and the code alpha gets a leading space inside its
        ' quotes.
        If GDataGDGlobal_definst.GD.SecondCurrency IsNot Nothing Then
            Res = GDataGDGlobal_definst.GD.MainCurrency.FindConvertRateIn(GDataGDGlobal_definst.GD.SecondCurrency, EuroRate)
            If Res Then
                GGlobal.GRI.CR.FFormulas(Col + 6) = "FSecondCodeAlpha=' " & GDataGDGlobal_definst.GD.SecondCurrency.CodeAlpha.VBtoCR & "'"
                GGlobal.GRI.CR.FFormulas(Col + 7) = "FSecondFormat='" & GDataGDGlobal_definst.GD.SecondCurrency.CFormat.VBtoCR & "'"
                GGlobal.GRI.CR.FFormulas(Col + 8) = "FSecondRate='" & GBasicGBGlobal_definst.GB.RoundDouble(EuroRate.Value, 8) & "'"
            End If
        End If

        '' Passage de l'etape
        If grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Then
            ' Slots 15 to 17 flag which levels group by date; for example grouping the second
            ' level by date gives FIsDate2='1' and the others '0'.
            GGlobal.GRI.CR.FFormulas(Col + 9) = "FIsDate='1'"
        Else
            GGlobal.GRI.CR.FFormulas(Col + 9) = "FIsDate='0'"
        End If

        If grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Then
            GGlobal.GRI.CR.FFormulas(Col + 10) = "FIsDate2='1'"
        Else
            GGlobal.GRI.CR.FFormulas(Col + 10) = "FIsDate2='0'"
        End If

        If grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Then
            GGlobal.GRI.CR.FFormulas(Col + 11) = "FIsDate3='1'"
        Else
            GGlobal.GRI.CR.FFormulas(Col + 11) = "FIsDate3='0'"
        End If

        ' Slot 18 holds the level count as trimmed text, such as '2'.
        GGlobal.GRI.CR.FFormulas(Col + 12) = "FNbGrp='" & Trim(Str(nbgrp)) & "'"

        ' Detail mode reads the ReportEuro file name from configuration and writes column captions
        ' into slots 19 to 23; otherwise ReportEuroSimple is read and those slots are not written.
        If Detail Then
            Res = GGlobal.Config.ReadString("ReportCancelBook", "ReportEuro", String.Empty, ReportName, False)

            GGlobal.GRI.CR.FFormulas(Col + 13) = "FGH1PriceGroupCode='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(ESMTitle, Label.ELPriceGroup)) & "'"
            GGlobal.GRI.CR.FFormulas(Col + 14) = "FGH1Ticket='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(ESMTitle, Label.ELTicket)) & "'"
            GGlobal.GRI.CR.FFormulas(Col + 15) = "FGH1Label='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(ESMTitle, Label.ELLabel)) & "'"

            GGlobal.GRI.CR.FFormulas(Col + 16) = "FGH1Price='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(ESMTitle, Label.ELPrice)) & "'"
            GGlobal.GRI.CR.FFormulas(Col + 17) = "FGH1NumTicket='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(ESMTitle, Label.ELNumTicket)) & "'"
        Else
            Res = GGlobal.Config.ReadString("ReportCancelBook", "ReportEuroSimple", String.Empty, ReportName, False)
        End If
        ' If the report file name cannot be read, Edit returns before the report is configured
        ' further or started.
        If Not Res Then Exit Sub

        ' Slot 24 carries the calendar code, or an empty value when the date range was used.
        If CalendarCode IsNot Nothing Then
            GGlobal.GRI.CR.FFormulas(Col + 18) = "FCalendarCode='" & CalendarCode.Value & "'"
        Else
            GGlobal.GRI.CR.FFormulas(Col + 18) = "FCalendarCode=''"
        End If

        ' Slot 25 is '1' when grouping columns were filled by Make and '0' otherwise.
        GGlobal.GRI.CR.FFormulas(Col + 19) = "FDetailGroup='" & IIf(DetailGroup, 1, 0) & "'"

        ' A graph is placed in the report header, side by side for bars or as a pie, with its text
        ' taken from message group 11. The report footer section format is set, and slot 26 tells
        ' the report whether a graph is shown.
        If Graph <> EGraphicType.EGTNone Then
            Select Case Graph
                Case EGraphicType.EGTBars
                    'Bar type
                    GGlobal.GRI.CR.GraphType(0) = "REPORTHDR.0.4;0;SIDEBYSIDE"
                Case EGraphicType.EGTPie
                    GGlobal.GRI.CR.GraphType(0) = "REPORTHDR.0.4;0;PIE"
            End Select

            GGlobal.GRI.CR.SectionFormat(0) = "REPORTFTR.0.0;F;;;;;;;;"
            GGlobal.GRI.CR.FFormulas(Col + 20) = "FGraph='TRUE'"
            GGlobal.GRI.CR.GraphText(0) = "REPORTHDR.0.4;0;;;;;;;" & GGlobal.MMessage.FindMessage(11, Label.EYLabelGraph) & ";"
        Else
            GGlobal.GRI.CR.FFormulas(Col + 20) = "FGraph='FALSE'"
        End If

        ' Slot 27 tells the report whether the main currency symbol goes before or after the
        ' number, matching the spacing chosen above.
        GGlobal.GRI.CR.FFormulas(Col + 21) = "FSymbolPlace='" & IIf(GDataGDGlobal_definst.GD.MainCurrency.SymbolFirst.Value, "Before", "After") & "'"

        ' The report file is read from the G7Path folder under the configured name.
        GGlobal.GRI.CR.ReportFileName = GBasicGBGlobal_definst.GB.G7Path & "\" & ReportName

        GGlobal.GRI.CR.Destination = destination
        GGlobal.GRI.CR.WindowState = System.Windows.Forms.FormWindowState.Maximized
        ' InitCR runs only after every formula, the file name, the destination and the window
        ' state are set, and Action = 1 is the last assignment.
        GGlobal.GRI.InitCR()

        GGlobal.GRI.CR.Action = 1

    End Sub

    ''' <summary>
    ''' Writes the report header: print time with the active season label in slot 0, editing company
    ''' in slot 1, selected companies in slot 2, then either the date range in slots 3 and 4 or the
    ''' calendar code in slot 3. It then clears the report filter lines and adds one per criterion
    ''' collection, each caption padded to TABUC and followed by a colon.
    ''' </summary>
    Public Sub Header(ByVal Company As GData.GCompany _
                      , ByVal companys As String _
                      , ByVal Stats As GCollectionGCriteria _
                      , ByVal shifts As GCollectionGCriteria _
                      , ByVal Users As GCollectionGCriteria _
                      , ByVal CDMs As GCollectionGCriteria _
                      , ByVal CDs As GCollectionGCriteria _
                      , ByVal Tickets As GCollectionGCriteria _
                      , ByVal Units As GCollectionGCriteria _
                      , ByVal ProductTypes As GCollectionGCriteria _
                      , ByVal CustomerTypes As GCollectionGCriteria _
                      , ByVal Validities As GCollectionGCriteria _
                      , ByVal Types As GCollectionGCriteria _
                      , ByVal Accs As GCollectionGCriteria _
                      , ByVal PGs As GCollectionGCriteria _
                      , ByVal CCs As GCollectionGCriteria _
                      , ByVal TCCs As GCollectionGCriteria _
                      , ByVal TCs As GCollectionGCriteria _
                      , ByVal Cs As GCollectionGCriteria _
                      , ByVal Amounts As GCollectionGCriteria _
                      , ByVal Supers As GCollectionGCriteria _
                      , ByVal OperationTypes As GCollectionGCriteria _
                      , ByVal ExternalRefs As GCollectionGCriteria _
                      , ByVal DateDeb As GBasic.GBDate _
                      , ByVal DateEnd As GBasic.GBDate _
                      , ByVal CalendarCode As GBasic.GBString)

        ' Reset is called on the shared report object before any formula is written, so Header is
        ' where a new report setup starts, ahead of Edit.
        GGlobal.GRI.CR.Reset()

        ' Slot 0 combines the print caption, the current date and time and the active season
        ' label.
        GGlobal.GRI.CR.FFormulas(0) = "FRHNow='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(1, 0)) & " " & Now & " - " & GBasicGBGlobal_definst.GB.VBtoCR(GBasicGBGlobal_definst.GB.ActiveSeasonLabel) & "'"

        GGlobal.GRI.CR.FFormulas(1) = "FRHEditComp='" & Company.Name.VBtoCR & " (" & Company.Code.VBtoCR & ")'"
        GGlobal.GRI.CR.FFormulas(2) = "FRHCompany='" & GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(ESMTitle, Label.ELHCompany), TABUC) & ": " & GBasicGBGlobal_definst.GB.VBtoCR(companys) & "'"

        ' Without a calendar both date captions are written, the end date padded with TABUP; with
        ' a calendar, slot 3 shows the calendar code instead and slot 4 is not written.
        If CalendarCode Is Nothing Then
            GGlobal.GRI.CR.FFormulas(3) = "FRHBeginDate='" & GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(ESMTitle, Label.ELBeginDate), TABUC) & ": " & DateDeb.DateFormatString & "'"
            GGlobal.GRI.CR.FFormulas(4) = "FRHEndDate='" & GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(ESMTitle, Label.ELEndDate), TABUP) & ": " & DateEnd.DateFormatString & "'"
        Else
            GGlobal.GRI.CR.FFormulas(3) = "FRHBeginDate='" & GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(ESMTitle, Label.ECalendar), TABUC) & ": " & CalendarCode.Value & "'"
        End If

        ' Filter lines from an earlier report are cleared before this report's criteria are added.
        Call GGlobal.ClearReportFilter()

        Call GGlobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(ESMTitle, Label.ELHShift), TABUC) & ": " _
                                , shifts _
                                , False)

        Call GGlobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(ESMTitle, Label.ELHUser), TABUC) & ": " _
                                , Users _
                                , False)

        '' Titre d'entete à gauche
        Call GGlobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(ESMTitle, Label.ELHCashDeskModel), TABUC) & ": " _
                                , CDMs _
                                , False)

        Call GGlobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(ESMTitle, Label.ELHCashDesk), TABUC) & ": " _
                                , CDs _
                                , False)

        Call GGlobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(ESMTitle, Label.ELHTicket), TABUC) & ": " _
                                , Tickets _
                                , False)

        Call GGlobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(ESMTitle, Label.ELHProductType), TABUC) & ": " _
                                , ProductTypes _
                                , False)

        Call GGlobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(ESMTitle, Label.ELHCustomerType), TABUC) & ": " _
                                      , CustomerTypes _
                                      , False)

        Call GGlobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(ESMTitle, Label.ELHUnit), TABUC) & ": " _
                                , Units _
                                , False)

        Call GGlobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(ESMTitle, Label.ELHValidity), TABUC) & ": " _
                                , Validities _
                                , False)

        Call GGlobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(ESMTitle, Label.ELHAccGrp), TABUC) & ": " _
                                      , Accs _
                                      , False)

        Call GGlobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(ESMTitle, Label.ELHtype), TABUC) & ": " _
                                , Types _
                                , False)

        Call GGlobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(ESMTitle, Label.ELHPG), TABUC) & ": " _
                                , PGs _
                                , False)

        Call GGlobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(ESMTitle, Label.ELHCC), TABUC) & ": " _
                                      , CCs _
                                      , False)

        Call GGlobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(ESMTitle, Label.ELHTCC), TABUC) & ": " _
                                      , TCCs _
                                      , False)

        ' TCs is the only collection passed with True as the third argument; every other filter
        ' call passes False.
        Call GGlobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(ESMTitle, Label.ELHTC), TABUC) & ": " _
                             , TCs _
                             , True)

        Call GGlobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(ESMTitle, Label.ELHC), TABUC) & ": " _
                                   , Cs _
                                   , False)

        Call GGlobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(ESMTitle, Label.LHAmount), TABUC) & ": " _
                                          , Amounts _
                                          , False)

        Call GGlobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(ESMTitle, Label.ELHStats), TABUC) & ": " _
                                      , Stats _
                                      , False)
        Call GGlobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(ESMTitle, Label.ELHSupers), TABUC) & ": " _
                                      , Supers _
                                      , False)
        Call GGlobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(ESMTitle, Label.ELOpeType), TABUC) & ": " _
                                      , OperationTypes _
                                      , False)
        ' External references are the last filter line added; every collection that Make accepts
        ' as a criterion has a matching line here.
        Call GGlobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(ESMTitle, Label.ELHExternalRefs), TABUC) & ": " _
                                                             , ExternalRefs _
                                                             , False)
    End Sub


    ''' <summary>
    ''' Runs BasicTest once for each entry of grps as the first level, taking the next two entries
    ''' as second and third levels and wrapping back to the first: with four entries, first level 3
    ''' gives 3, 4, 1 and first level 4 gives 4, 1, 2.
    ''' </summary>
    Public Function Test(ByVal CompanyCode As GBasic.GBString, ByVal StartDate As GBasic.GBDate, ByVal EndDate As GBasic.GBDate, ByVal grps As GBasic.GCollectionGMessage, ByVal BLog As GBasic.GLogFile, ByVal StatusBar As GUI.GStatusBar) As Boolean
        Dim result As Boolean = True
        Dim grp1 As Integer
        Dim grp2 As Integer
        Dim grp3 As Integer
        Dim nbelem As Integer = grps.Count
        For grp1 = 1 To nbelem
            ' IIf returns Object, which Option Strict Off allows to be assigned to Integer. With a
            ' single entry all three levels use entry 1.
            grp2 = IIf(grp1 >= grps.Count, 1, grp1 + 1)
            grp3 = IIf(grp2 >= grps.Count, 1, grp2 + 1)
            ' Only combinations for which IsStatGroupDisconnected returns True are run.
            If GGlobal.GRI.IsStatGroupDisconnected(CompanyCode, CType(grps(grp1).Code, GDeclaration.ESaleBookGrpCriteria), CType(grps(grp2).Code, GDeclaration.ESaleBookGrpCriteria), CType(grps(grp3).Code, GDeclaration.ESaleBookGrpCriteria), Nothing) Then
                result = BasicTest(StatusBar, BLog, CompanyCode, StartDate, EndDate, CType(grps(grp1).Code, GDeclaration.ESaleBookGrpCriteria), CType(grps(grp2).Code, GDeclaration.ESaleBookGrpCriteria), CType(grps(grp3).Code, GDeclaration.ESaleBookGrpCriteria))
            End If
        Next
        ' result holds the outcome of the last combination run, or True when none was run; earlier
        ' failures are overwritten.
        Return result
    End Function

    ''' <summary>
    ''' Logs a separator, the period and the three levels, runs Make once with empty criteria, then
    ''' logs the result.
    ''' </summary>
    Private Function BasicTest(ByVal StatusBar As GUI.GStatusBar, ByVal BLog As GBasic.GLogFile, ByVal CompanyCode As GBasic.GBString, ByVal StartDate As GBasic.GBDate, ByVal EndDate As GBasic.GBDate, ByVal grp1 As GDeclaration.ESaleBookGrpCriteria, ByVal grp2 As GDeclaration.ESaleBookGrpCriteria, ByVal grp3 As GDeclaration.ESaleBookGrpCriteria) As Boolean

        Dim Rep As New GReportSaleBook
        Dim Critere As New GCollectionGCriteria
        Dim result As Boolean

        BLog.Log("================================================", False, True)
        BLog.Log("Journal des annulés [" & StartDate.DateFormatString & "]-[" & EndDate.DateFormatString & "]", True, True)
        BLog.Log(grp1.ToString & ", " & grp2.ToString & ", " & grp3.ToString, False, True)

        ' One empty collection is shared by the first seventeen criteria and new empty ones are
        ' passed for the last four. CalendarCode Nothing selects the DateDeb/DateEnd range, Detail
        ' and DetailGroup are both True so grouping columns are filled, and because the contract
        ' collections are not Nothing, customers are loaded and the contract check runs.
        result = Make(CompanyCode, Critere, Critere, Critere, Critere, Critere, Critere, Critere, Critere, Critere, Critere, Critere, Critere, Critere, Critere, Critere, Critere, Critere, New GCollectionGCriteria, New GCollectionGCriteria, New GCollectionGCriteria, New GCollectionGCriteria, StartDate, EndDate, Nothing, grp1, grp2, grp3, True, True, StatusBar)

        ' The result is written as True or False after the end-of-processing text.
        BLog.Log("Fin de traitement: " & result, True, True)

        Return result
    End Function


End Class
