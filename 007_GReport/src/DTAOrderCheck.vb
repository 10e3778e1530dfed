' Lists integrated orders in a company and date range whose totals do not reconcile, and sets up
' the report that shows them. Make first clears the stored report rows. It then keeps each order
' whose accounting sales sum differs from its DTA total. Of those, it keeps each order whose CRM
' sum plus accounting sum still differs, and stores every survivor. DTAOrderChecker carries one
' order's three amounts through these steps. Header calls Reset on the report engine, so it has to
' run before Edit, which fills the remaining formula slots and starts the report.
Imports GBasic
Imports GDta
Imports GUI.GReportViewer
Imports GData
Imports GTempo
Imports System.Collections.Generic

Public Class GReportDTAOrder

    Private Enum ELabel
        ELTitle
        ELGeneral
        ELDate
        ELConfirmationNumber
        ELDTAAmount
        ELAccountAmount
        ELCRMAmount
        ELAmount
    End Enum


    ''' <summary>
    ''' Widths passed to GB.Tabul to pad header labels; the end-date label uses the narrower TABUP.
    ''' </summary>
    Private Const TABU As Short = 15
    Private Const TABUP As Short = 8

    ''' <summary>
    ''' The result starts as the deletion outcome and is replaced by each insert's outcome, so it
    ''' reflects only the last insert, or the deletion when no order is kept.
    ''' </summary>
    Public Function Make(ByVal Company As GBString, ByVal DateDeb As GBDate, ByVal DateEnd As GBDate) As Boolean

        Make = GGlobal.MRDTAOrders.DeleteAllGRDTAOrders()

        GGDta.Init()
        Dim IntOrderList As List(Of IntegrationOrder) = GGDta.GetIntegratedOrder(Company, DateDeb, DateEnd)
        Dim checkerOrderList As New List(Of DTAOrderChecker)

        Dim Order As DTAOrderChecker
        For Each oneInt As IntegrationOrder In IntOrderList
            Dim amount As Decimal = 0
            ' amount receives the accounting sum even on a mismatch (0 if none), so the checker
            ' stores what the ledger actually holds.
            If Not CheckAccount(oneInt, amount) Then
                Order = New DTAOrderChecker(oneInt.AccountingDate.Value, oneInt.ConfirmationNumber.Value, oneInt.TotalAmount, amount)
                checkerOrderList.Add(Order)
            End If
        Next


        Dim resultOrderList As New List(Of DTAOrderChecker)
        For Each testOrder As DTAOrderChecker In checkerOrderList
            ' CheckCRM writes CRMAmount onto testOrder before comparing, so the copy made next
            ' carries it. Example: DTA 100 and account 60 with CRM 40 reconciles and is dropped;
            ' with CRM 30 it is kept.
            If Not CheckCRM(testOrder) Then
                Dim resOrder As New DTAOrderChecker(testOrder)
                resultOrderList.Add(resOrder)
            End If
        Next


        For Each testOrder As DTAOrderChecker In resultOrderList
            Make = GGlobal.MRDTAOrders.AddNewGRDTAOrder(testOrder)
        Next
    End Function
    ''' <summary>
    ''' Sums SaleOperation amounts whose ExternalRef matches the confirmation number; VBtoSQLEgal,
    ''' appended right after the column name, supplies the comparison. Returns True only when that
    ''' sum equals the order total, and the default False when the query fails, no rows match or the
    ''' sum differs.
    ''' </summary>
    Private Function CheckAccount(ByVal intOrder As GDta.IntegrationOrder, ByRef accountAmount As Decimal) As Boolean
        Dim rs As GMDBResultSet = Nothing
        Dim Reg As String = "SELECT SUM(Amount) AS TotalAmount " &
                            "FROM SaleOperation " &
                            "WHERE ExternalRef" & intOrder.ConfirmationNumber.VBtoSQLEgal

        Dim NbL As Integer = 0

        ' Reset first so the caller reads 0 when the query fails or the sum is NULL.
        accountAmount = 0

        If GAccount.GA.ExecuteQueryWithResult(Reg, rs, NbL) Then
            ' SUM over no matching rows yields NULL, which arrives as DBNull.
            If Not (TypeOf rs.rdoColumns("TotalAmount").Value Is DBNull) Then
                accountAmount = CDec(rs.rdoColumns("TotalAmount").Value)
                If accountAmount = intOrder.TotalAmount Then
                    Return True
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Same pattern against CurrentOrder through GGCLient.GGC. Returns True only when CRM plus
    ''' accounting equals the DTA total; CRMAmount stays unchanged when the sum is NULL or the query
    ''' fails.
    ''' </summary>
    Private Function CheckCRM(ByVal order As DTAOrderChecker) As Boolean
        Dim rs As GMDBResultSet = Nothing
        Dim Reg As String = "SELECT SUM(TotalAmount) AS Amount " &
                            "FROM CurrentOrder " &
                            "WHERE ExternalRef" & order.ConfirmationNumber.VBtoSQLEgal

        Dim NbL As Integer = 0
        Dim resul = GGCLient.GGC.ExecuteQueryWithResult(Reg, rs, NbL)

        If resul Then
            If Not (TypeOf rs.rdoColumns("Amount").Value Is DBNull) Then
                order.CRMAmount = CDec(rs.rdoColumns("Amount").Value)
                If order.CRMAmount + order.AccountAmount = order.DTAAmount Then
                    Return True
                End If
            End If
        End If
    End Function


    ''' <summary>
    ''' Fills title, column-label, currency and file settings on top of what Header set, then
    ''' initializes the engine and sets Action.
    ''' </summary>
    Public Sub Edit(ByRef destination As DestinationEnum)

        Dim resul As Boolean
        Dim Rep As String
        Dim Currency As String



        Rep = String.Empty

        GRI.CR.ReportTitle = MMessage.FindMessage(40, 0)
        GRI.CR.WindowTitle = GRI.CR.ReportTitle

        ' Slots 5 to 11 take column labels from message group 40, entries 1 to 7.
        GRI.CR.FFormulas(5) = "FRFGeneral='" & GB.VBtoCR(MMessage.FindMessage(40, 1)) & "'"
        GRI.CR.FFormulas(6) = "FGHDate='" & GB.VBtoCR(MMessage.FindMessage(40, 2)) & "'"
        GRI.CR.FFormulas(7) = "FGHConfirmationNumber='" & GB.VBtoCR(MMessage.FindMessage(40, 3)) & "'"
        GRI.CR.FFormulas(8) = "FGHDTAAmount='" & GB.VBtoCR(MMessage.FindMessage(40, 4)) & "'"
        GRI.CR.FFormulas(9) = "FGHAccountAmount='" & GB.VBtoCR(MMessage.FindMessage(40, 5)) & "'"
        GRI.CR.FFormulas(10) = "FGHCRMAmount='" & GB.VBtoCR(MMessage.FindMessage(40, 6)) & "'"
        GRI.CR.FFormulas(11) = "FGHAmount='" & GB.VBtoCR(MMessage.FindMessage(40, 7)) & "'"

        ' Example: code "EUR" with a blank and symbol first gives "EUR "; with symbol after, it
        ' gives " EUR".
        Currency = GD.MainCurrency.CodeAlpha.VBtoCR
        If GD.MainCurrency.WithBlank.Value Then
            If GD.MainCurrency.SymbolFirst.Value Then
                Currency = Currency & " "
            Else
                Currency = " " & Currency
            End If

        End If
        GRI.CR.FFormulas(12) = "FCodeAlpha='" & Currency & "'"
        GRI.CR.FFormulas(13) = "FFormat='" & GD.MainCurrency.CFormat.Value & "'"
        GRI.CR.FFormulas(14) = "FSymbolPlace='" & IIf(GD.MainCurrency.SymbolFirst.Value, "Before", "After") & "'"


        ' Rep is filled by ReadString from the DTAOrderCheck/Report setting and then joined to
        ' GB.G7Path.
        resul = Config.ReadString("DTAOrderCheck", "Report", "DesignReport\DTAOrderCheck.rpt", Rep, False)
        GRI.CR.ReportFileName = GB.G7Path & "\" & Rep
        GRI.CR.WindowState = Windows.Forms.FormWindowState.Maximized
        GRI.CR.Destination = destination

        GRI.InitCR()
        GRI.CR.Action = 1

    End Sub
    ''' <summary>
    ''' Reset clears earlier formulas, so this must run before Edit. It fills slots 0 to 4 with
    ''' print time and season, company and date range.
    ''' </summary>
    Public Sub Header(ByVal Company As GCompany, ByVal DateDeb As GBDate, ByVal DateEnd As GBDate)

        Dim ValF As String

        GRI.CR.Reset()
        GRI.CR.FFormulas(0) = "FRHNow='" & GB.VBtoCR(MMessage.FindMessage(1, 0)) & " " & Now & " - " & GB.VBtoCR(GB.ActiveSeasonLabel) & "'"
        GRI.CR.FFormulas(1) = "FRHEditComp='" & Company.Name.VBtoCR & " (" & Company.Code.VBtoCR & ")'"


        ' Each header value opens with a space and a label padded to TABU before the colon.
        GRI.CR.FFormulas(2) = "FRHCompany=' " & GB.Tabul(MMessage.FindMessage(1, 1), TABU) & ": " & Company.Name.VBtoCR & "'"
        ValF = "FRHBeginDate=' " & GB.Tabul(MMessage.FindMessage(1, 6), TABU) & ": " & DateDeb.DateFormatString & "'"
        GRI.CR.FFormulas(3) = ValF

        ValF = "FRHEndDate=' " & GB.Tabul(MMessage.FindMessage(1, 7), TABUP) & ": " & DateEnd.DateFormatString & "'"
        GRI.CR.FFormulas(4) = ValF

    End Sub


End Class
''' <summary>
''' One order's figures: DTA total, accounting sum and CRM sum. CRMAmount stays 0 until CheckCRM
''' sets it.
''' </summary>
Friend Class DTAOrderChecker
    Public AccountingDate As GBDate
    Public ConfirmationNumber As GBString
    Public DTAAmount As Decimal
    Public AccountAmount As Decimal
    Public CRMAmount As Decimal
    Public Sub New()
        AccountingDate = New GBDate
        ConfirmationNumber = New GBString
        DTAAmount = 0
        AccountAmount = 0
        CRMAmount = 0
    End Sub

    Public Sub New(ByVal accDate As Date, ByVal confirmNumber As String, ByVal DTamount As Decimal, ByVal accAmount As Decimal)

        AccountingDate = New GBDate(accDate)
        ConfirmationNumber = New GBString(confirmNumber)
        DTAAmount = DTamount
        AccountAmount = accAmount
        CRMAmount = 0
    End Sub
    ''' <summary>
    ''' Builds new GBDate and GBString objects from the source's values rather than reusing the
    ''' source's objects.
    ''' </summary>
    Public Sub New(ByVal order As DTAOrderChecker)
        AccountingDate = New GBDate(order.AccountingDate.Value)
        ConfirmationNumber = New GBString(order.ConfirmationNumber.Value)
        DTAAmount = order.DTAAmount
        AccountAmount = order.AccountAmount
        CRMAmount = order.CRMAmount
    End Sub
End Class
