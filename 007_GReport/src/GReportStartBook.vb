' Builds a start-cash report table and prints it. Make first loads the codes and start cash of
' cashiers with amount monitoring on, then the display names of the company's cashiers, keeping
' both in the class fields. It then reads the company's CashState rows in the date range, limited
' by the criteria and to those cashier codes, and writes one GRStartBook row per state. Header
' resets the report and sets formula slots 0 to 3 plus the filter text, while Edit sets slots 4 to
' 11, chooses the report file and runs it, so Header's work only reaches the report when it is
' called before Edit.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports GBasic
Imports GSafe
Public Class GReportStartBook

    ''' <summary>
    ''' Members serve as message numbers in group 24; Header passes 6 to 10 as plain numbers (6
    ''' user, 7 cash desk, 8 cash desk model, 9 begin date, 10 end date), so reordering the enum
    ''' would part them from those calls.
    ''' </summary>
    Private Enum Label
        LTitle
        LStartCashInit
        LAccDate
        LPosNumber
        LStartEuro
        LStartCash

        ELHUser
        ELHCashDesk
        ELHCashDeskModel
        ELBeginDate
        ELEndDate

        LRemark
    End Enum
    ''' <summary>
    ''' Widths handed to Tabul: TABU for the begin-date and filter labels, TABUP for the end-date
    ''' label.
    ''' </summary>
    Private Const TABU As Short = 18
	Private Const TABUP As Short = 8
	
	''' <summary>
	''' Start cash per cashier, keyed by trimmed cashier code; filled by MakeCodesAndStartCashs and
	''' read row by row in Make.
	''' </summary>
	Private StartCashs As New GBasic.GCollectionGBDouble
	''' <summary>
	''' Display name per cashier, keyed by trimmed code; filled by MakeCLabel.
	''' </summary>
	Private CLabel As New GBasic.GCollectionGBString
    ''' <summary>
    ''' Trimmed codes of cashiers with amount monitoring on; they restrict both the CashState query
    ''' and MakeCLabel, so they must be loaded before either runs.
    ''' </summary>
    Private Codes As New GBasic.GCollectionString

    ''' <summary>
    ''' Returns False as soon as clearing the table, loading the cashiers, the CashState query,
    ''' building the labels or an insert fails.
    ''' </summary>
    Public Function Make(ByRef Company As GBasic.GBString, ByRef Users As GCollectionGCriteria, ByRef CDMs As GCollectionGCriteria, ByRef CDs As GCollectionGCriteria, ByRef DateDeb As GBasic.GBDate, ByRef DateEnd As GBasic.GBDate, ByRef Detail As Boolean, ByVal StatusBar As GUI.GStatusBar) As Boolean

        Dim RQr As GMDBResultSet = Nothing
        Dim RSR As GRStartBook = New GRStartBook
        Dim Request As String
        Dim euroamount As Double
        Dim Ret As Boolean
        Dim Code As GBasic.GBString = New GBasic.GBString

        Ret = True


        StatusBar.State(1, GGlobal.MMessage.FindMessage(0, 0) & "...")

        ' The table must be cleared before the cashier data is loaded, and both must succeed
        ' before any query runs.
        Ret = Gglobal.MRStartBook.DeleteAllGRStartBook(True)
        If Ret Then Ret = MakeCodesAndStartCashs()
        If Not Ret Then Return Ret

        Request = "SELECT UserCode, CashDeskCode, CashDeskModelCode, PositionNumber"
        Request = Request & ", StartCash, StartCashRemark ,AccountingDate as AccDate"
        Request = Request & " FROM CashState"
        Request = Request & " WHERE CompanyCode " & Company.VBtoSQLEgal()

        ' Both date bounds are inclusive and are written in the accounting database's SQL form.
        Request = Request & " AND AccountingDate >= " & DateDeb.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)

        Request = Request & " AND AccountingDate <= " & DateEnd.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
        ' The criteria collections add their restrictions through MakeLimit for cash desk, cash
        ' desk model and user, in that order.
        Request = Request & GGlobal.MakeLimit(CDs, "CashDeskCode")
        Request = Request & GGlobal.MakeLimit(CDMs, "CashDeskModelCode")
        Request = Request & GGlobal.MakeLimit(Users, "UserCode")

        ' Users are further limited to monitored cashiers: two codes give an IN list of two
        ' values, each passed through TranslateLikeCriteria and joined by a comma; with no
        ' monitored cashier the condition UserCode = '' is added instead.
        If Codes.Count > 0 Then
            Request = Request & " AND " & "UserCode IN("
            Dim i As Short = 1
            Dim crit As String
            Dim ajout As GBasic.GBString = New GBasic.GBString
            For Each crit In Codes
                If i > 1 Then Request = Request & ","
                ajout.Value = crit
                Request = Request & ajout.TranslateLikeCriteria()
                i = i + 1
            Next
            Request = Request & ") "
        Else
            Request = Request & " AND UserCode = '' "
        End If
        Request = Request & " ORDER BY AccountingDate,UserCode"

        Ret = GAccountGAGlobal_definst.GA.ExecuteQueryWithResultNoNbr(Request, RQr)

        If Not Ret Then Return Ret

        Dim Index As Integer
        ' Labels are built after the query but before any row is written; if that fails, no row is
        ' written and False is returned.
        Ret = MakeCLabel(Company)
        If Ret Then
            ' An empty result leaves Ret True, so a range with no cash states succeeds with an
            ' empty table.
            If Not RQr.EOF Then

                While Not RQr.EOF And Ret
                    RSR.CompanyCode.Value = Company.Value
                    RSR.UserCode.SQLToVB(RQr.rdoColumns("UserCode"))
                    ' FindLabel looks the user code up in CLabel, which only holds this company's
                    ' cashiers among Codes.
                    RSR.UserLabel.Value = GGlobal.FindLabel(CLabel, RSR.UserCode.Value)
                    ' The initial start cash comes from the Cashier table, whereas StartCash below
                    ' is the value stored on that cash state.
                    RSR.StartCashInitial.Value = StartCashs.FindItem(RSR.UserCode.Value).Value
                    RSR.AccountingDate.Value = RQr.rdoColumns("AccDate").Value
                    RSR.PositionNumber = RQr.rdoColumns("PositionNumber").Value
                    RSR.StartCash.Value = RQr.rdoColumns("StartCash").Value
                    RSR.Remark.SQLToVB(RQr.rdoColumns("StartCashRemark"))

                    If Not GDataGDGlobal_definst.GD.SecondCurrency Is Nothing Then
                        Ret = GDataGDGlobal_definst.GD.MainCurrency.Convert(RSR.StartCash.Value, GDataGDGlobal_definst.GD.SecondCurrency, euroamount)
                        ' A failed conversion stores 0 instead of keeping the previous row's
                        ' value; that Ret is then replaced by the AddNew result.
                        If Ret Then RSR.StartCashEuro.Value = euroamount Else RSR.StartCashEuro.Value = 0
                    End If
                    Ret = RSR.AddNew()
                    If Ret Then
                        Index = Index + 1
                        ' The status bar shows a running count every 50 inserted rows, e.g. at 50
                        ' and 100.
                        If Index Mod 50 = 0 Then StatusBar.State(1, GGlobal.MMessage.FindMessage(0, 1) & " (" & CStr(Index) & ")")
                        ' MoveNext runs only after a successful insert; a failed insert sets Ret
                        ' to False, which ends the loop on that row.
                        RQr.MoveNext()
                    End If
                End While
            End If
        End If
        Return Ret
    End Function

    ''' <summary>
    ''' Uses formula slots from 4 upward because Header fills 0 to 3; every label text passes
    ''' through VBtoCR before being put between quotes.
    ''' </summary>
    Public Sub Edit(ByRef destination As Short, ByRef Detail As Boolean, ByRef RTitle As GBasic.GBString)
        Dim defreport As String = String.Empty
        Dim ret As Boolean = True

        ' An empty RTitle falls back to the title message, and the window title always follows the
        ' report title.
        If RTitle.Value = String.Empty Then
            Gglobal.Gri.CR.ReportTitle = Gglobal.MMessage.FindMessage(24, Label.LTitle)
        Else
            Gglobal.Gri.CR.ReportTitle = RTitle.Value
        End If
        Gglobal.Gri.CR.WindowTitle = Gglobal.Gri.CR.ReportTitle
        ' Without detail, the section format of GROUPFTR.1.0 is replaced by the fixed format
        ' string below.
        If Not Detail Then
            Gglobal.Gri.CR.set_SectionFormat(0, "GROUPFTR.1.0;F;X;X;T;X;X;X;X")
        End If

        Dim formulaIndex As Short = 4
        Gglobal.Gri.CR.set_FFormulas(formulaIndex + 0, "FGH3StartCashInit='" & GBasicGBGlobal_definst.GB.VBtoCR(Gglobal.MMessage.FindMessage(24, Label.LStartCashInit)) & "'")
        Gglobal.Gri.CR.set_FFormulas(formulaIndex + 1, "FGH4AccDate='" & GBasicGBGlobal_definst.GB.VBtoCR(Gglobal.MMessage.FindMessage(24, Label.LAccDate)) & "'")
        Gglobal.Gri.CR.set_FFormulas(formulaIndex + 2, "FGH5PosNumber='" & GBasicGBGlobal_definst.GB.VBtoCR(Gglobal.MMessage.FindMessage(24, Label.LPosNumber)) & "'")
        Gglobal.Gri.CR.set_FFormulas(formulaIndex + 3, "FGH7StartCash='" & GBasicGBGlobal_definst.GB.VBtoCR(Gglobal.MMessage.FindMessage(24, Label.LStartCash)) & "'")
        Gglobal.Gri.CR.set_FFormulas(formulaIndex + 4, "FGH8Remark='" & GBasicGBGlobal_definst.GB.VBtoCR(Gglobal.MMessage.FindMessage(24, Label.LRemark)) & "'")
        ' Same spacing rule as in the sale book: only when WithBlank is set, a blank goes after
        ' the code if the symbol comes first and before it otherwise.
        Dim currencyFormat As String = GDataGDGlobal_definst.GD.MainCurrency.CodeAlpha.VBtoCR
        If GDataGDGlobal_definst.GD.MainCurrency.WithBlank.Value Then
            If GDataGDGlobal_definst.GD.MainCurrency.SymbolFirst.Value Then
                currencyFormat = currencyFormat & " "
            Else
                currencyFormat = " " & currencyFormat
            End If
        End If
        Gglobal.Gri.CR.set_FFormulas(formulaIndex + 5, "FCodeAlpha='" & currencyFormat & "'")
        Gglobal.Gri.CR.set_FFormulas(formulaIndex + 6, "FFormat='" & GDataGDGlobal_definst.GD.MainCurrency.CFormat.VBtoCR & "'")
        Gglobal.Gri.CR.set_FFormulas(formulaIndex + 7, "FSymbolPlace='" & IIf(GDataGDGlobal_definst.GD.MainCurrency.SymbolFirst.Value, "Before", "After") & "'")
        ret = Gglobal.Config.ReadString("ReportStartBook", "Report", String.Empty, defreport, False)
        ' With no report name under section ReportStartBook, key Report, nothing is run.
        If Not ret Then Exit Sub
        Gglobal.Gri.CR.ReportFileName = GBasicGBGlobal_definst.GB.G7Path & "\" & defreport
        Gglobal.Gri.CR.Destination = destination
        Gglobal.Gri.CR.WindowState = Windows.Forms.FormWindowState.Maximized
        Gglobal.Gri.InitCR()
        Gglobal.Gri.CR.Action = 1
    End Sub

    Public Sub Header(ByRef Company As GData.GCompany, ByRef companys As String, ByRef Users As GCollectionGCriteria, ByRef CDMs As GCollectionGCriteria, ByRef CDs As GCollectionGCriteria, ByRef DateDeb As GBasic.GBDate, ByRef DateEnd As GBasic.GBDate)

        Gglobal.Gri.CR.Reset()

        ' Slot 0 joins the header message, the current time from Now and the active season label.
        Gglobal.Gri.CR.set_FFormulas(0, "FRHNow='" & GBasicGBGlobal_definst.GB.VBtoCR(Gglobal.MMessage.FindMessage(24, 0)) & " " & Now() & " - " & GBasicGBGlobal_definst.GB.VBtoCR(GBasicGBGlobal_definst.GB.ActiveSeasonLabel) & "'")
        Gglobal.Gri.CR.set_FFormulas(1, "FRHEditComp='" & Company.Name.VBtoCR & " (" & Company.Code.VBtoCR & ")'")
        Gglobal.Gri.CR.set_FFormulas(2, "FRHBeginDate='" & GBasicGBGlobal_definst.GB.Tabul(Gglobal.MMessage.FindMessage(24, 9), TABU) & ": " & DateDeb.DateFormatString() & "'")
        Gglobal.Gri.CR.set_FFormulas(3, "FRHEndDate='" & GBasicGBGlobal_definst.GB.Tabul(Gglobal.MMessage.FindMessage(24, 10), TABUP) & ": " & DateEnd.DateFormatString() & "'")

        ' The filter text is rebuilt from scratch: one line each for users, cash desk models and
        ' cash desks, in that order.
        Gglobal.ClearReportFilter()
        Gglobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(Gglobal.MMessage.FindMessage(24, 6), TABU) & ": ", Users, False)
        Gglobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(Gglobal.MMessage.FindMessage(24, 8), TABU) & ": ", CDMs, False)
        Gglobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(Gglobal.MMessage.FindMessage(24, 7), TABU) & ": ", CDs, False)
    End Sub

    ''' <summary>
    ''' Replaces StartCashs and Codes only when the query succeeds; otherwise the earlier contents
    ''' stay and False is returned. The Cashier query has no company condition, so monitored
    ''' cashiers of every company are collected.
    ''' </summary>
    Private Function MakeCodesAndStartCashs() As Boolean
        Dim Request As String
        Dim Ret As Boolean
        Dim RQr As GMDBResultSet
        Dim ConvertCashier As GBasic.GBDouble = New GBasic.GBDouble()
        Dim MonitoringAm As New GBasic.GBBoolean
        MonitoringAm.Value = True
        RQr = Nothing
        Request = "SELECT Code,StartCash"
        Request = Request & " FROM Cashier"
        Request = Request & " WHERE AmountMonitoring = " & MonitoringAm.VBtoSQL(GDataGDGlobal_definst.GD.BaseType)
        Request = Request & " ORDER BY Code"
        Ret = GDataGDGlobal_definst.GD.ExecuteQueryWithResultNoNbr(Request, RQr)
        If Ret Then
            StartCashs = New GBasic.GCollectionGBDouble
            Codes = New GBasic.GCollectionString
            Do While Not RQr.EOF
                ' Start cash is passed through FormatCurrWithPointDouble before it is stored under
                ' the trimmed code.
                ConvertCashier.Value = GDataGDGlobal_definst.GD.MainCurrency.FormatCurrWithPointDouble(RQr.rdoColumns("StartCash").Value)
                StartCashs.Add(ConvertCashier, VB.Trim(RQr.rdoColumns("Code").Value))
                Codes.Add(VB.Trim(RQr.rdoColumns("Code").Value), VB.Trim(RQr.rdoColumns("Code").Value))
                RQr.MoveNext()
                ConvertCashier = New GBasic.GBDouble
            Loop
        End If
        Return Ret
    End Function
    ''' <summary>
    ''' Builds CLabel from the company's cashiers; with an empty Codes the IN list is left out, so
    ''' every cashier of the company gets a label. CLabel is replaced only when the query succeeds.
    ''' </summary>
    Private Function MakeCLabel(ByRef Company As GBasic.GBString) As Boolean

        Dim Request As String
        Dim Ret As Boolean
        Dim RQr As GMDBResultSet = Nothing
        Dim Nbr As Integer
        Dim Critere As String
        Dim i As Short

        Dim ajout As GBasic.GBString = New GBasic.GBString
        Dim Surname As GBasic.GBString = New GBasic.GBString
        Dim Name As GBasic.GBString = New GBasic.GBString
        Dim local As GBasic.GBString


        Request = "SELECT Code,Name,Surname"
        Request = Request & " FROM Cashier"
        Request = Request & " WHERE CompanyCode " & Company.VBtoSQLEgal
        If Codes.Count > 0 Then
            Request = Request & " AND " & "Code IN("
            i = 1
            For Each Critere In Codes
                If i > 1 Then Request = Request & ","
                ajout.Value = Critere
                Request = Request & ajout.TranslateLikeCriteria()
                i = i + 1
            Next
            Request = Request & ") "
        End If
        Ret = GDataGDGlobal_definst.GD.ExecuteQueryWithResult(Request, RQr, Nbr)
        If Ret Then
            CLabel = New GBasic.GCollectionGBString()
            Do While Not RQr.EOF
                Name.SQLToVB(RQr.rdoColumns("Name").Value)
                Surname.SQLToVB(RQr.rdoColumns("Surname").Value)
                local = New GBasic.GBString()
                ' Name and surname are joined with one space, e.g. "N" and "S" give "N S".
                local.Value = Name.Value & " " & Surname.Value
                CLabel.Add(local, VB.Trim(RQr.rdoColumns("Code").Value))

                RQr.MoveNext()

            Loop
        End If
        Return Ret
    End Function
End Class
