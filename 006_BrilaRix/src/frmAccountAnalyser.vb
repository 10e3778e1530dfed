' Lists the cash-state records of one company for an accounting period, checks each one for
' problems and opens a detail dialog for the chosen record. On load, the date list is filled with
' each distinct accounting date of the company, newest first. Picking a date sets both period
' fields to that day and triggers a refresh. A refresh reads the period from the masked fields and
' rebuilds the cash-state array bound to the grid. Errors are recorded per row through AddError,
' and its critical count decides whether the error status panel is shown. CompanyCode must be set
' before the form loads, because the date query uses it.
Option Strict Off
Option Explicit On

Imports System.Math
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Friend Class frmAccountAnalyser
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Company whose cash states are listed; the caller sets it, and it is handed on to the detail
    ''' dialog.
    ''' </summary>
    Public CompanyCode As GBasic.GBString

    ''' <summary>
    ''' Kind of a balance-grid row, read from column BALANCE_CTYPE to choose the cell colours.
    ''' </summary>
    Private Enum EBalanceType
        EBTPayment
        EBTSale
        EBTVoucher
    End Enum

    ''' <summary>
    ''' Severity stored per row in CS_CERRLEVEL; the numeric order matters because AddError keeps
    ''' only the higher level.
    ''' </summary>
    Private Enum EErrLevel
        ELevelNone
        ELevelWarning
        ELevelCritical
    End Enum

    ''' <summary>
    ''' Error found for a cash-state row; its numeric value is also the index of its text in message
    ''' table 8, so the members must keep their order.
    ''' </summary>
    Private Enum EState
        EErrNone
        EErrTermAmount
        EErrVoucherAmount
        ErrBalanceDiff
        EErrFileNotFound
        EErrInvalidStatus
    End Enum

    ''' <summary>
    ''' Indexes of this form's texts in message table 7; the numeric value is the lookup key, so the
    ''' order must stay as it is.
    ''' </summary>
    Private Enum EfrmAccountAnalyser
        ETitle
        EcmdRefresh
        EcmdCSAnalyse
        EPaymentCalculating
        ESaleCalculating
        EVoucherCalculating
        ECS_CSTATUS
        ECS_CADATE
        ECS_CTITLE
        ECS_CCOMMENT
        EBALANCE_CCONTRACT
        EBALANCE_CNOCONTRACT
        EBALANCE_CTOTAL
        EBALANCE_CCOMMENT
        ElblStartDate
        ElblEndDate
    End Enum

    '--------
    ' Grid Balance
    '--------
    Private XBALANCE As GUI.GXArray

    ''' <summary>
    ''' Column indexes of the balance array; BALANCE_NBCOL is the column count.
    ''' </summary>
    Const BALANCE_CSTATE As Short = 0
    Const BALANCE_CTYPE As Short = 1
    Const BALANCE_CTITLE As Short = 2
    Const BALANCE_CCONTRACT As Short = 3
    Const BALANCE_CNOCONTRACT As Short = 4
    Const BALANCE_CTOTAL As Short = 5
    Const BALANCE_CCOMMENT As Short = 6
    Const BALANCE_NBCOL As Short = 7

    ''' <summary>
    ''' Row indexes of the balance array; row BALANCE_RPAYMENT (0) is the only payment row that gets
    ''' the payment colour.
    ''' </summary>
    Const BALANCE_RPAYMENT As Short = 0
    Const BALANCE_RTERM As Short = 1
    Const BALANCE_RCASH As Short = 2
    Const BALANCE_RDIFF As Short = 3
    Const BALANCE_RSALE As Short = 4
    Const BALANCE_RVOUCHER As Short = 5
    Const BALANCE_NBROW As Short = 6

    '--------
    ' Grid Cash State 
    '--------
    Private XCS As GUI.GXArray

    ''' <summary>
    ''' Column indexes of the cash-state array XCS; CS_CIREF must stay 0 because cmdCSAnalyse_Click
    ''' reads grid column 0 as the internal reference.
    ''' </summary>
    Const CS_CIREF As Short = 0
    Const CS_CSTATE As Short = 1
    Const CS_CERRLEVEL As Short = 2
    Const CS_CTITLE As Short = 3
    Const CS_CADATE As Short = 4
    Const CS_CSTATUS As Short = 5
    Const CS_CCOMMENT As Short = 6
    Const CS_NBCOL As Short = 7

    '--------
    ' Status Bar
    '--------
    Const STATUS_MSG As Short = 0
    Const STATUS_ERR As Short = 1

    '-----
    ' Const color
    '-----
    Private COLOR_SALE As System.Drawing.Color
    Private COLOR_PAYMENT As System.Drawing.Color
    Private COLOR_VOUCHER As System.Drawing.Color

    '-----
    'Cash State
    '-----
    Private nbErr As Short
    ''' <summary>
    ''' Period boundaries shared by the period dialog, the refresh and the SQL filter; after a
    ''' refresh, EndDate holds the last second of the end day.
    ''' </summary>
    Private StartDate As New GBasic.GBDate
    Private EndDate As New GBasic.GBDate

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Opens the detail dialog for the current grid row and passes it the trimmed internal
    ''' reference from column 0. The dialog is modal, so the wait cursor stays until it closes, and
    ''' the dialog is disposed afterwards.
    ''' </summary>
    Private Sub cmdCSAnalyse_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCSAnalyse.Click
        Dim F As New frmCSAnalyserDetail
        Dim CSIRef As New GBasic.GBString
        Cursor = Cursors.WaitCursor
        CSIRef.Value = Trim(TDBGridCS.Columns(0).Text)
        F.CompanyCode = CompanyCode
        F.CSIRef = CSIRef
        F.Icon = Icon
        F.ShowDialog()
        F.Dispose()
        Cursor = Cursors.Default
    End Sub

    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub cmdPeriod_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPeriod.Click
        Dim Cancel As New GBasic.GBBoolean

        ' ShowPeriod fills StartDate, EndDate and Cancel; the fields are rewritten only when the
        ' user did not cancel.
        GUIGeskiGUIGlobal_definst.GUG.ShowPeriod(StartDate, EndDate, Cancel)

        If Cancel.Value = False Then
            mskStartDate.Text = StartDate.DateFormatString()
            mskEndDate.Text = EndDate.DateFormatString()
        End If

    End Sub

    Private Sub cmdRefresh_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRefresh.Click
        Cursor = Cursors.WaitCursor

        ' The period is taken from the masked fields rather than from the last dialog result, so
        ' typed edits count.
        StartDate.Value = mskStartDate.Text
        EndDate.Value = mskEndDate.Text
        ' Turns the inclusive end day into its last second: adding one day and removing one second
        ' makes day D end at D 23:59:59, so records stamped at any time on that day pass the <=
        ' filter.
        EndDate.Value = DateAdd(Microsoft.VisualBasic.DateInterval.Day, 1, EndDate.Value)
        EndDate.Value = DateAdd(Microsoft.VisualBasic.DateInterval.Second, -1, EndDate.Value)

        ' The count and the panel are reset before loading because AddError only ever increments
        ' nbErr; the panel returns only if a critical error was found.
        nbErr = 0
        SetPanelVisible(StatusBarPanel2, False)

        LoadGridCS()

        SetPanelVisible(StatusBarPanel2, nbErr > 0)

        ' Analysis needs a current row, so it is enabled only when the grid shows rows.
        cmdCSAnalyse.Enabled = TDBGridCS.VisibleRows > 0
        Cursor = Cursors.Default

    End Sub

    Private Sub frmAccountAnalyser_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        COLOR_SALE = Color.FromArgb(98, 98, 255)
        COLOR_PAYMENT = Color.FromArgb(167, 11, 151)
        COLOR_VOUCHER = Color.FromArgb(90, 200, 90)

        ' Grid captions and widths are set first; the date list is filled before the period fields
        ' are written.
        InitGridCS()
        LoadDates()

        ' Errors while formatting the initial dates are ignored so that the form still opens.
        On Error Resume Next
        mskStartDate.Text = StartDate.DateFormatString
        mskEndDate.Text = EndDate.DateFormatString
        On Error GoTo 0

        SetPanelVisible(StatusBarPanel2, False)
        ' UpdateContext decides from the current field contents whether Refresh starts enabled.
        UpdateContext()
        LoadMessage()

    End Sub

    Private Sub LoadMessage()
        ' Texts come from message table 7, indexed by EfrmAccountAnalyser; the Close caption uses
        ' the shared global message instead.
        Me.Text = MMessage.FindMessage(7, EfrmAccountAnalyser.ETitle)
        cmdClose.Text = GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EGUIGClose)
        cmdRefresh.Text = MMessage.FindMessage(7, EfrmAccountAnalyser.EcmdRefresh)
        cmdCSAnalyse.Text = MMessage.FindMessage(7, EfrmAccountAnalyser.EcmdCSAnalyse)

        lblStartDate.Text = MMessage.FindMessage(7, EfrmAccountAnalyser.ElblStartDate)
        lblEndDate.Text = MMessage.FindMessage(7, EfrmAccountAnalyser.ElblEndDate)
    End Sub

    ''' <summary>
    ''' Shows or hides a panel by adding it to or removing it from the status bar; the Contains
    ''' checks stop it from being added twice or removed when absent.
    ''' </summary>
    Private Sub SetPanelVisible(ByVal Panel As StatusBarPanel, ByVal Visible As Boolean)
        If Visible = True And StatusBar.Panels.Contains(Panel) = False Then
            StatusBar.Panels.Add(Panel)
        ElseIf Visible = False And StatusBar.Panels.Contains(Panel) = True Then
            StatusBar.Panels.Remove(Panel)
        End If
    End Sub

    ''' <summary>
    ''' Double-clicking a date reruns the refresh, but only while the period fields are valid.
    ''' </summary>
    Private Sub lstDates_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstDates.DoubleClick
        If cmdRefresh.Enabled = True Then
            cmdRefresh_Click(cmdRefresh, New System.EventArgs())
        End If
    End Sub

    ''' <summary>
    ''' Each edit of either field re-validates the period and so enables or disables Refresh.
    ''' </summary>
    Private Sub mskEndDate_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskEndDate.Change
        UpdateContext()
    End Sub

    Private Sub mskStartDate_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskStartDate.Change
        UpdateContext()
    End Sub

    ''' <summary>
    ''' Sale and voucher rows get their own colours with white text. Payment-type rows are coloured
    ''' only on row 0, and other payment rows and unknown types are black on white.
    ''' </summary>
    Private Sub TDBGridBalance_FetchCellStyle(ByVal eventSender As System.Object, ByVal eventArgs As C1.Win.C1TrueDBGrid.FetchCellStyleEventArgs)
        Dim lRow As Short = CShort(eventArgs.Row)
        Dim bt As Object = XBALANCE.Value(lRow, BALANCE_CTYPE)

        If bt = EBalanceType.EBTSale Then
            eventArgs.CellStyle.BackColor = COLOR_SALE
            eventArgs.CellStyle.ForeColor = Color.White
        ElseIf bt = EBalanceType.EBTPayment Then
            If lRow = 0 Then
                eventArgs.CellStyle.BackColor = COLOR_PAYMENT
                eventArgs.CellStyle.ForeColor = Color.White
            Else
                eventArgs.CellStyle.BackColor = Color.White
                eventArgs.CellStyle.ForeColor = Color.Black
            End If
        ElseIf bt = EBalanceType.EBTVoucher Then
            eventArgs.CellStyle.BackColor = COLOR_VOUCHER
            eventArgs.CellStyle.ForeColor = Color.White
        Else
            eventArgs.CellStyle.BackColor = Color.White
            eventArgs.CellStyle.ForeColor = Color.Black
        End If
    End Sub


#Region "Grid Cash State"


    ''' <summary>
    ''' Fills the date list with each distinct accounting date of the company, newest first, by
    ''' applying the mask '#### ## ##' to the digits from DateFormatStringRevDB. If the query fails,
    ''' the list stays empty.
    ''' </summary>
    Private Sub LoadDates()
        Dim bOK As Boolean
        Dim RS As GBasic.GMDBResultSet = Nothing
        Dim SQL As String
        Dim CashDate As New GBasic.GBDate

        SQL = "SELECT DISTINCT CS.AccountingDate"
        SQL = SQL & " FROM CashState as CS"
        SQL = SQL & " WHERE CS.CompanyCode" & CompanyCode.VBtoSQLEgal()
        SQL = SQL & " ORDER BY CS.AccountingDate DESC"

        bOK = GAccountGAGlobal_definst.GA.ExecuteQueryWithResultNoNbr(SQL, RS)

        If bOK Then
            Do While RS.EOF = False
                CashDate.SQLToVB(RS.rdoColumns("AccountingDate"))
                lstDates.Items.Add(VB6.Format(CashDate.DateFormatStringRevDB(), "#### ## ##"))
                RS.MoveNext()
            Loop
        End If
    End Sub
    Private Sub lstDates_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstDates.SelectedIndexChanged
        Dim [CDate] As New GBasic.GBDate
        ' The item text is split at fixed positions that match the '#### ## ##' mask from
        ' LoadDates: characters 1-4 are the year, 6-7 the month and 9-10 the day.
        Dim tt As String = Trim(VB6.GetItemString(lstDates, lstDates.SelectedIndex))

        tt = DateSerial(Microsoft.VisualBasic.Left(tt, 4), Microsoft.VisualBasic.Mid(tt, 6, 2), Microsoft.VisualBasic.Right(tt, 2))

        [CDate].Value = tt

        ' Start and end get the same day, and cmdRefresh_Click then stretches the end to that
        ' day's last second, so the grid shows the whole day.
        mskStartDate.Text = [CDate].DateFormatString()
        mskEndDate.Text = [CDate].DateFormatString()

        ' Making Refresh the default button lets Enter rerun it after a date is picked.
        VB6.SetDefault(cmdRefresh, True)

        If cmdRefresh.Enabled = True Then
            cmdRefresh_Click(cmdRefresh, New System.EventArgs())
        End If
    End Sub

    Private Sub UpdateContext()
        ' IsPeriodFieldValid receives both field texts and both labels, and its result alone
        ' decides whether Refresh can be clicked.
        cmdRefresh.Enabled = GUIGUIGlobal_definst.GU.IsPeriodFieldValid(mskStartDate.Text, mskEndDate.Text, lblStartDate, lblEndDate)
    End Sub


#End Region

#Region "Grid Cash State"

    ''' <summary>
    ''' Sets captions from message table 7, plus alignment and widths on split 0. The comment column
    ''' takes the remaining width and cannot be resized, and FetchRowStyles enables the per-row
    ''' colouring event.
    ''' </summary>
    Private Sub InitGridCS()

        TDBGridCS.Columns(CS_CSTATUS).Caption = MMessage.FindMessage(7, EfrmAccountAnalyser.ECS_CSTATUS)
        TDBGridCS.Splits(0).DisplayColumns(CS_CSTATUS).Style.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Far
        TDBGridCS.Splits(0).DisplayColumns(CS_CSTATUS).Width = 40

        TDBGridCS.Columns(CS_CADATE).Caption = MMessage.FindMessage(7, EfrmAccountAnalyser.ECS_CADATE)
        TDBGridCS.Splits(0).DisplayColumns(CS_CADATE).Width = 66

        TDBGridCS.Columns(CS_CTITLE).Caption = MMessage.FindMessage(7, EfrmAccountAnalyser.ECS_CTITLE)
        TDBGridCS.Splits(0).DisplayColumns(CS_CTITLE).Style.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Near
        TDBGridCS.Splits(0).DisplayColumns(CS_CTITLE).Width = 150

        TDBGridCS.Columns(CS_CCOMMENT).Caption = MMessage.FindMessage(7, EfrmAccountAnalyser.ECS_CCOMMENT)
        TDBGridCS.ExtendRightColumn = True
        TDBGridCS.Splits(0).DisplayColumns(CS_CCOMMENT).AllowSizing = False
        TDBGridCS.Splits(0).FetchRowStyles = True
    End Sub

    Private Sub LoadGridCS()
        Dim AccountDate As New GBasic.GBDate
        Dim Title As String
        Dim i As Integer
        Dim bOK As Boolean
        Dim TooManyRow As Integer
        Dim SQL As String
        Dim RS As GBasic.GMDBResultSet = Nothing

        ' A new array is created on every refresh; TooManyRow is still 0 here, so the grid is
        ' bound to an array with no rows before the query runs.
        XCS = New GUI.GXArray
        XCS.Redim(0, TooManyRow - 1, 0, CS_NBCOL - 1)

        XCS.BindToGrid(TDBGridCS)

        '-------
        ' Load
        '-------
        SQL = "SELECT *"
        SQL = SQL & " FROM CashState as CS"
        SQL = SQL & " WHERE CS.CompanyCode" & CompanyCode.VBtoSQLEgal()

        SQL = SQL & " AND CS.AccountingDate >= " & StartDate.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
        SQL = SQL & " AND CS.AccountingDate <= " & EndDate.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)

        SQL = SQL & " ORDER BY CS.AccountingDate, CS.CashDeskModelCode, CS.CashDeskCode, CS.UserCode"

        ' TooManyRow goes to the query and is then used to re-size the array, so every row read
        ' below must fit within that count.
        bOK = GAccountGAGlobal_definst.GA.ExecuteQueryWithResult(SQL, RS, TooManyRow)

        If bOK Then
            XCS.Redim(0, TooManyRow - 1, 0, CS_NBCOL - 1)

            Do While RS.EOF = False
                ' Title joins company, user, cash desk model, cash desk and position with dashes,
                ' e.g. C-U-M-D-1; it is shown in the grid and also names the database file checked
                ' below.
                Title = Trim(RS.rdoColumns("CompanyCode").Value) & "-" & Trim(RS.rdoColumns("UserCode").Value) & "-" & Trim(RS.rdoColumns("CashDeskModelCode").Value) & "-" & Trim(RS.rdoColumns("CashDeskCode").Value) & "-" & Trim(RS.rdoColumns("PositionNumber").Value)
                AccountDate.SQLToVB(RS.rdoColumns("AccountingDate"))

                XCS.Value(i, CS_CIREF) = Trim(RS.rdoColumns("InternalRef").Value)
                XCS.Value(i, CS_CERRLEVEL) = EErrLevel.ELevelNone
                XCS.Value(i, CS_CSTATE) = EState.EErrNone
                XCS.Value(i, CS_CTITLE) = Title
                XCS.Value(i, CS_CADATE) = AccountDate.DateFormatString()
                XCS.Value(i, CS_CSTATUS) = Trim(RS.rdoColumns("Status").Value)

                ' The file is looked for as GPath\DB\<company>\<DateFormatStringRevDB of the
                ' date>\<Title>.mdb; Dir returns an empty string when it is absent, which counts
                ' only as a warning.
                If Dir(GBasicGBGlobal_definst.GB.GPath & "\DB\" & CompanyCode.Value & "\" & AccountDate.DateFormatStringRevDB & "\" & Title & ".mdb") = "" Then
                    AddError(EState.EErrFileNotFound, i, EErrLevel.ELevelWarning)
                End If

                ' A status that lacks any bit of ECSSClosed is critical; this check runs after the
                ' file check, so AddError can raise an existing warning to critical.
                If (CShort(RS.rdoColumns("Status").Value) And ECashStateStatus.ECSSClosed) <> ECashStateStatus.ECSSClosed Then
                    AddError(EState.EErrInvalidStatus, i, EErrLevel.ELevelCritical)
                End If

                i = i + 1
                RS.MoveNext()

            Loop

        End If
        StatusBar.Panels(STATUS_MSG).Text = ""
        TDBGridCS.Refresh()
        Me.Refresh()

    End Sub

    ''' <summary>
    ''' Records an error on row i. Level and comment are replaced when the row still has no error
    ''' state or the new level is higher, and the state always takes the latest value. Example: a
    ''' missing file, then an open status. The state is then 4, not 0, but Critical (2) &gt; Warning
    ''' (1), so the level becomes critical and the comment becomes the invalid-status text. nbErr
    ''' counts critical calls, not rows.
    ''' </summary>
    Private Sub AddError(ByRef State As frmAccountAnalyser.EState, ByRef i As Integer, ByRef Level As frmAccountAnalyser.EErrLevel, Optional ByRef Comment As String = "")
        If XCS.Value(i, CS_CSTATE) = CStr(0) Or Level > XCS.Value(i, CS_CERRLEVEL) Then
            XCS.Value(i, CS_CERRLEVEL) = Level
            XCS.Value(i, CS_CCOMMENT) = MMessage.FindMessage(8, CShort(State)) & Comment
        End If
        XCS.Value(i, CS_CSTATE) = State

        If Level >= EErrLevel.ELevelCritical Then
            nbErr = nbErr + 1
        End If
    End Sub

    ''' <summary>
    ''' Colours a whole cash-state row: rows with an error state are blue for warnings and red
    ''' otherwise, and rows without errors keep the default style.
    ''' </summary>
    Private Sub TDBGridCS_FetchRowStyleEvent(ByVal eventSender As System.Object, ByVal eventArgs As C1.Win.C1TrueDBGrid.FetchRowStyleEventArgs)
        Dim lRow As Short = CShort(eventArgs.Row)

        If XCS.Value(lRow, CS_CSTATE) <> EState.EErrNone Then
            If XCS.Value(lRow, CS_CERRLEVEL) = EErrLevel.ELevelWarning Then
                eventArgs.CellStyle.ForeColor = Color.Blue
            Else
                eventArgs.CellStyle.ForeColor = Color.Red
            End If
        End If
    End Sub

    ''' <summary>
    ''' While the grid has focus, Enter triggers the analysis instead of Refresh.
    ''' </summary>
    Private Sub TDBGridCS_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        VB6.SetDefault(cmdCSAnalyse, True)
    End Sub
#End Region

    ''' <summary>
    ''' Double-clicking opens the detail dialog only when analysis is enabled, which needs visible
    ''' rows.
    ''' </summary>
    Private Sub TDBGridCS_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TDBGridCS.DoubleClick
        If cmdCSAnalyse.Enabled = True Then
            cmdCSAnalyse_Click(cmdCSAnalyse, New System.EventArgs)
        End If

    End Sub
End Class
