' Produces a payment listing report. Make clears earlier rows and runs one grouped SQL sum over
' payment operations joined to their cash states. It then writes each result row through
' GRListPayment.AddNew, adding payment type labels, currency data, a converted amount and up to
' three grouping columns. Header and Edit then load GRI.CR with filter captions, title, labels,
' currency settings and group flags, and Edit finally points it at the configured report file and
' starts output. Header resets the engine and fills formula slots 0 to 3, while Edit fills slots 6
' and up, so Header goes first. Test drives Make over rotated triples of grouping criteria and
' logs each result.
#Region "Imports"

Imports GBasic
Imports GData
Imports GDeclaration
Imports GReport.GGlobal
Imports GUI
Imports System.Text

#End Region

''' <summary>
''' Make replaces Ps and Currencies with new collections on every call and fills the label lists
''' below, so one instance can serve successive reports.
''' </summary>
Public Class GReportListPayment

#Region "Constantes"

    ''' <summary>
    ''' Argument passed to GB.Tabul with every caption in Header, so the date and filter captions of
    ''' the report header are all treated alike.
    ''' </summary>
    Private Const TABU As Short = 18

#End Region

#Region "Variables"

    ' Labels
    Private Enum ELabel
        ''' <summary>
        ''' These values match the message numbers used in the FindMessage(8, n) calls of this
        ''' class: 40 for the unknown payment type error in Make, 47 for the shift filter caption
        ''' and 38 for the simple title. Those calls use literal numbers, so changing a value here
        ''' does not change them.
        ''' </summary>
        ELTitleDate = 0
        ELNbOperation = 1
        ELAmount = 2
        ELTotal = 3
        ELGeneral = 4
        ELAmountEuro = 5
        ELBeginDate = 6
        ELEndDate = 7
        ELHPayment = 8
        ELHCompany = 9
        ELHUser = 10
        ELHCashDesk = 11
        ELHCashDeskModel = 12
        ELSSTotal = 13
        ELTitleCashState = 14
        ELTitleUser = 15
        ELTitleCashDeskModel = 16
        ELAmountCurrency = 17
        ELPayment = 18
        ELTitleCashDesk = 19
        ELTitleDate2 = 20
        ELTitleUser2 = 21
        ELTitleCashDeskModel2 = 22
        ELTitleCashDesk2 = 23
        ELTitleCashState2 = 24
        ELTitleDetail = 25
        ELHContractCustomer = 26
        ELTitleContractcustomer = 27
        ELTitleContractcustomer2 = 28
        ELTitleVoucher = 29
        ELTitleVoucher2 = 30
        ELTitlePaymentType = 31
        ELTitlePaymentType2 = 32
        ELOperationDate = 33
        ELOpeType = 34
        ELDifference = 35
        EFRFTotalTurnOver = 36
        ECalendar = 37
        ELTitleSimple = 38
        EYLabelGraph = 39
        EErrPaymentNotFound = 40
        ELTitleCurrency = 41
        ELTitleCurrency2 = 42
        ELTitleOperationDate = 43
        ELTitleOperationDate2 = 44
        ELTitleShift = 45
        ELTitleShift2 = 46
        ELHShift = 47
        ELHExternalRef = 48
        ELTitleExternalRef = 49
        ELTitleExternalRef2 = 50
    End Enum

    'List of possible fields values in the higher section:
    'Group title
    Private Col2 As New GCollectionGBString
    ''' <summary>
    ''' Col2, Col4 and Col6 hold the label lists for the first, second and third grouping criterion.
    ''' Make fills them through MakeColLabel, and FillData looks up each row's label in the matching
    ''' list.
    ''' </summary>
    Private Col4 As New GCollectionGBString
    Private Col6 As New GCollectionGBString

    ' Liste des types de paiement
    Private Ps As New GCollectionGPaymentType

    'List of currencies

    Private Currencies As New GCollectionGCurrency

#End Region

#Region "Méthodes"

    ''' <summary>
    ''' Returns False as soon as clearing, calendar setup, the query, payment type loading, label
    ''' building or a row insert fails; rows inserted before that failure stay. When CalendarCode is
    ''' given it replaces the DateDeb/DateEnd range. Detail adds the operation date to the grouping,
    ''' and DetailGroup decides whether the grouping columns Col1 to Col6 of each row are filled.
    ''' Company is passed on to MakeTMPPeriods and MakeColLabel.
    ''' </summary>
    Public Function Make(ByVal Company As GBString, ByVal Payments As GCollectionGCriteria, ByVal shifts As GCollectionGCriteria, ByVal Users As GCollectionGCriteria, ByVal CDMs As GCollectionGCriteria, ByVal CDs As GCollectionGCriteria, ByVal CCs As GCollectionGCriteria, ByVal OperationTypes As GCollectionGCriteria, ByVal ExternalRefs As GCollectionGCriteria, ByVal DateDeb As GBDate, ByVal DateEnd As GBDate, ByVal CalendarCode As GBString, ByVal grp1 As ESaleBookGrpCriteria, ByVal grp2 As ESaleBookGrpCriteria, ByVal grp3 As ESaleBookGrpCriteria, ByVal Detail As Boolean, ByVal DetailGroup As Boolean, ByVal StatusBar As GStatusBar) As Boolean

        Dim r As GRListPayment, myResult As GMDBResultSet = Nothing
        Dim str As String, NbOpe As Double
        Dim P As GPaymentType
        Dim colCurrency As GCurrency
        Dim p1 As New GPeriod
        Dim AccountingDateString As String = String.Empty, Res As Boolean
        Dim vD As New GBDate, decim As New GBString, Pos As New GBString
        Dim MaxPos As Short
        ' GrpNumber counts inserted rows for the status bar. PInPeriod starts True so that every
        ' row is written when no calendar is used.
        Dim GrpNumber As Integer, PInPeriod As Boolean = True
        Dim nbGrp As Integer

        ' nbGrp decides how many of grp1..grp3 take part. grp2 is used in the query, the labels
        ' and the row columns only when nbGrp is at least 2, and grp3 only when it is 3.
        nbGrp = GiveNbGrp(grp1, grp2, grp3)

        ' Message 0,0 is shown before work starts; the row loop later switches to message 0,1 with
        ' a running count.
        StatusBar.State(1, MMessage.FindMessage(0, 0) & "...")

        ' Clears the rows written by an earlier run before AddNew adds the new ones below.
        Res = MRListPayment.DeleteAllGRListPayment(True)

        If CalendarCode IsNot Nothing Then
            ' With a calendar, MakeTMPPeriods returns in AccountingDateString the WHERE fragment
            ' used in place of the DateDeb/DateEnd range. A failure stops Make before any query
            ' runs.
            Res = MakeTMPPeriods(Company, CalendarCode, AccountingDateString)
            If Not Res Then Return Res
        End If

        ' The main currency format supplies the rounding pattern used for Amount in the SQL sum
        ' below.
        decim.Value = GD.MainCurrency.CFormat.Value
        ' Remove all "#" from the format
        Do
            ' Keeps only the text after the last "#" in the format. InStr returns 0 when no "#" is
            ' left, and Mid$ from position 1 then returns the string unchanged and ends the loop.
            ' For "#,##0.00" the passes give ",##0.00", "#0.00", "0.00" and then stop, so decim is
            ' "0.00". A format without any "#" is kept whole.
            MaxPos = InStr(decim.Value, "#")
            decim.Value = Mid$(decim.Value, MaxPos + 1)
        Loop While MaxPos
        ' Make the SQL query
        str = "SELECT" & " P.PaymentTypeCode, P.CompanyCode, P.CurrencyCode, Sum(P.CurrencyAmount) as CurrencyAmount"
        ' Each amount is formatted with that decimal pattern and converted back to a number before
        ' it is summed, so it enters the sum at the precision of the pattern; Difference uses a
        ' fixed two-decimal pattern. NbOperation counts the operations in each group.
        str = str & ", Sum(" & GB.SQLConverter.GCDbl(GA.BaseType, GB.SQLConverter.GFormatDouble(GA.BaseType, "P.Amount", decim.VBtoSQL)) & ") AS Amount"
        str = str & ", Sum(" & GB.SQLConverter.GCDbl(GA.BaseType, GB.SQLConverter.GFormatDouble(GA.BaseType, "P.Difference", "'0.00'")) & ") as Difference"
        str = str & ", Count(*) as NbOperation"
        ' With Detail each operation date becomes its own group, which matches the P.OperationDate
        ' added to GROUP BY below.
        If Detail Then str = str & ", OperationDate"
        ' AccountingDate is selected when a calendar is used, because FindSalePeriod needs it per
        ' row, or when any criterion groups by accounting date, because FillData reads it. The
        ' same condition adds it to GROUP BY.
        If CalendarCode IsNot Nothing Or grp1 = ESaleBookGrpCriteria.ESBGCDate Or grp2 = ESaleBookGrpCriteria.ESBGCDate Or grp3 = ESaleBookGrpCriteria.ESBGCDate Then str = str & ",CS.AccountingDate as AccountingDate"
        'Additional fields if a additional field is selected in the grouping critaria
        'Shift
        Select Case grp1
            ' Extra SELECT column for each grouping criterion. Payment type and currency need none
            ' because PaymentTypeCode and CurrencyCode are always selected, and accounting date is
            ' handled above. Shift is one string built from accounting date, cash desk, model,
            ' user and position number, and FillData reads it under the alias Shift. Every
            ' expression here must reappear, without its alias, in the GROUP BY block below.
            Case ESaleBookGrpCriteria.ESBGCShift
                str = str & "," & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.AccountingDate")) & "+' '+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskCode") & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskModelCode") & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.UserCode") & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.PositionNumber")) & " AS [Shift]"
            Case ESaleBookGrpCriteria.ESBGCUser
                str = str & ", CS.UserCode"
            Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                str = str & ", CS.CashDeskModelCode"
            Case ESaleBookGrpCriteria.ESBGCCashdesk
                str = str & ", CS.CashDeskCode"
            Case ESaleBookGrpCriteria.ESBGCContractCustomer
                str = str & ", P.ContractCustomerCode"
            Case ESaleBookGrpCriteria.ESBGCVoucher
                str = str & ", P.Voucher"
            Case ESaleBookGrpCriteria.ESBGCOperationDate
                ' FillData reads this column as OperationDateGrp, a name kept apart from the
                ' OperationDate column selected under Detail.
                str = str & "," & GB.SQLConverter.GFormatDate(GA.BaseType, "P.OperationDate", DATEFORM) & " as OperationDateGrp"
            Case ESaleBookGrpCriteria.ESBGCExternalRef
                str = str & ", P.ExternalRef"
        End Select

        ' Same choice for grp2, only when at least two criteria are active.
        If nbGrp >= 2 Then
            Select Case grp2
                Case ESaleBookGrpCriteria.ESBGCShift
                    str = str & "," & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.AccountingDate")) & "+' '+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskCode") & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskModelCode") & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.UserCode") & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.PositionNumber")) & " AS [Shift]"
                Case ESaleBookGrpCriteria.ESBGCUser
                    str = str & ", CS.UserCode"
                Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                    str = str & ", CS.CashDeskModelCode"
                Case ESaleBookGrpCriteria.ESBGCCashdesk
                    str = str & ", CS.CashDeskCode"
                Case ESaleBookGrpCriteria.ESBGCContractCustomer
                    str = str & ", P.ContractCustomerCode"
                Case ESaleBookGrpCriteria.ESBGCVoucher
                    str = str & ", P.Voucher"
                Case ESaleBookGrpCriteria.ESBGCOperationDate
                    str = str & "," & GB.SQLConverter.GFormatDate(GA.BaseType, "P.OperationDate", DATEFORM) & " as OperationDateGrp"
                Case ESaleBookGrpCriteria.ESBGCExternalRef
                    str = str & ", P.ExternalRef"
            End Select
        End If

        ' Same choice for grp3, only when three criteria are active.
        If nbGrp >= 3 Then
            Select Case grp3
                Case ESaleBookGrpCriteria.ESBGCShift
                    str = str & "," & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.AccountingDate")) & "+' '+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskCode") & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskModelCode") & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.UserCode") & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.PositionNumber")) & " AS [Shift]"
                Case ESaleBookGrpCriteria.ESBGCUser
                    str = str & ", CS.UserCode"
                Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                    str = str & ", CS.CashDeskModelCode"
                Case ESaleBookGrpCriteria.ESBGCCashdesk
                    str = str & ", CS.CashDeskCode"
                Case ESaleBookGrpCriteria.ESBGCContractCustomer
                    str = str & ", P.ContractCustomerCode"
                Case ESaleBookGrpCriteria.ESBGCVoucher
                    str = str & ", P.Voucher"
                Case ESaleBookGrpCriteria.ESBGCOperationDate
                    str = str & "," & GB.SQLConverter.GFormatDate(GA.BaseType, "P.OperationDate", DATEFORM) & " as OperationDateGrp"
                Case ESaleBookGrpCriteria.ESBGCExternalRef
                    str = str & ", P.ExternalRef"
            End Select
        End If

        ' CashState supplies the accounting date, cash desk, model, user and position for each
        ' operation, matched on company and internal reference.
        str = str & " FROM PaymentOperation AS P, CashState as CS"
        str = str & " WHERE CS.CompanyCode=P.CompanyCode"
        str = str & " AND CS.InternalRef=P.CashState_InternalRef"
        ' Without a calendar the accounting date range includes both of its ends.
        If CalendarCode Is Nothing Then
            str = str & " AND CS.AccountingDate >= " & DateDeb.DateTimeVBtoSQL(GA.BaseType)
            str = str & " AND CS.AccountingDate <= " & DateEnd.DateTimeVBtoSQL(GA.BaseType)
        Else
            ' The fragment built by MakeTMPPeriods is appended as it is, so it has to start with
            ' its own AND.
            str = str & AccountingDateString
        End If
        ' Each call appends a filter for one criteria collection. The shift filter compares
        ' against the same concatenated expression used for the Shift column, so shift criteria
        ' must be written in that form. Contract customers and operation types use their own
        ' builders.
        str = str & MakeLimit(shifts, GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.AccountingDate")) & "+' '+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskCode") & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskModelCode") & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.UserCode") & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.PositionNumber")))
        str = str & MakeLimit(Users, "CS.UserCode")
        str = str & MakeLimit(CDs, "CS.CashDeskCode")
        str = str & MakeLimit(CDMs, "CS.CashDeskModelCode")
        str = str & MakeLimit(Payments, "P.PaymentTypeCode")
        str = str & MakeCCLimit(CCs, "P.ContractCustomerCode")
        str = str & MakeOperationTypeLimit(OperationTypes, "P.TransactionCode")
        str = str & MakeLimit(ExternalRefs, "P.ExternalRef")
        ' Every non-aggregate column in SELECT must be listed here. The blocks below follow the
        ' SELECT additions above in the same order, without aliases, because GROUP BY takes the
        ' expressions themselves.
        str = str & " GROUP BY P.PaymentTypeCode, P.CompanyCode, P.CurrencyCode"
        If Detail Then str = str & ", P.OperationDate"
        ' Same condition as the AccountingDate column in SELECT; the two must change together.
        If CalendarCode IsNot Nothing Or grp1 = ESaleBookGrpCriteria.ESBGCDate Or grp2 = ESaleBookGrpCriteria.ESBGCDate Or grp3 = ESaleBookGrpCriteria.ESBGCDate Then str = str & ", CS.AccountingDate"
        'Additional fields if a additional field is selected in the grouping critaria
        'Shift
        Select Case grp1
            ' GROUP BY counterpart of the grp1 SELECT case. Shift and operation date repeat their
            ' full expressions.
            Case ESaleBookGrpCriteria.ESBGCShift
                str = str & "," & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.AccountingDate")) & "+' '+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskCode") & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskModelCode") & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.UserCode") & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.PositionNumber"))
            Case ESaleBookGrpCriteria.ESBGCUser
                str = str & ", CS.UserCode"
            Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                str = str & ", CS.CashDeskModelCode"
            Case ESaleBookGrpCriteria.ESBGCCashdesk
                str = str & ", CS.CashDeskCode"
            Case ESaleBookGrpCriteria.ESBGCContractCustomer
                str = str & ", P.ContractCustomerCode"
            Case ESaleBookGrpCriteria.ESBGCVoucher
                str = str & ", P.Voucher"
            Case ESaleBookGrpCriteria.ESBGCOperationDate
                str = str & "," & GB.SQLConverter.GFormatDate(GA.BaseType, "P.OperationDate", DATEFORM)
            Case ESaleBookGrpCriteria.ESBGCExternalRef
                str = str & ", P.ExternalRef"
        End Select


        If nbGrp >= 2 Then
            Select Case grp2
                Case ESaleBookGrpCriteria.ESBGCShift
                    str = str & "," & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.AccountingDate")) & "+' '+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskCode") & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskModelCode") & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.UserCode") & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.PositionNumber"))
                Case ESaleBookGrpCriteria.ESBGCUser
                    str = str & ", CS.UserCode"
                Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                    str = str & ", CS.CashDeskModelCode"
                Case ESaleBookGrpCriteria.ESBGCCashdesk
                    str = str & ", CS.CashDeskCode"
                Case ESaleBookGrpCriteria.ESBGCContractCustomer
                    str = str & ", P.ContractCustomerCode"
                Case ESaleBookGrpCriteria.ESBGCVoucher
                    str = str & ", P.Voucher"
                Case ESaleBookGrpCriteria.ESBGCOperationDate
                    str = str & "," & GB.SQLConverter.GFormatDate(GA.BaseType, "P.OperationDate", DATEFORM)
                Case ESaleBookGrpCriteria.ESBGCExternalRef
                    str = str & ", P.ExternalRef"
            End Select
        End If

        If nbGrp >= 3 Then
            Select Case grp3
                Case ESaleBookGrpCriteria.ESBGCShift
                    str = str & "," & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.AccountingDate")) & "+' '+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskCode") & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskModelCode") & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.UserCode") & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.PositionNumber"))
                Case ESaleBookGrpCriteria.ESBGCUser
                    str = str & ", CS.UserCode"
                Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                    str = str & ", CS.CashDeskModelCode"
                Case ESaleBookGrpCriteria.ESBGCCashdesk
                    str = str & ", CS.CashDeskCode"
                Case ESaleBookGrpCriteria.ESBGCContractCustomer
                    str = str & ", P.ContractCustomerCode"
                Case ESaleBookGrpCriteria.ESBGCVoucher
                    str = str & ", P.Voucher"
                Case ESaleBookGrpCriteria.ESBGCOperationDate
                    str = str & "," & GB.SQLConverter.GFormatDate(GA.BaseType, "P.OperationDate", DATEFORM)
                Case ESaleBookGrpCriteria.ESBGCExternalRef
                    str = str & ", P.ExternalRef"
            End Select
        End If

        ' The main query runs on GA, while the lookup loaders below use GD. A failed query ends
        ' Make after the old rows were cleared and before any new one is added.
        Res = GA.ExecuteQueryWithResultNoNbr(str, myResult)
        If Not Res Then Return Res

        ' Payment types must load before the row loop, because every row is matched against Ps.
        ' Currencies feed the foreign amount columns and the currency grouping label.
        Res = MakePaymentType()
        If Not Res Then Return Res
        Res = MakeCurrencies()

        'compute 3 columns 
        Res = MakeColLabel(Col2, Company, grp1)
        ' Label lists for the second and third criteria are built only when those criteria are
        ' active and the previous step succeeded.
        If nbGrp >= 2 AndAlso Res Then Res = MakeColLabel(Col4, Company, grp2)
        If nbGrp >= 3 AndAlso Res Then Res = MakeColLabel(Col6, Company, grp3)

        If Res Then
            ' Runs until the result set ends or the first failure. MoveNext is skipped on failure,
            ' so the loop then exits with Res False.
            Do While Not myResult.EOF And Res
                r = New GRListPayment

                ' The payment type code is trimmed before the lookup. A code missing from Ps
                ' records error 40 of message group 8 and ends the loop.
                P = Ps.FindItem(TrimObj(myResult.rdoColumns("PaymentTypeCode").Value))
                Res = CObj(P) IsNot Nothing
                If Not Res Then GRI.Error_Renamed.Init(MMessage, 8, 40, GBasic.GDeclaration.EErrorLevel.ELError, "GReportListPayment", "Make", TrimObj(myResult.rdoColumns("PaymentTypeCode").Value), "", 0, "")
                If Res Then
                    ' With a calendar, the row's accounting date selects the period placed in p1.
                    ' Rows for which FindSalePeriod returns False are not written, but the cursor
                    ' still moves on. Without a calendar, p1 keeps the values of a new GPeriod.
                    If CalendarCode IsNot Nothing Then
                        vD.Value = myResult.rdoColumns("AccountingDate").Value
                        PInPeriod = FindSalePeriod(vD, p1)
                    End If
                    If PInPeriod Then

                        r.PeriodStartDate.Value = p1.StartDate.Value
                        r.PeriodEndDate.Value = p1.EndDate.Value
                        r.PeriodLabel.Value = p1.PeriodType_Code.Value

                        r.Label.Value = P.Label.Value
                        r.OrderPaymentType = P.DisplayOrder
                        r.PaymentTypeCode.SQLToVB(myResult.rdoColumns("PaymentTypeCode").Value)
                        r.NbOperation = myResult.rdoColumns("NbOperation").Value
                        r.Amount.Value = myResult.rdoColumns("Amount").Value
                        r.Difference.Value = myResult.rdoColumns("Difference").Value
                        If Detail Then r.OperationDate.Value = myResult.rdoColumns("OperationDate").Value
                        ' Foreign amount, code and format are filled only for currencies other
                        ' than the main and euro currency that are also found in Currencies. A row
                        ' in the main currency leaves CurrencyAmount unset.
                        If TrimObj(myResult.rdoColumns("currencyCode").Value) <> GD.MainCurrency.Code.Value And TrimObj(myResult.rdoColumns("currencyCode").Value) <> GD.EuroCurrency.Code.Value Then
                            colCurrency = Currencies.FindItem(TrimObj(myResult.rdoColumns("currencyCode").Value))
                            If CObj(colCurrency) IsNot Nothing Then
                                r.CurrencyFormat.Value = colCurrency.CFormat.Value
                                r.CurrencyCodeAlpha.Value = colCurrency.CodeAlpha.Value
                                r.CurrencyAmount.Value = myResult.rdoColumns("CurrencyAmount").Value
                            End If
                        End If
                        ' When a second currency is configured, the summed amount is converted
                        ' into it. NbOpe serves as the output variable, and euroAmount is set only
                        ' when the conversion succeeds.
                        If CObj(GD.SecondCurrency) IsNot Nothing Then
                            Res = GD.MainCurrency.Convert(r.Amount.Value, GD.SecondCurrency, NbOpe)
                            If Res Then r.euroAmount.Value = NbOpe
                        End If
                        ' Without DetailGroup the six group columns are left untouched.
                        If DetailGroup Then

                            'Columns 2, 4 and 6
                            FillData(grp1, P, myResult, Col2, r.Col1, r.Col2)
                            ' Inactive levels get an empty code and label, so the report sees
                            ' blanks there.
                            If nbGrp >= 2 Then
                                FillData(grp2, P, myResult, Col4, r.Col3, r.Col4)
                            Else
                                r.Col3.Value = String.Empty
                                r.Col4.Value = String.Empty
                            End If
                            If nbGrp >= 3 Then
                                FillData(grp3, P, myResult, Col6, r.Col5, r.Col6)
                            Else
                                r.Col5.Value = String.Empty
                                r.Col6.Value = String.Empty
                            End If
                        End If

                        ' AddNew stores the row, and its result replaces Res, so a failed insert
                        ' ends the loop.
                        Res = r.AddNew(True)
                        If Res Then
                            GrpNumber += 1
                            ' The status bar refreshes every 50 inserted rows (50, 100, 150 ...)
                            ' and shows the running count.
                            If GrpNumber Mod 50 = 0 Then StatusBar.State(1, MMessage.FindMessage(0, 1) & " (" & CStr(GrpNumber) & ")")
                        End If
                    End If

                    If Res Then myResult.MoveNext()
                End If

            Loop
        End If

        Return Res

    End Function

    ''' <summary>
    ''' Fills one code and label pair for a grouping level from the current result row. The first
    ''' Select sets the code and, for most criteria, a lookup key. The second Select sets the label
    ''' from the date, the payment type, Currencies, or FindLabel on LabelList with that key.
    ''' Changes reach the row through the objects r.Col1 to r.Col6 passed in.
    ''' </summary>
    Private Sub FillData(ByVal grp As ESaleBookGrpCriteria, ByVal PaymentType As GPaymentType, ByVal myResult As GMDBResultSet, ByVal LabelList As GCollectionGBString, ByRef colCode As GBString, ByRef colLabel As GBString)
        Dim curKey As New GBString
        Select Case grp
            Case ESaleBookGrpCriteria.ESBGCOperationDate
                Dim dt As New GBDate(myResult.rdoColumns("OperationDateGrp").Value)
                ' Date levels take the DateFormatStringRevDB form as code and the display string
                ' as label; the second Select leaves that label alone.
                colCode.Value = dt.DateFormatStringRevDB
                colLabel.Value = dt.DateFormatString
            Case ESaleBookGrpCriteria.ESBGCDate
                Dim dt As New GBDate(myResult.rdoColumns("AccountingDate").Value)
                colCode.Value = dt.DateFormatStringRevDB
                colLabel.Value = dt.DateFormatString
            Case ESaleBookGrpCriteria.ESBGCShift
                colCode.SQLToVB(myResult.rdoColumns("Shift").Value)
                ' Shift and voucher get an empty lookup key, unlike the company-qualified keys
                ' below.
                curKey.Value = String.Empty
            Case ESaleBookGrpCriteria.ESBGCUser
                colCode.SQLToVB(myResult.rdoColumns("UserCode").Value)
                ' The key is company plus code: company "C1" and user "U7" give "C1-U7", so one
                ' code in two companies can map to different labels.
                curKey.Value = TrimObj(myResult.rdoColumns("CompanyCode").Value) & "-" & colCode.Value
            Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                colCode.SQLToVB(myResult.rdoColumns("CashDeskModelCode").Value)
                curKey.Value = TrimObj(myResult.rdoColumns("CompanyCode").Value) & "-" & colCode.Value
            Case ESaleBookGrpCriteria.ESBGCCashdesk
                colCode.SQLToVB(myResult.rdoColumns("CashDeskCode").Value)
                curKey.Value = TrimObj(myResult.rdoColumns("CompanyCode").Value) & "-" & colCode.Value
            Case ESaleBookGrpCriteria.ESBGCContractCustomer
                colCode.SQLToVB(myResult.rdoColumns("ContractCustomerCode").Value)
                curKey.Value = TrimObj(myResult.rdoColumns("CompanyCode").Value) & "-" & colCode.Value
            Case ESaleBookGrpCriteria.ESBGCVoucher
                colCode.SQLToVB(myResult.rdoColumns("Voucher").Value)
                curKey.Value = String.Empty
            Case ESaleBookGrpCriteria.ESBGCPaymentType
                ' The code starts with the display order padded to two digits. Order 3 with code
                ' "CB" gives "03CB", and order 12 gives "12CB". Right keeps only the last two
                ' digits, so order 123 gives "23CB".
                colCode.Value = Right("0" & CStr(PaymentType.DisplayOrder), 2) & PaymentType.Code.Value
            Case ESaleBookGrpCriteria.ESBGCCurrency
                colCode.SQLToVB(myResult.rdoColumns("CurrencyCode").Value)
            Case ESaleBookGrpCriteria.ESBGCExternalRef
                colCode.SQLToVB(myResult.rdoColumns("ExternalRef").Value)
                ' External references use the bare reference as key, without the company.
                curKey.Value = colCode.Value
        End Select
        Select Case grp
            Case ESaleBookGrpCriteria.ESBGCDate, ESaleBookGrpCriteria.ESBGCOperationDate
            Case ESaleBookGrpCriteria.ESBGCPaymentType
                colLabel.Value = PaymentType.Label.Value
            Case ESaleBookGrpCriteria.ESBGCCurrency
                ' The currency label comes from Currencies. If the code is not found, the label
                ' keeps its previous value.
                Dim curCurrency As GCurrency = Currencies.FindItem(TrimObj(myResult.rdoColumns("currencyCode").Value))
                If CObj(curCurrency) IsNot Nothing Then colLabel.Value = curCurrency.Label.Value
            Case Else
                ' Shift, user, cash desk model, cash desk, contract customer, voucher and external
                ' reference take their label from the level's list, using the key built above.
                colLabel.Value = FindLabel(LabelList, curKey.Value)
        End Select
    End Sub
    ''' <summary>
    ''' Edit the header of the report
    ''' </summary>
    ''' <param name="Company" type="GCompany">
    '''    <para>
    '''       Group header
    '''    </para>
    ''' </param>
    ''' <param name="DateDeb" type="DATETIME">
    '''    <para>
    '''       First date
    '''    </para>
    ''' </param>
    ''' <param name="DateEnd" type="DATETIME">
    '''    <para>
    '''       Second date
    '''    </para>
    ''' </param>
    Public Sub Header(ByRef Company As GCompany, ByRef shifts As GCollectionGCriteria, ByRef Users As GCollectionGCriteria, ByRef CDMs As GCollectionGCriteria, ByRef CDs As GCollectionGCriteria, ByRef Payments As GCollectionGCriteria, ByRef CCs As GCollectionGCriteria, ByRef OperationTypes As GCollectionGCriteria, ByVal ExternalRefs As GCollectionGCriteria, _
        ByRef DateDeb As GBDate, ByRef DateEnd As GBDate, ByRef CalendarCode As GBString)

        ' Resets GRI.CR, then fills formula slots 0 to 3 and the filter captions. It therefore
        ' runs before Edit, which writes slot 6 and up and then starts output. With a calendar,
        ' slot 2 shows the calendar code and slot 3 is not set.
        GRI.CR.Reset()

        With GRI.CR
            ' The top line combines a caption, the current time and the active season label.
            .FFormulas(0) = "FRHNow='" & GB.VBtoCR(MMessage.FindMessage(1, 0)) & " " & Now & " - " & GB.VBtoCR(GB.ActiveSeasonLabel) & "'"
            GRI.CR.FFormulas(1) = "FRHEditComp='" & Company.Name.VBtoCR & " (" & Company.Code.VBtoCR & ")'"
            If CalendarCode Is Nothing Then
                GRI.CR.FFormulas(2) = "FRHBeginDate='" & GB.Tabul(MMessage.FindMessage(8, 6), TABU) & ": " & DateDeb.DateFormatString & "'"
                GRI.CR.FFormulas(3) = "FRHEndDate='" & GB.Tabul(MMessage.FindMessage(8, 7), TABU) & ": " & DateEnd.DateFormatString & "'"
            Else
                GRI.CR.FFormulas(2) = "FRHBeginDate='" & GB.Tabul(MMessage.FindMessage(8, 37), TABU) & ": " & CalendarCode.Value & "'"
            End If

            ' Filter lines are rebuilt for each report: ClearReportFilter first, then one
            ' MakeReportFilter per criteria collection, each with its own caption.
            ClearReportFilter()
            MakeReportFilter(GB.Tabul(MMessage.FindMessage(8, 47), TABU) & ": ", shifts, False)
            MakeReportFilter(GB.Tabul(MMessage.FindMessage(8, 10), TABU) & ": ", Users, False)
            MakeReportFilter(GB.Tabul(MMessage.FindMessage(8, 12), TABU) & ": ", CDMs, False)
            MakeReportFilter(GB.Tabul(MMessage.FindMessage(8, 11), TABU) & ": ", CDs, False)
            MakeReportFilter(GB.Tabul(MMessage.FindMessage(8, 8), TABU) & ": ", Payments, False)
            MakeReportFilter(GB.Tabul(MMessage.FindMessage(8, 26), TABU) & ": ", CCs, False)
            MakeReportFilter(GB.Tabul(MMessage.FindMessage(8, 34), TABU) & ": ", OperationTypes, False)
            MakeReportFilter(GB.Tabul(MMessage.FindMessage(8, 48), TABU) & ": ", ExternalRefs, False)
        End With

    End Sub

    ''' <summary>
    ''' Edit the report
    ''' </summary>
    ''' <param name="grp1" type="ESaleBookGrpCriteria">
    '''    <para>
    '''       First group
    '''    </para>
    ''' </param>
    ''' <param name="grp2" type="ESaleBookGrpCriteria">
    '''    <para>
    '''       Second group
    '''    </para>
    ''' </param>
    Public Sub Edit(ByRef destination As Short, ByRef grp1 As ESaleBookGrpCriteria, ByRef grp2 As ESaleBookGrpCriteria, ByRef grp3 As ESaleBookGrpCriteria, ByRef Detail As Boolean, ByRef DetailGroup As Boolean, ByRef RTitle As GBString, ByRef CalendarCode As GBString, ByRef Graph As EGraphicType)

        ' Sets the title, captions, currency and grouping flags on GRI.CR, reads the report file
        ' name from the configuration and starts output. Formula slots are k plus 0 to 28 with k =
        ' 6, that is 6 to 34, above Header's slots 0 to 3.
        Dim Repfile As String = String.Empty, k As Short, Res As Boolean, euroRate As New GBDouble
        Dim NbGrp As Integer
        NbGrp = GiveNbGrp(grp1, grp2, grp3)
        Res = True
        ' An explicit RTitle wins. Otherwise the title is built from grouping messages when
        ' DetailGroup is set, or is message 38 when it is not.
        If RTitle.Value = String.Empty Then
            If DetailGroup Then
                ' The first level picks the base title, and levels 2 and 3 each append a suffix
                ' message. For example, user then cash desk gives message 15 followed by message
                ' 23.
                Select Case grp1
                    Case ESaleBookGrpCriteria.ESBGCDate
                        GRI.CR.ReportTitle = MMessage.FindMessage(8, 0)
                    Case ESaleBookGrpCriteria.ESBGCShift
                        GRI.CR.ReportTitle = MMessage.FindMessage(8, 45)
                    Case ESaleBookGrpCriteria.ESBGCUser
                        GRI.CR.ReportTitle = MMessage.FindMessage(8, 15)
                    Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                        GRI.CR.ReportTitle = MMessage.FindMessage(8, 16)
                    Case ESaleBookGrpCriteria.ESBGCCashdesk
                        GRI.CR.ReportTitle = MMessage.FindMessage(8, 19)
                    Case ESaleBookGrpCriteria.ESBGCContractCustomer
                        GRI.CR.ReportTitle = MMessage.FindMessage(8, 27)
                    Case ESaleBookGrpCriteria.ESBGCVoucher
                        GRI.CR.ReportTitle = MMessage.FindMessage(8, 29)
                    Case ESaleBookGrpCriteria.ESBGCPaymentType
                        GRI.CR.ReportTitle = MMessage.FindMessage(8, 31)
                    Case ESaleBookGrpCriteria.ESBGCCurrency
                        GRI.CR.ReportTitle = MMessage.FindMessage(8, 41)
                    Case ESaleBookGrpCriteria.ESBGCOperationDate
                        GRI.CR.ReportTitle = MMessage.FindMessage(8, 43)
                    Case ESaleBookGrpCriteria.ESBGCExternalRef
                        GRI.CR.ReportTitle = MMessage.FindMessage(8, 49)
                End Select
                If NbGrp >= 2 Then
                    Select Case grp2
                        Case ESaleBookGrpCriteria.ESBGCDate
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(8, 20)
                        Case ESaleBookGrpCriteria.ESBGCShift
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(8, 46)
                        Case ESaleBookGrpCriteria.ESBGCUser
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(8, 21)
                        Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(8, 22)
                        Case ESaleBookGrpCriteria.ESBGCCashdesk
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(8, 23)
                        Case ESaleBookGrpCriteria.ESBGCContractCustomer
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(8, 28)
                        Case ESaleBookGrpCriteria.ESBGCVoucher
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(8, 30)
                        Case ESaleBookGrpCriteria.ESBGCPaymentType
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(8, 32)
                        Case ESaleBookGrpCriteria.ESBGCCurrency
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(8, 42)
                        Case ESaleBookGrpCriteria.ESBGCOperationDate
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(8, 44)
                        Case ESaleBookGrpCriteria.ESBGCExternalRef
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(8, 50)
                    End Select
                End If

                ' The third level's suffix is left out of the title when a graph is requested.
                If NbGrp >= 3 And Graph = EGraphicType.EGTNone Then
                    Select Case grp3
                        Case ESaleBookGrpCriteria.ESBGCDate
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(8, 20)
                        Case ESaleBookGrpCriteria.ESBGCShift
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(8, 46)
                        Case ESaleBookGrpCriteria.ESBGCUser
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(8, 21)
                        Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(8, 22)
                        Case ESaleBookGrpCriteria.ESBGCCashdesk
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(8, 23)
                        Case ESaleBookGrpCriteria.ESBGCContractCustomer
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(8, 28)
                        Case ESaleBookGrpCriteria.ESBGCVoucher
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(8, 30)
                        Case ESaleBookGrpCriteria.ESBGCPaymentType
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(8, 32)
                        Case ESaleBookGrpCriteria.ESBGCCurrency
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(8, 42)
                        Case ESaleBookGrpCriteria.ESBGCOperationDate
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(8, 44)
                        Case ESaleBookGrpCriteria.ESBGCExternalRef
                            GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(8, 50)
                    End Select
                End If

                ' Detail appends message 25 to whatever title was built.
                If Detail Then GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(8, 25)
            Else
                GRI.CR.ReportTitle = MMessage.FindMessage(8, 38)
            End If
        Else
            GRI.CR.ReportTitle = RTitle.Value
        End If
        ' The window title follows the final report title.
        GRI.CR.WindowTitle = GRI.CR.ReportTitle

        'Set Formulas labels
        k = 6
        '"Number of operations"
        GRI.CR.FFormulas(k + 0) = "FGH1NbOperation='" & GB.VBtoCR(MMessage.FindMessage(8, 1)) & "'"
        'Amount
        GRI.CR.FFormulas(k + 1) = "FGH1Amount='" & GB.VBtoCR(MMessage.FindMessage(8, 2)) & "'"
        '"Payment"
        GRI.CR.FFormulas(k + 2) = "FGH1Payment='" & GB.VBtoCR(MMessage.FindMessage(8, 18)) & "'"
        'Amount Currency
        GRI.CR.FFormulas(k + 3) = "FGH1AmountCurrency='" & GB.VBtoCR(MMessage.FindMessage(8, 17)) & "'"
        'Difference
        GRI.CR.FFormulas(k + 4) = "FGH1Difference='" & GB.VBtoCR(MMessage.FindMessage(8, 35)) & "'"
        'Total in report footer
        GRI.CR.FFormulas(k + 5) = "FGF1Total='" & GB.VBtoCR(MMessage.FindMessage(8, 3)) & "'"
        'General
        GRI.CR.FFormulas(k + 6) = "FRFGeneral='" & GB.VBtoCR(MMessage.FindMessage(8, 4)) & "'"
        'Currency Code Alpha

        Dim code As String = GD.MainCurrency.CodeAlpha.VBtoCR
        ' With WithBlank a space separates code and amount: it goes after the code when the symbol
        ' comes first and before it otherwise. Code "ABC" becomes "ABC " or " ABC".
        If GD.MainCurrency.WithBlank.Value Then
            If GD.MainCurrency.SymbolFirst.Value Then
                code &= " "
            Else
                code = " " & code
            End If
        End If
        GRI.CR.FFormulas(k + 7) = "FCodeAlpha='" & code & "'"
        'number format
        GRI.CR.FFormulas(k + 8) = "FFormat='" & GD.MainCurrency.CFormat.VBtoCR & "'"
        'second currency code alpha
        If GD.SecondCurrency IsNot Nothing Then
            ' Second currency slots 15 to 17 are set only when a conversion rate into that
            ' currency is found. The rate is sent rounded to 8 decimals.
            Res = GD.MainCurrency.FindConvertRateIn(GD.SecondCurrency, euroRate)
            If Res Then
                GRI.CR.FFormulas(k + 9) = "FSecondCodeAlpha=' " & GD.SecondCurrency.CodeAlpha.VBtoCR & "'"
                ' second number format
                GRI.CR.FFormulas(k + 10) = "FSecondFormat='" & GD.SecondCurrency.CFormat.VBtoCR & "'"
                'currency rate
                GRI.CR.FFormulas(k + 11) = "FSecondRate='" & GB.RoundDouble(euroRate.Value, 8) & "'"
            End If
        End If

        ' Date flags tell the report whether each level holds a date, either an accounting date or
        ' an operation date.
        GRI.CR.FFormulas(k + 12) = IIf(IsDateField(grp1), "FIsDate1='1'", "FIsDate1='0'")
        GRI.CR.FFormulas(k + 13) = IIf(IsDateField(grp2), "FIsDate2='1'", "FIsDate2='0'")
        GRI.CR.FFormulas(k + 14) = IIf(IsDateField(grp3), "FIsDate3='1'", "FIsDate3='0'")
        'Nb grp
        GRI.CR.FFormulas(k + 15) = "FNbGrp='" & Trim(Str(NbGrp)) & "'"
        'Simple
        If NbGrp = 1 And grp1 = ESaleBookGrpCriteria.ESBGCPaymentType And Not Detail Then
            ' The simple layout is used only for a single level grouped by payment type without
            ' detail.
            GRI.CR.FFormulas(k + 16) = "FSimple='1'"
        Else
            GRI.CR.FFormulas(k + 16) = "FSimple='0'"
        End If
        GRI.CR.FFormulas(k + 17) = IIf(grp1 = ESaleBookGrpCriteria.ESBGCPaymentType, "FPaymentType1='1'", "FPaymentType1='0'")
        GRI.CR.FFormulas(k + 18) = IIf(grp2 = ESaleBookGrpCriteria.ESBGCPaymentType, "FPaymentType2='1'", "FPaymentType2='0'")
        GRI.CR.FFormulas(k + 19) = IIf(grp3 = ESaleBookGrpCriteria.ESBGCPaymentType, "FPaymentType3='1'", "FPaymentType3='0'")
        ' Currency flags carry forward: once a level groups by currency, the flag of every deeper
        ' level is also '1'. Currency on grp1 sets FCurrency1, FCurrency2 and FCurrency3.
        GRI.CR.FFormulas(k + 20) = IIf(grp1 = ESaleBookGrpCriteria.ESBGCCurrency, "FCurrency1='1'", "FCurrency1='0'")
        GRI.CR.FFormulas(k + 21) = IIf(grp2 = ESaleBookGrpCriteria.ESBGCCurrency Or grp1 = ESaleBookGrpCriteria.ESBGCCurrency, "FCurrency2='1'", "FCurrency2='0'")
        GRI.CR.FFormulas(k + 22) = IIf(grp3 = ESaleBookGrpCriteria.ESBGCCurrency Or grp2 = ESaleBookGrpCriteria.ESBGCCurrency Or grp1 = ESaleBookGrpCriteria.ESBGCCurrency, "FCurrency3='1'", "FCurrency3='0'")
        'Operation Date
        GRI.CR.FFormulas(k + 23) = "FGH1OperationDate='" & GB.VBtoCR(MMessage.FindMessage(8, 33)) & "'"
        'Total turn over
        GRI.CR.FFormulas(k + 24) = "FRFTotalTurnOver='" & GB.VBtoCR(MMessage.FindMessage(8, 36)) & "'"
        'Detail
        If Detail Then
            ' The PDetail parameter follows the same Detail flag that makes Make group by
            ' operation date.
            GRI.CR.ParameterFields(0) = "PDetail;1;TRUE"
        Else
            GRI.CR.ParameterFields(0) = "PDetail;0;TRUE"
        End If
        'Calendar code
        If CalendarCode IsNot Nothing Then
            GRI.CR.FFormulas(k + 25) = "FCalendarCode='" & CalendarCode.Value & "'"
        Else
            GRI.CR.FFormulas(k + 25) = "FCalendarCode=''"
        End If
        ' The DetailGroup flag is sent as '1' or '0'.
        GRI.CR.FFormulas(k + 26) = "FDetailGroup='" & IIf(DetailGroup, 1, 0) & "'"

        ' The report file name comes from key ReportEuro in section ReportListPayment. If reading
        ' it fails, Edit returns here, before the graph, file name, destination and Action are
        ' set.
        Res = Config.ReadString("ReportListPayment", "ReportEuro", String.Empty, Repfile, False)
        If Not Res Then Exit Sub

        ' Any nonzero Graph turns the graph on: bars or a pie in the report header, the report
        ' footer section format is set, and the graph caption is message 39.
        If CInt(Graph) Then
            Select Case Graph
                Case EGraphicType.EGTBars
                    GRI.CR.GraphType(0) = "REPORTHDR.0.4;0;SIDEBYSIDE"
                Case EGraphicType.EGTPie
                    GRI.CR.GraphType(0) = "REPORTHDR.0.4;0;PIE"
            End Select
            GRI.CR.SectionFormat(0) = "REPORTFTR.0.0;F;;;;;;;;"
            GRI.CR.FFormulas(k + 27) = "FGraph='TRUE'"
            GRI.CR.GraphText(0) = "REPORTHDR.0.4;0;;;;;;;" & MMessage.FindMessage(8, 39) & ";"
        Else
            GRI.CR.FFormulas(k + 27) = "FGraph='FALSE'"
        End If

        'Placement from the symbol: before or after
        GRI.CR.FFormulas(k + 28) = "FSymbolPlace='" & IIf(GD.MainCurrency.SymbolFirst.Value, "Before", "After") & "'"

        ' The file name is taken relative to GB.G7Path. InitCR runs after all settings above and
        ' before Action = 1.
        GRI.CR.ReportFileName = GB.G7Path & "\" & Repfile
        GRI.CR.Destination = destination
        GRI.CR.WindowState = FormWindowState.Maximized

        GRI.InitCR()
        GRI.CR.Action = 1

    End Sub

    ''' <summary>
    ''' True for both accounting date and operation date grouping. Edit uses it for the three
    ''' FIsDate flags.
    ''' </summary>
    Private Function IsDateField(ByVal grp As ESaleBookGrpCriteria) As Boolean
        Select Case grp
            Case ESaleBookGrpCriteria.ESBGCDate, ESaleBookGrpCriteria.ESBGCOperationDate
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Load the currencies
    ''' </summary>
    Private Function MakeCurrencies() As Boolean
        ' Replaces Currencies with every row of TCurrency, keyed by the trimmed code, because Make
        ' and FillData look it up with trimmed currency codes. It returns only the query result,
        ' so an empty table still returns True.
        Dim myResult As GMDBResultSet = Nothing
        Dim r As GCurrency
        Dim str As String
        Dim res As Boolean

        Currencies = New GCollectionGCurrency

        str = "SELECT Code, Label, CodeAlpha, Format"
        str = str & " FROM TCurrency"

        res = GD.ExecuteQueryWithResultNoNbr(str, myResult)

        If res Then
            Do While Not myResult.EOF
                r = New GCurrency
                r.Code.Value = CStr(myResult.rdoColumns("Code").Value)
                r.Label.SQLToVB(myResult.rdoColumns("Label"))
                r.CodeAlpha.Value = Trim(CStr(myResult.rdoColumns("CodeAlpha").Value))
                r.CFormat.Value = Trim(CStr(myResult.rdoColumns("Format").Value))

                Currencies.Add(r, Trim(CStr(myResult.rdoColumns("Code").Value)), Nothing, Nothing)
                myResult.MoveNext()
            Loop
        End If

        Return res

    End Function

    ''' <summary>
    ''' Load the payment types
    ''' </summary>
    Private Function MakePaymentType() As Boolean
        ' Replaces Ps with every row of PaymentType, keyed by the code after SQLToVB, with label
        ' and DisplayOrder. Make copies DisplayOrder into each row, and FillData uses it for the
        ' two-digit code prefix. It returns only the query result.
        Dim myResult As GMDBResultSet = Nothing
        Dim r As GPaymentType
        Dim str As String
        Dim Res As Boolean

        Ps = New GCollectionGPaymentType

        str = "SELECT Code, Label, DisplayOrder"
        str = str & " FROM PaymentType"

        Res = GD.ExecuteQueryWithResultNoNbr(str, myResult)

        If Res Then
            Do While Not myResult.EOF
                r = New GPaymentType
                r.Label.SQLToVB(myResult.rdoColumns("Label").Value)
                r.Code.SQLToVB(myResult.rdoColumns("Code").Value)
                r.DisplayOrder = myResult.rdoColumns("DisplayOrder").Value
                Ps.Add(r, r.Code.Value, Nothing, Nothing)
                myResult.MoveNext()
            Loop
        End If

        Return Res

    End Function

    ''' <summary>
    ''' Runs Make once per entry of grps, with that entry as the first criterion and the next two
    ''' entries, wrapping to the first, as second and third. With three entries the triples are
    ''' 1-2-3, 2-3-1 and 3-1-2. Only triples for which GRI.IsStatGroupDisconnected returns True are
    ''' run, and the result is False if any run fails.
    ''' </summary>
    Public Function Test(ByVal CompanyCode As GBString, ByVal StartDate As GBDate, ByVal EndDate As GBDate, ByVal grps As GCollectionGMessage, ByVal BLog As GLogFile, ByVal StatusBar As GStatusBar) As Boolean

        Dim Rep As New GReportSaleBook
        Dim Res As Boolean = True
        Dim i, j, k As Integer, nbcol As Integer

        nbcol = grps.Count

        For i = 1 To nbcol
            ' With one entry, j and k both become 1, so one criterion fills all three levels. With
            ' two entries the triples are 1-2-1 and 2-1-2.
            j = IIf(i >= grps.Count, 1, i + 1)
            k = IIf(j >= grps.Count, 1, j + 1)
            If GRI.IsStatGroupDisconnected(CompanyCode, CType(grps(i).Code, ESaleBookGrpCriteria), CType(grps(j).Code, ESaleBookGrpCriteria), CType(grps(k).Code, ESaleBookGrpCriteria), Nothing) Then
                ' BasicTest is called before And Res is applied, so every triple still runs after
                ' an earlier failure.
                Res = BasicTest(StatusBar, BLog, CompanyCode, StartDate, EndDate, CType(grps(i).Code, ESaleBookGrpCriteria), CType(grps(j).Code, ESaleBookGrpCriteria), CType(grps(k).Code, ESaleBookGrpCriteria)) And Res
            End If
        Next

        Return Res

    End Function

    ''' <summary>
    ''' Logs a separator, the date range and the criteria triple, then runs Make with empty criteria
    ''' collections, no calendar, and both Detail and DetailGroup set. The same empty collection
    ''' object is passed for six criteria, and fresh ones for operation types and external
    ''' references.
    ''' </summary>
    Private Function BasicTest(ByVal StatusBar As GStatusBar, ByVal BLog As GLogFile, ByVal CompanyCode As GBString, ByVal StartDate As GBDate, ByVal EndDate As GBDate, ByVal grp1 As ESaleBookGrpCriteria, ByVal grp2 As ESaleBookGrpCriteria, ByVal grp3 As ESaleBookGrpCriteria) As Boolean

        Dim all As New GCollectionGCriteria, Res As Boolean

        'Init log
        BLog.Log("================================================", False, True)
        BLog.Log("Bordereau des règlements [" & StartDate.DateFormatString & "]-[" & EndDate.DateFormatString & "]", True, True)
        BLog.Log(grp1.ToString & ", " & grp2.ToString & ", " & grp3.ToString, False, True)

        'Make
        Res = Make(CompanyCode, all, all, all, all, all, all, New GCollectionGCriteria, New GCollectionGCriteria, StartDate, EndDate, Nothing, grp1, grp2, grp3, True, True, StatusBar)
        ' Make's outcome is written to the log as True or False and also returned to Test.
        BLog.Log("Fin de traitement: " & CStr(Res), True, True)

        Return Res

    End Function

#End Region

End Class
