' Checks the stored operations of a cash session and lists them in a grid, marking each row that
' breaks a bookkeeping rule and showing the number of findings in the status bar. When CSIRef is
' Nothing, the rows come through DAO from the SOperation table, filtered by CompanyCode. Otherwise
' a union query reads the sale, order and payment operations of that cash state. LoadGrid runs a
' descending pass that builds the array X bound to the grid and checks each row. It then reruns
' the query in ascending order to check ordering and links while walking the same rows upward.
' AddError stores findings in hidden columns, which the styling handler colors and the
' next/previous buttons search.
#Region "Options"
Option Strict Off
Option Explicit On
#End Region

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

''' <summary>
''' Callers set CompanyCode, and CSIRef for a database cash state, before the form is activated,
''' because the grid is filled on the first activation.
''' </summary>
Friend Class frmCSAnalyserDetail
    Inherits System.Windows.Forms.Form

#Region "frmCSAnalyserDetail - Implementation"

#Region "Interface - Public"
    ''' <summary>
    ''' Filters the SOperation query in file mode. It is cleared when the form closes.
    ''' </summary>
    Public CompanyCode As GBasic.GBString
    ''' <summary>
    ''' Nothing selects file mode (see CSFromFile). Otherwise it names the cash state that the union
    ''' query reads. It is cleared when the form closes.
    ''' </summary>
    Public CSIRef As GBasic.GBString
#End Region

#Region "Implementation - Declaration"

    ''' <summary>
    ''' Message numbers in catalog 6 of MMessage for the captions, labels and status text. Member
    ''' order fixes each number, so inserting a member shifts every one that follows.
    ''' </summary>
    Private Enum EfrmCSAnalyserDetail
        ETitle = 0
        EErrFound
        EcmdNextErr
        EcmdPreviousErr
        ETransaction
        ECCOMMENT
        ECAmount
        ECIRef
        ERequired
        ECPriceGroup
        ECQuantity
        EchkCheckInventory
    End Enum

    ''' <summary>
    ''' Row state stored in CSTATE. Each value other than EErrNone is also the message number in
    ''' catalog 5 that AddError looks up, so these values must stay in step with that catalog.
    ''' </summary>
    Private Enum EState
        EErrNone = 0
        EErrMainCurrencyCodeMissing = 1
        EErrLastTransaction = 2
        EErrBalance = 3
        EErrCCCode = 4
        EErrMainLinkTicket = 5
        EErrFirstTransaction = 6
        EErrTransactionCode = 7
        EErrPaymentTypeMissing = 8
        EErrTicketCodeMissing = 9
        EErrClientMissing = 10
        EErrPriceGroupeCodeMissing = 11
        EErrCurrencyCodeMissing = 12
        EErrInvalidMinUnitUsage = 13
        EErrInvalidMinUnitValue = 14
        ErrTermPaymentWithoutCC = 15
        ErrInvalidLinkQuantity = 16
        ErrTicketNotFoundInInventory = 17
        ErrPriceGroupNotFoundInInventory = 18
        ErrPaymentTypeNotFoundInInventory = 19
        ErrCompanyCodeMissing = 20
        ErrCurrencyNotFoundInInventory = 21
        ErrOrderCodeMissing = 22
        ErrContractCustomerNotFoundInInventory = 23
        ErrInvalidAmounts = 24
    End Enum

    ''' <summary>
    ''' Array bound to the grid, with one row per displayed line and NBCOL columns addressed by the
    ''' C* constants. It is created anew on every LoadGrid.
    ''' </summary>
    Private X As GUI.GXArray
    Private nbLine As Integer


    ''' <summary>
    ''' Column positions shared by X and the grid. CINDEX, CSTATE and COPTYPE are hidden, but
    ''' navigation and styling read them.
    ''' </summary>
    Private Const CINDEX As Short = 0
    Private Const CSTATE As Short = 1
    Private Const COPTYPE As Short = 2
    Private Const CIREF As Short = 3
    Private Const CDISPLAYTYPE As Short = 4
    Private Const CQUANTITY As Short = 5
    Private Const CTICKETCODE As Short = 6
    Private Const CTRANSACTION As Short = 7
    Private Const CPRICEGROUP As Short = 8
    Private Const CAMOUNT As Short = 9
    Private Const CCOMMENT As Short = 10
    ''' <summary>
    ''' Column count. InitGrid loops from 0 to NBCOL - 1, and every Redim uses NBCOL - 1 as the
    ''' column bound.
    ''' </summary>
    Private Const NBCOL As Short = 11

    Private Const PANELNBOP As Short = 1
    Private Const PANELPICERR As Short = 2
    Private Const PANELERROR As Short = 3

    ''' <summary>
    ''' Open result of the last query in each mode. GetResult picks the one for the current mode, so
    ''' the shared readers need not know which mode is active.
    ''' </summary>
    Private resultDAO As DAO.Recordset
    Private resultRDO As GBasic.GMDBResultSet

    ''' <summary>
    ''' Stops Activated from reloading each time the form regains focus.
    ''' </summary>
    Private GridLoaded As Boolean
    ''' <summary>
    ''' Number of grid rows. In DAO mode it comes from the query call. In the other mode it counts
    ''' rows as they are read, plus the inserted header rows, so AnalyseAsc saves and restores it.
    ''' </summary>
    Private nbOp As Integer
    ''' <summary>
    ''' Counts AddError calls, not rows: a row with two findings adds two.
    ''' </summary>
    Private nbErr As Short

    ''' <summary>
    ''' Label prefix for header rows, used by FillTransaction. LoadMessage must therefore run before
    ''' LoadGrid.
    ''' </summary>
    Private MTransaction As String


    ''' <summary>
    ''' Icon taken from the status panel at load time and shown again only while findings exist.
    ''' </summary>
    Private hIconError As System.Drawing.Icon

#End Region

#Region "Implementation - Init Function"
    ''' <summary>
    ''' Hides the bookkeeping columns and sets alignment, widths and translated captions. FetchStyle
    ''' is turned on for every column so that TDBGrid_FetchCellStyle runs for each cell.
    ''' </summary>
    Private Sub InitGrid()
        With TDBGrid
            .Splits(0).DisplayColumns(CINDEX).Visible = False
            .Splits(0).DisplayColumns(CSTATE).Visible = False
            .Splits(0).DisplayColumns(COPTYPE).Visible = False

            .Splits(0).DisplayColumns(CQUANTITY).Style.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Far
            .Splits(0).DisplayColumns(CPRICEGROUP).Style.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Center
            .Splits(0).DisplayColumns(CAMOUNT).Style.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Far

            .Splits(0).DisplayColumns(CDISPLAYTYPE).Style.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Center
            .Splits(0).DisplayColumns(CTICKETCODE).Style.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Center

            .Splits(0).DisplayColumns(CPRICEGROUP).HeadingStyle.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Center
            .Splits(0).DisplayColumns(CQUANTITY).HeadingStyle.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Center

            .Splits(0).DisplayColumns(CIREF).Width = 26
            .Splits(0).DisplayColumns(CQUANTITY).Width = 23
            .Splits(0).DisplayColumns(CTICKETCODE).Width = 41
            .Splits(0).DisplayColumns(CTRANSACTION).Width = 193
            .Splits(0).DisplayColumns(CPRICEGROUP).Width = 41
            .Splits(0).DisplayColumns(CAMOUNT).Width = 67
            .Splits(0).DisplayColumns(CDISPLAYTYPE).Width = 23


            .Columns(CIREF).Caption = MMessage.FindMessage(6, EfrmCSAnalyserDetail.ECIRef)
            .Columns(CAMOUNT).Caption = MMessage.FindMessage(6, EfrmCSAnalyserDetail.ECAmount)
            .Columns(CCOMMENT).Caption = MMessage.FindMessage(6, EfrmCSAnalyserDetail.ECCOMMENT)
            .Columns(CPRICEGROUP).Caption = MMessage.FindMessage(6, EfrmCSAnalyserDetail.ECPriceGroup)
            .Columns(CQUANTITY).Caption = MMessage.FindMessage(6, EfrmCSAnalyserDetail.ECQuantity)

            .Splits(0).DisplayColumns(CCOMMENT).AllowSizing = False

            Dim I As Short

            For I = 0 To NBCOL - 1
                .Splits(0).DisplayColumns(I).FetchStyle = True
            Next I
        End With
    End Sub

#End Region


#Region "Implementation - Next/Previous Error Control"
    ''' <summary>
    ''' Moves the grid to the next row with a finding, wrapping to the top. It reads the current row
    ''' number from the hidden CINDEX cell and scans forward. If nothing is found, it rescans from
    ''' row 0, and CptForce stops after two passes. MoveRelative takes an offset, hence I - Index.
    ''' Example: with 10 rows, the current row at 7 and a finding only at 2, the first pass scans
    ''' 8..9 and the second finds 2, so the grid moves by -5.
    ''' </summary>
    Private Sub cmdNextErr_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNextErr.Click
        Dim I As Short
        Dim Index As Integer
        Dim Found As Boolean
        Dim CptForce As Single
        Dim StartIndex As Integer

        Found = False
        Index = CInt(Trim(TDBGrid.Columns(CINDEX).Text))
        StartIndex = Index + 1

        Do
            CptForce = CptForce + 1
            For I = StartIndex To nbOp - 1
                If X.Value(I, CSTATE) <> EState.EErrNone Then
                    TDBGrid.MoveRelative(I - Index)
                    Found = True
                    Exit For
                End If
            Next I
            ' The second pass starts at the top and also covers the current row, so a lone finding
            ' on the current row gives a move of 0.
            StartIndex = 0
        Loop Until (Found) Or (CptForce = 2)

    End Sub

    ''' <summary>
    ''' Mirror of cmdNextErr_Click. It scans backward from the row above the current one, then wraps
    ''' to the last row, nbOp - 1, for a second and final pass.
    ''' </summary>
    Private Sub cmdPreviousErr_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPreviousErr.Click
        Dim I As Short
        Dim Index As Integer
        Dim Found As Boolean
        Dim CptForce As Single
        Dim StartIndex As Integer

        Found = False
        Index = CInt(Trim(TDBGrid.Columns(CINDEX).Text))
        StartIndex = Index - 1
        Do
            CptForce = CptForce + 1
            For I = StartIndex To 0 Step -1
                If X.Value(I, CSTATE) <> EState.EErrNone Then
                    TDBGrid.MoveRelative(I - Index)
                    Found = True
                    Exit For
                End If
            Next I
            StartIndex = nbOp - 1
        Loop Until (Found) Or (CptForce = 2)
    End Sub

#End Region

#Region "Implementation - Form Loading"
    ''' <summary>
    ''' Loads the grid on the first activation only. The refresh paints the form before the slow
    ''' load under the wait cursor begins.
    ''' </summary>
    Private Sub frmCSAnalyserDetail_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        If GridLoaded = False Then
            '**** Redraw the form before beginning the data input ****
            Me.Refresh()

            Call LoadGrid()
        End If
    End Sub

    ''' <summary>
    ''' Keeps the status panel's designer icon in hIconError and clears the panel, so the icon
    ''' appears only when RefreshStatus passes it back. Captions are loaded here, before LoadGrid
    ''' needs MTransaction.
    ''' </summary>
    Private Sub frmCSAnalyserDetail_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        GridLoaded = False

        hIconError = StatusBar.Panels(0).Icon
        StatusBar.Panels(0).Icon = Nothing

        Call LoadMessage()
        Call InitGrid()
    End Sub

    ''' <summary>
    ''' Drops the keys the caller supplied. Because CSIRef becomes Nothing, CSFromFile reports file
    ''' mode from then on.
    ''' </summary>
    Private Sub frmCSAnalyserDetail_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        CompanyCode = Nothing
        CSIRef = Nothing
    End Sub

    ''' <summary>
    ''' Fills the captions from catalog 6 using the EfrmCSAnalyserDetail numbers. The Close and
    ''' Refresh captions come from the global translator instead.
    ''' </summary>
    Private Sub LoadMessage()
        Text = MMessage.FindMessage(6, EfrmCSAnalyserDetail.ETitle)

        cmdClose.Text = UpgradeSupport.GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EGUIClose)
        cmdNextErr.Text = MMessage.FindMessage(6, EfrmCSAnalyserDetail.EcmdNextErr) & " >"
        cmdPreviousErr.Text = "< " & MMessage.FindMessage(6, EfrmCSAnalyserDetail.EcmdPreviousErr)

        cmdRefresh.Text = UpgradeSupport.GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EGUIRefresh)
        chkCheckInventory.Text = MMessage.FindMessage(6, EfrmCSAnalyserDetail.EchkCheckInventory)

        MTransaction = MMessage.FindMessage(6, EfrmCSAnalyserDetail.ETransaction)
    End Sub

#End Region

#Region "Implementation - Close"
    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
#End Region

#Region "Implementation - Load Grid"
    ''' <summary>
    ''' Runs the full analysis. The descending pass comes first because it creates X and sets nbOp;
    ''' the ascending pass then indexes the rows that pass built. Afterward the open result is
    ''' closed with any error ignored, the buttons are updated, and the status bar shows the finding
    ''' count with the saved icon or is cleared.
    ''' </summary>
    Private Sub LoadGrid()
        Me.Cursor = Cursors.WaitCursor

        Call AnalyseDesc()
        Call AnalyseAsc()

        TDBGrid.Refresh()

        On Error Resume Next
        GetResult().Close()
        On Error GoTo 0

        Call UpdateContext()

        GridLoaded = True

        ' Example: three AddError calls show the found-message followed by " (3)".
        If nbErr > 0 Then
            Call RefreshStatus(MMessage.FindMessage(6, EfrmCSAnalyserDetail.EErrFound) & " (" & CStr(nbErr) & ")", hIconError)
        Else
            Call RefreshStatus("", Nothing)
        End If

        Me.Cursor = Cursors.Default

    End Sub
#End Region

#Region "Implementation - Add/Fill Virtual Transaction"
    Private Sub RefreshStatus(ByVal text As String, ByVal icon As System.Drawing.Icon)
        With StatusBar.Panels(0)
            .Text = text
            .Icon = icon
        End With
    End Sub

    ''' <summary>
    ''' Grows X by one row and writes a header at Index, typed EType_FirstTransaction so that
    ''' styling and AnalyseAsc treat it as a header. In AnalyseDesc, Index is the current last row,
    ''' so the header takes that row and the operation goes into the added row. IRef is shown with
    ''' at least three digits, so 42 becomes "042".
    ''' </summary>
    Private Sub InsertTransaction(ByVal Index As Integer, ByRef IRef As Double)
        nbOp = nbOp + 1
        X.Redim(0, nbOp - 1, 0, NBCOL - 1)
        X.Value(Index, CINDEX) = Index

        X.Value(Index, COPTYPE) = GSale.GDeclaration.EOperation.EType_FirstTransaction
        X.Value(Index, CIREF) = VB6.Format(IRef, "000")
        X.Value(Index, CTICKETCODE) = ""
        X.Value(Index, CAMOUNT) = ""
        X.Value(Index, CDISPLAYTYPE) = ""
        X.Value(Index, CSTATE) = EState.EErrNone
    End Sub

    ''' <summary>
    ''' Builds the header label from MTransaction, a space and the code. When a contract customer is
    ''' given, 22 spaces and the customer in parentheses follow. Example: code 5 with customer K1
    ''' gives the label, " 5", 22 spaces, then "(K1)".
    ''' </summary>
    Private Sub FillTransaction(ByRef Index As Integer, ByRef TransactionCode As Integer, ByRef ContractCustomerCode As String)
        X.Value(Index, CTRANSACTION) = MTransaction & " " & CStr(TransactionCode) & _
                                       IIf(ContractCustomerCode = "", "", Space(22) & "(" & ContractCustomerCode & ")")
    End Sub

#End Region

#Region "Implementation - Analyse"

    ''' <summary>
    ''' First pass, in descending internal-reference order. It creates X empty (upper bound -1 while
    ''' nbOp is 0), binds it, and fills one row per operation with per-row checks. Outside file
    ''' mode, a header row is inserted whenever the transaction code changes, and one more is
    ''' appended at the end. In file mode, header rows come from the data, and payments and sales
    ''' are totalled between them to check the balance.
    ''' </summary>
    Private Sub AnalyseDesc()
        Dim SOperation As New GSale.GSOperation
        Dim Index As Integer
        Dim Found As Boolean
        Dim CCCode As String
        Dim TCode As Integer

        CCCode = ""
        nbOp = 0
        nbErr = 0

        Dim Sum As Double
        Dim Balance As Double

        Sum = 0
        Balance = 0

        X = New GUI.GXArray
        X.Redim(0, nbOp - 1, 0, NBCOL - 1)
        X.BindToGrid(TDBGrid)

        Found = FindFirstSOperation(SOperation, False)

        Do While Found
            ' Resizes to the current nbOp for each record. In file mode nbOp is fixed; otherwise
            ' the read has just raised it.
            X.Redim(0, nbOp - 1, 0, NBCOL - 1)

            ' TCode starts at 0, so the first record gets a header unless its own code is 0. The
            ' header shows the record's IRef + 1 and transaction code + 1, with the contract
            ' customer of the previous ordinary row, which is empty for the first.
            If (Not CSFromFile()) And (SOperation.TransactionCode <> TCode) Then
                Call InsertTransaction(Index, SOperation.InternalRef + 1)
                Call FillTransaction(Index, SOperation.TransactionCode + 1, CCCode)
                TCode = SOperation.TransactionCode
                Index = Index + 1
            End If

            X.Value(Index, CINDEX) = Index

            X.Value(Index, COPTYPE) = SOperation.OperationType
            X.Value(Index, CIREF) = VB6.Format(SOperation.InternalRef, "000")
            ' The amount cell shows Amount plus Difference, formatted in the main currency without
            ' its alpha code.
            X.Value(Index, CAMOUNT) = UpgradeSupport.GDataGDGlobal_definst.GD.MainCurrency.FormatCurrWithoutCodeAlpha(SOperation.Amount.Value + SOperation.Difference.Value)

            X.Value(Index, CDISPLAYTYPE) = Me.GetDisplayType(SOperation.OperationType)

            X.Value(Index, CSTATE) = EState.EErrNone

            ' In file mode, row 0 (the highest reference) must be a transaction-start record;
            ' otherwise it is marked EErrLastTransaction.
            If (Index = 0) And (CSFromFile()) Then
                If SOperation.OperationType <> GSale.GDeclaration.EOperation.EType_FirstTransaction Then
                    AddError(EState.EErrLastTransaction, Index)
                End If
            End If

            ' The totals gathered since the previous start row are compared here: Sum holds
            ' payments and Balance holds sales. Example: sales of 10 and 5 against a payment of 15
            ' pass, while a payment of 12 marks this row EErrBalance. Both totals then reset.
            If (SOperation.OperationType = GSale.GDeclaration.EOperation.EType_FirstTransaction) Then
                Call FillTransaction(Index, SOperation.TransactionCode, SOperation.ContractCustomerCode.Value)

                If Not UpgradeSupport.GBasicGBGlobal_definst.GB.IsDoubleEQ(Sum, Balance) Then
                    Call AddError(EState.EErrBalance, Index)
                End If

                Sum = 0
                Balance = 0
            Else
                X.Value(Index, CTRANSACTION) = SOperation.TicketLabel.Value

                CCCode = SOperation.ContractCustomerCode.Value

                ' Payment rows show the payment type in the ticket column. Other rows show the
                ' ticket code followed by the usage, so code "AB" with usage 2 gives "AB2".
                If (UpgradeSupport.GSaleGSLGlobal_definst.GSL.IsPaymentOperation(SOperation.OperationType)) Then
                    X.Value(Index, CTICKETCODE) = SOperation.PaymentTypeCode.Value
                    X.Value(Index, CPRICEGROUP) = ""
                Else
                    X.Value(Index, CTICKETCODE) = SOperation.TicketCode.Value & CStr(SOperation.Usage)
                    X.Value(Index, CPRICEGROUP) = SOperation.PriceGroupCode.Value
                End If

                If SOperation.MainCurrencyCode.Value = "" Then
                    Call AddError(EState.EErrMainCurrencyCodeMissing, Index)
                End If
                If (SOperation.CurrencyCode.Value = "") Then
                    Call AddError(EState.EErrCurrencyCodeMissing, Index)
                End If
                ' Client and order codes must come paired with their company codes. Each missing
                ' half adds a finding whose comment shows the value that is present.
                If (SOperation.OrderCode.Value <> "") And (SOperation.ClientCode.Value = "") Then
                    Call AddError(EState.EErrClientMissing, Index, "(OrderCode=" & SOperation.OrderCode.Value & _
                                                               ", ClientCode=?)")
                End If
                If (Not String.IsNullOrEmpty(SOperation.ClientCompanyCode.Value)) And String.IsNullOrEmpty(SOperation.ClientCode.Value) Then
                    Call AddError(EState.EErrClientMissing, Index, "(ClientCompanyCode=" & SOperation.ClientCompanyCode.Value & _
                                                               ", ClientCode=?)")
                End If

                If (Not String.IsNullOrEmpty(SOperation.OrderCompanyCode.Value)) And String.IsNullOrEmpty(SOperation.OrderCode.Value) Then
                    Call AddError(EState.ErrOrderCodeMissing, Index, "(OrderCompanyCode=" & SOperation.OrderCompanyCode.Value & _
                                                               ", OrderCode=?)")
                End If

                If (Not String.IsNullOrEmpty(SOperation.OrderCode.Value)) And String.IsNullOrEmpty(SOperation.OrderCompanyCode.Value) Then
                    Call AddError(EState.ErrCompanyCodeMissing, Index, "(OrderCode=" & SOperation.OrderCode.Value & _
                                                               ", OrderCompanyCode=?)")
                End If

                If (Not String.IsNullOrEmpty(SOperation.ClientCode.Value)) And String.IsNullOrEmpty(SOperation.ClientCompanyCode.Value) Then
                    Call AddError(EState.ErrCompanyCodeMissing, Index, "(ClientCode=" & SOperation.ClientCode.Value & _
                                                               ", ClientCompanyCode=?)")
                End If

                ' Inventory lookups run only while the checkbox is ticked when the grid loads;
                ' Refresh reruns them after toggling. Each failed lookup adds a not-found finding.
                If chkCheckInventory.Checked Then
                    If GData.GDataProxy.GetCurrency(SOperation.CompanyCode, SOperation.MainCurrencyCode) Is Nothing Then
                        Call AddError(EState.ErrCurrencyNotFoundInInventory, Index, "(MainCurrencyCode=" & SOperation.MainCurrencyCode.ToString & ")")
                    End If

                    If GData.GDataProxy.GetCurrency(SOperation.CompanyCode, SOperation.CurrencyCode) Is Nothing Then
                        Call AddError(EState.ErrCurrencyNotFoundInInventory, Index, "(CurrencyCode=" & SOperation.CurrencyCode.ToString & ")")
                    End If

                    If (Not String.IsNullOrEmpty(SOperation.ContractCustomerCode.Value)) AndAlso (GData.GDataProxy.GetContractCustomer(SOperation.CompanyCode, SOperation.ContractCustomerCode) Is Nothing) Then
                        Call AddError(EState.ErrContractCustomerNotFoundInInventory, Index, "(ContractCustomerCode=" & SOperation.ContractCustomerCode.Value & ")")
                    End If
                End If

                ' Payments add to Sum and sales add to Balance, each as Amount plus Difference.
                ' The two are compared at the next start row.
                If UpgradeSupport.GSaleGSLGlobal_definst.GSL.IsPaymentOperation(SOperation.OperationType) Then
                    Sum = Sum + SOperation.Amount.Value + SOperation.Difference.Value

                    If SOperation.PaymentTypeCode.Value = "" Then
                        AddError(EState.EErrPaymentTypeMissing, Index)
                    End If
                    ' A term payment needs a contract customer.
                    If SOperation.PaymentTypeCode.Value = UpgradeSupport.GDataGDGlobal_definst.GD.GDConfig.TermPayment_Code.Value And (SOperation.ContractCustomerCode.Value = "") Then
                        AddError(EState.ErrTermPaymentWithoutCC, Index)
                    End If

                    If chkCheckInventory.Checked AndAlso GData.GDataProxy.GetPaymentType(SOperation.CompanyCode, SOperation.PaymentTypeCode) Is Nothing Then
                        Call AddError(EState.ErrPaymentTypeNotFoundInInventory, Index)
                    End If

                ElseIf UpgradeSupport.GSaleGSLGlobal_definst.GSL.IsSaleOperation(SOperation.OperationType) Then

                    Balance = Balance + SOperation.Amount.Value + SOperation.Difference.Value

                    If SOperation.TicketCode.Value = "" Then
                        AddError(EState.EErrTicketCodeMissing, Index)
                    End If

                    If SOperation.TicketCompanyCode.Value = "" Then
                        Call AddError(EState.ErrCompanyCodeMissing, Index, "(TicketCompanyCode)")
                    End If
                    If SOperation.PriceGroupCode.Value = "" Then
                        AddError(EState.EErrPriceGroupeCodeMissing, Index)
                    End If

                    ' Usage must reach the ticket's minimum unit: a minimum of 3 with usage 2 adds
                    ' " (2<3)".
                    If SOperation.TicketMinUnit > SOperation.Usage Then
                        Call AddError(EState.EErrInvalidMinUnitUsage, Index, " (" & CStr(SOperation.Usage) & "<" & CStr(SOperation.TicketMinUnit) & ")")
                    End If
                    If (SOperation.TicketMinUnit < 1) Then
                        Call AddError(EState.EErrInvalidMinUnitValue, Index, " (=" & CStr(SOperation.TicketMinUnit) & ")")
                    End If

                    If chkCheckInventory.Checked AndAlso GData.GDataProxy.GetTicket(SOperation.TicketCompanyCode, SOperation.TicketCode, SOperation.Usage) Is Nothing Then
                        Call AddError(EState.ErrTicketNotFoundInInventory, Index)
                    End If

                    If chkCheckInventory.Checked AndAlso GData.GDataProxy.GetPriceGroup(SOperation.TicketCompanyCode, SOperation.PriceGroupCode) Is Nothing Then
                        Call AddError(EState.ErrPriceGroupNotFoundInInventory, Index)
                    End If

                    ' Price times quantity must equal the amount as judged by IsDoubleEQ, so 12.5
                    ' × 2 against 25 passes.
                    If Not (UpgradeSupport.GBasicGBGlobal_definst.GB.IsDoubleEQ(SOperation.TicketPrice.Value * SOperation.Quantity, SOperation.Amount.Value)) Then
                        Call AddError(EState.ErrInvalidAmounts, Index, String.Format("({0}*{1}<>{2})", SOperation.TicketPrice.Value.ToString, SOperation.Quantity, SOperation.Amount.Value))
                    End If
                End If

                ' Link rows also need a positive link quantity; the RDO queries always supply 1.
                If UpgradeSupport.GSaleGSLGlobal_definst.GSL.IsLinkOperation(SOperation.OperationType) Then
                    If SOperation.LinkQuantity <= 0 Then
                        Call AddError(EState.ErrInvalidLinkQuantity, Index, " (=" & CStr(SOperation.LinkQuantity) & ")")
                    End If
                End If
            End If

            ' A zero quantity leaves the cell blank, as it is for payment rows from the RDO query.
            If SOperation.Quantity <> 0 Then
                X.Value(Index, CQUANTITY) = SOperation.Quantity
            End If

            ' Index advances after the read, so outside file mode it equals nbOp - 1 at the next
            ' Redim.
            Found = FindNextSOperation(GetResult, SOperation)

            Index = Index + 1
        Loop

        ' Appends a closing header at the bottom (lowest references) with IRef 1 and transaction
        ' 1. SOperation still holds the last record that was read successfully.
        If Not CSFromFile() Then
            Call InsertTransaction(nbOp, 1)
            Call FillTransaction(nbOp - 1, 1, SOperation.ContractCustomerCode.Value)
        End If
    End Sub


    ' analyse les enregistrements depuis le dernier BR
    Private Sub AnalyseAsc()
        ' Second pass, in ascending order, walking the grid from its last row upward so that each
        ' record lands on the row AnalyseDesc gave it. It tracks the latest start row's contract
        ' customer and transaction code, and the latest main operation's reference, and checks
        ' later operations against them.
        Dim SOperation As New GSale.GSOperation
        Dim Found As Boolean
        Dim Index As Integer
        Dim CCCode As GBasic.GBString
        Dim OpText As String
        Dim NbOpResult As Integer
        Dim LastBRTransactionCode As Integer

        CCCode = New GBasic.GBString
        OpText = ""
        ' FindFirstSOperation resets nbOp: to 0 and then 1 outside file mode, or to the query's
        ' count in file mode. The first pass's row count is therefore saved here and restored
        ' after the call.
        NbOpResult = nbOp

        ' The descending pass leaves its result open; it is closed before the query runs again.
        On Error Resume Next
        GetResult().Close()
        On Error GoTo 0

        Found = FindFirstSOperation(SOperation, True)
        nbOp = NbOpResult
        Index = nbOp - 1

        Do While Found
            ' Outside file mode, header rows exist only in the grid, so one is stepped over to
            ' keep Index aligned with the record.
            If (Not CSFromFile()) And (X.Value(Index, COPTYPE) = GSale.GDeclaration.EOperation.EType_FirstTransaction) Then
                Index = Index - 1
            End If

            ' In file mode the bottom row, which holds the lowest reference, must be a
            ' transaction-start record.
            If (Index = nbOp - 1) And (CSFromFile()) Then
                If SOperation.OperationType <> GSale.GDeclaration.EOperation.EType_FirstTransaction Then
                    AddError(EState.EErrFirstTransaction, Index)
                End If
            End If

            If SOperation.OperationType = GSale.GDeclaration.EOperation.EType_FirstTransaction Then
                CCCode.Value = SOperation.ContractCustomerCode.Value
                LastBRTransactionCode = SOperation.TransactionCode
            Else
                ' In file mode each operation must carry the contract customer and transaction
                ' code of the latest start row. The comment shows the found and required values
                ' through GetRequired.
                If CSFromFile() And (SOperation.ContractCustomerCode.Value <> CCCode.Value) Then
                    Call AddError(EState.EErrCCCode, Index, GetRequired(SOperation.ContractCustomerCode.VBtoSQL, CCCode.VBtoSQL))
                End If

                If CSFromFile() And (SOperation.TransactionCode <> LastBRTransactionCode) Then
                    Call AddError(EState.EErrTransactionCode, Index, GetRequired(SOperation.TransactionCode, LastBRTransactionCode))
                End If

                ' A main operation's reference is kept as text, and a following link must name it
                ' through MainInternalRef. Example: a main operation 41 followed by a link naming
                ' 41 passes. A link naming 40, or a link that comes before any main operation, is
                ' marked EErrMainLinkTicket.
                If UpgradeSupport.GSaleGSLGlobal_definst.GSL.IsMainOperation(SOperation.OperationType) Then
                    OpText = CStr(SOperation.InternalRef)
                ElseIf UpgradeSupport.GSaleGSLGlobal_definst.GSL.IsLinkOperation(SOperation.OperationType) Then
                    If OpText = "" OrElse SOperation.MainInternalRef <> CDbl(OpText) Then
                        Call AddError(EState.EErrMainLinkTicket, Index)
                    End If
                End If
            End If

            Index = Index - 1

            Found = Me.FindNextSOperation(GetResult, SOperation)
        Loop

        ' Reads in RDO mode raise nbOp again, so the grid row count is put back once more.
        nbOp = NbOpResult

    End Sub

    ''' <summary>
    ''' Records one finding on row i: the catalog-5 message for State plus Comment, appended after
    ''' "; " when the row already has one. CSTATE keeps the latest state, and any value other than
    ''' EErrNone marks the row for styling and navigation.
    ''' </summary>
    Private Sub AddError(ByVal State As EState, ByRef i As Integer, Optional ByRef Comment As String = "")
        Dim MessageError As String

        MessageError = GGlobal.MMessage.FindMessage(5, CShort(State)) & Comment

        If X.Value(i, CSTATE) = EState.EErrNone Then
            X.Value(i, CCOMMENT) = MessageError
        Else
            X.Value(i, CCOMMENT) = X.Value(i, CCOMMENT) & "; " & MessageError
        End If

        X.Value(i, CSTATE) = State
        nbErr = nbErr + 1
    End Sub

    ''' <summary>
    ''' Returns a one- or two-letter code for the type column. Types not listed give an empty cell,
    ''' although the styling handler still colors some of them.
    ''' </summary>
    Private Function GetDisplayType(ByRef OpType As GSale.GDeclaration.EOperation) As String
        Select Case OpType
            Case GSale.GDeclaration.EOperation.EType_Sale
                GetDisplayType = "V"

            Case GSale.GDeclaration.EOperation.EType_Deposit, GSale.GDeclaration.EOperation.EType_Withdraw
                GetDisplayType = "R"
            Case GSale.GDeclaration.EOperation.EType_PayCreditCustomer
                GetDisplayType = "C"

            Case GSale.GDeclaration.EOperation.EType_CancelOrderSale
                GetDisplayType = "AC"

            Case GSale.GDeclaration.EOperation.EType_ExemptedSale
                GetDisplayType = "AV"

            Case Else
                GetDisplayType = ""
        End Select
    End Function

#End Region

#Region "Implementation - Database Access"
    ''' <summary>
    ''' Copies one record into SOperation by column name. Late binding lets the same code read a DAO
    ''' Recordset or a GMDBResultSet, so both queries alias their columns to the same names, such as
    ''' IRef, Usage, Quantity and MainInternalRef. Text-like fields go through SQLToVB, and a null
    ''' MainInternalRef becomes 0.
    ''' </summary>
    Private Sub InitSOperation(ByRef MyResult As Object, ByRef SOperation As GSale.GSOperation)

        SOperation.CompanyCode.SQLToVB(MyResult("CompanyCode").Value)
        SOperation.InternalRef = MyResult("IRef").value
        SOperation.TransactionCode = MyResult("TransactionCode").Value
        SOperation.OperationType = MyResult("OperationType").Value
        SOperation.ContractCustomerCode.SQLToVB(MyResult("ContractCustomerCode").Value)
        SOperation.ClientCompanyCode.SQLToVB(MyResult("ClientCompanyCode").Value)
        SOperation.ClientCode.SQLToVB(MyResult("ClientCode").Value)
        SOperation.OrderCompanyCode.SQLToVB(MyResult("OrderCompanyCode").Value)
        SOperation.OrderCode.SQLToVB(MyResult("OrderCode").Value)
        SOperation.PriceGroupCode.SQLToVB(MyResult("PriceGroupCode").Value)
        SOperation.TicketCompanyCode.SQLToVB(MyResult("TicketCompanyCode").Value)
        SOperation.TicketCode.SQLToVB(MyResult("TicketCode").Value)
        SOperation.TicketLabel.SQLToVB(MyResult("TicketLabel").Value)
        SOperation.TicketMinUnit = MyResult("TicketMinUnit").Value
        SOperation.TicketPrice.SQLToVB(MyResult("TicketPrice").value)
        SOperation.Quantity = MyResult("Quantity").Value
        SOperation.Amount.Value = MyResult("Amount").Value
        SOperation.Difference.Value = MyResult("Difference").Value
        SOperation.Usage = MyResult("Usage").Value
        SOperation.LinkQuantity = MyResult("LinkQuantity").Value
        If Not IsDBNull(MyResult("MainInternalRef").Value) Then
            SOperation.MainInternalRef = MyResult("MainInternalRef").Value
        Else
            SOperation.MainInternalRef = 0
        End If
        SOperation.PaymentTypeCode.SQLToVB(MyResult("PaymentTypeCode").Value)
        SOperation.CurrencyCode.SQLToVB(MyResult("CurrencyCode").Value)
        SOperation.MainCurrencyCode.SQLToVB(MyResult("MainCurrencyCode").Value)
    End Sub

    ''' <summary>
    ''' File-mode query over SOperation for the company, in the order asked for. The query call
    ''' receives nbOp, which the code then treats as the row count: zero means there is no first
    ''' record, and the function returns False. A failed query shows GSL.Error and returns False.
    ''' </summary>
    Public Function FindFirstSOperationDAO(ByRef SOperation As GSale.GSOperation, ByRef Asc_Renamed As Boolean) As Boolean

        Dim SqlStr As String

        FindFirstSOperationDAO = True

        SqlStr = "SELECT InternalRef as IRef,CompanyCode, TransactionCode,SCashState_InternalRef,CashDeskCode,CashDeskModelCode,"
        SqlStr = SqlStr & "UserCode,OperationType,OperationDate,CompanyCode,TicketCompanyCode,ContractCustomerCode,"
        SqlStr = SqlStr & "Voucher,PriceGroupCode,NumberOfPrinted,TicketCompanyCode,TicketCode,TicketLabel,TicketMinUnit,Usage,"
        SqlStr = SqlStr & "Quantity,LinkQuantity,NumFirstTicket,NumControlTicket,Label,StartValidityDate,"
        SqlStr = SqlStr & "EndValidityDate,MainInternalRef,PaymentInternalRef,PaymentTypeCode,CurrencyCode,"
        SqlStr = SqlStr & "MainCurrencyCode,CurrencyTicketPrice,TicketPrice,Amount,CurrencyAmount,Difference,"
        SqlStr = SqlStr & "NumberOfDuplicate,TaxRate,DiscountRate,AmountLabel,Deposit,RealNumberOfPrinted,"
        SqlStr = SqlStr & "RealNumberOfDuplicate,ClientCompanyCode,ClientCode,OrderCompanyCode,OrderCode,LinkQuantity"
        SqlStr = SqlStr & " FROM SOperation"
        SqlStr = SqlStr & " WHERE CompanyCode" & CompanyCode.VBtoSQLEgal
        SqlStr = SqlStr & " ORDER BY InternalRef " & IIf(Asc_Renamed, "ASC", "DESC")

        FindFirstSOperationDAO = UpgradeSupport.GSaleGSLGlobal_definst.GSL.ExecuteQueryWithResult(SqlStr, resultDAO, nbOp)

        If FindFirstSOperationDAO Then
            If nbOp Then
                InitSOperation(resultDAO, SOperation)
            Else
                FindFirstSOperationDAO = False
            End If
        Else
            GUI.GErrorMessage.Display(UpgradeSupport.GSaleGSLGlobal_definst.GSL.Error, True, "")
        End If

    End Function

    ''' <summary>
    ''' Advances an open result and loads the next record. It returns False for Nothing, for a
    ''' result already at EOF, or when MoveNext reaches EOF. Only a GMDBResultSet raises nbOp,
    ''' because that path has no record count.
    ''' </summary>
    Public Function FindNextSOperation(ByRef result As Object, ByRef SOperation As GSale.GSOperation) As Boolean
        FindNextSOperation = Not (result Is Nothing)

        If FindNextSOperation Then
            FindNextSOperation = Not result.EOF
        End If

        If FindNextSOperation Then
            result.MoveNext()
        End If

        If FindNextSOperation Then
            FindNextSOperation = Not result.EOF
        End If

        If FindNextSOperation Then
            InitSOperation(result, SOperation)
            If TypeOf result Is GBasic.GMDBResultSet Then
                nbOp = nbOp + 1
            End If
        End If
    End Function

#End Region

#Region "Implementation - Fetch Style"
    ''' <summary>
    ''' Colors each cell as the grid draws it. Header rows get one fixed color, the type column is
    ''' colored by operation type, and the other cells of ordinary rows get a light background. Rows
    ''' with a finding get red text, and header rows with a finding also get a darker background.
    ''' </summary>
    Private Sub TDBGrid_FetchCellStyle(ByVal eventSender As System.Object, ByVal eventArgs As C1.Win.C1TrueDBGrid.FetchCellStyleEventArgs) Handles TDBGrid.FetchCellStyle
        ' Rows whose type is DBNull keep the default style.
        If TypeOf (X.Value(eventArgs.Row, COPTYPE)) Is System.DBNull Then
            Exit Sub
        End If

        If X.Value(eventArgs.Row, COPTYPE) = GSale.GDeclaration.EOperation.EType_FirstTransaction Then
            eventArgs.CellStyle.BackColor = System.Drawing.Color.FromArgb(CType(17, Byte), CType(145, Byte), CType(177, Byte))
        End If

        If eventArgs.Col = CDISPLAYTYPE Then
            Select Case X.Value(eventArgs.Row, COPTYPE)
                Case GSale.GDeclaration.EOperation.EType_Sale
                    eventArgs.CellStyle.BackColor = System.Drawing.Color.FromArgb(CType(183, Byte), CType(183, Byte), CType(255, Byte))
                Case GSale.GDeclaration.EOperation.EType_ExchangeSale
                    eventArgs.CellStyle.BackColor = System.Drawing.Color.FromArgb(CType(98, Byte), CType(98, Byte), CType(255, Byte))
                Case GSale.GDeclaration.EOperation.EType_Deposit, GSale.GDeclaration.EOperation.EType_Withdraw
                    eventArgs.CellStyle.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(128, Byte), CType(239, Byte))
                Case GSale.GDeclaration.EOperation.EType_ExemptedSale
                    eventArgs.CellStyle.BackColor = System.Drawing.Color.FromArgb(CType(240, Byte), CType(242, Byte), CType(177, Byte))
                Case GSale.GDeclaration.EOperation.EType_OrderExchangeSale
                    eventArgs.CellStyle.BackColor = System.Drawing.Color.FromArgb(CType(245, Byte), CType(238, Byte), CType(129, Byte))
                Case GSale.GDeclaration.EOperation.EType_PayCreditCustomer
                    eventArgs.CellStyle.BackColor = System.Drawing.Color.FromArgb(CType(183, Byte), CType(255, Byte), CType(183, Byte))
                Case GSale.GDeclaration.EOperation.EType_VoucherSale
                    eventArgs.CellStyle.BackColor = System.Drawing.Color.FromArgb(CType(100, Byte), CType(200, Byte), CType(100, Byte))
                Case GSale.GDeclaration.EOperation.EType_CancelSale
                    eventArgs.CellStyle.BackColor = System.Drawing.Color.FromArgb(CType(132, Byte), CType(98, Byte), CType(147, Byte))
                Case GSale.GDeclaration.EOperation.EType_CancelOrderSale
                    eventArgs.CellStyle.BackColor = System.Drawing.Color.FromArgb(CType(167, Byte), CType(140, Byte), CType(179, Byte))
            End Select

        Else
            If X.Value(eventArgs.Row, COPTYPE) <> GSale.GDeclaration.EOperation.EType_FirstTransaction Then
                eventArgs.CellStyle.BackColor = System.Drawing.Color.FromArgb(CType(244, Byte), CType(243, Byte), CType(242, Byte))
            End If
        End If

        If (X.Value(eventArgs.Row, CSTATE) <> EState.EErrNone) Then
            If (X.Value(eventArgs.Row, COPTYPE) = GSale.GDeclaration.EOperation.EType_FirstTransaction) Then
                eventArgs.CellStyle.BackColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(90, Byte), CType(122, Byte))
            End If
            eventArgs.CellStyle.ForeColor = System.Drawing.Color.Red
        End If
    End Sub

#End Region

#Region "Implementation - Update Context"
    Private Sub UpdateContext()
        ' Navigation needs at least one row and at least one finding.
        cmdNextErr.Enabled = (nbOp > 0) And (nbErr > 0)
        cmdPreviousErr.Enabled = (nbOp > 0) And (nbErr > 0)
    End Sub
#End Region

#Region "Implementation - Utils"
    ''' <summary>
    ''' Formats found versus required values for a finding comment. Value " 12" with required value
    ''' "10" gives " (=12 ; 10 " followed by the required-label and ")".
    ''' </summary>
    Private Function GetRequired(ByRef Value As String, ByRef RequiredValue As String) As String
        Return " (=" & Trim(Value) & " ; " & RequiredValue & " " & MMessage.FindMessage(6, EfrmCSAnalyserDetail.ERequired) & ")"
    End Function

#End Region

#Region "Implementation - Find Operation Depending of the dataBase target"
    ''' <summary>
    ''' Chooses the query by mode: DAO over SOperation in file mode, otherwise the union query for
    ''' CSIRef.
    ''' </summary>
    Private Function FindFirstSOperation(ByRef SOperation As GSale.GSOperation, ByRef Asc_Renamed As Boolean) As Boolean
        If CSFromFile() Then
            Return FindFirstSOperationDAO(SOperation, Asc_Renamed)
        Else
            Return FindFirstSOperationRDO(SOperation, Asc_Renamed)
        End If
    End Function

    ''' <summary>
    ''' Moves to the last record and loads it. It returns False only when the result is Nothing.
    ''' </summary>
    Public Function FindLastSOperation(ByRef result As Object, ByRef SOperation As GSale.GSOperation) As Boolean
        FindLastSOperation = Not (result Is Nothing)

        If FindLastSOperation Then
            result.MoveLast()
            Call InitSOperation(result, SOperation)
        End If
    End Function
#End Region

#Region "RDO Find"
    ''' <summary>
    ''' Builds one query from three SELECTs over the sale, order and payment operations of cash
    ''' state CSIRef, each joined to CashState by internal reference and company. Columns a table
    ''' lacks are filled with NULL, 0 or 1 so that the branches line up by position. UNION takes
    ''' column names from the first SELECT, which is why later branches need not alias IRef or
    ''' TicketPrice. TicketLabel is always NULL here.
    ''' </summary>
    Private Function FindFirstSOperationRDO(ByRef SOperation As GSale.GSOperation, ByRef Asc_Renamed As Boolean) As Boolean
        Dim SqlStr As String

        nbOp = 0

        SqlStr = "("
        SqlStr = SqlStr & "SELECT CS.InternalRef,"
        SqlStr = SqlStr & "SO.InternalRef as IRef,"
        SqlStr = SqlStr & "SO.MSaleOperation_InternalRef as MainInternalRef,"
        SqlStr = SqlStr & "SO.TransactionCode,"
        SqlStr = SqlStr & "SO.CompanyCode,"
        SqlStr = SqlStr & "SO.OperationType,"
        SqlStr = SqlStr & "SO.OperationDate,"
        SqlStr = SqlStr & "SO.TicketCompanyCode,"
        SqlStr = SqlStr & "SO.TicketCode,"
        SqlStr = SqlStr & "SO.TicketMinUnit,"
        SqlStr = SqlStr & "SO.TicketUsage as Usage,"
        SqlStr = SqlStr & "NULL as TicketLabel,"
        SqlStr = SqlStr & "NULL as PaymentTypeCode,"
        SqlStr = SqlStr & "SO.PriceGroupCode,"
        SqlStr = SqlStr & "SO.MainCurrencyCode,"
        SqlStr = SqlStr & "SO.Ticketprice,"
        SqlStr = SqlStr & "SO.Amount,"
        SqlStr = SqlStr & "SO.TicketQuantity as Quantity,"
        SqlStr = SqlStr & "SO.Difference,"
        SqlStr = SqlStr & "SO.CurrencyCode,"
        SqlStr = SqlStr & "SO.CurrencyAmount,"
        SqlStr = SqlStr & "SO.ContractCustomerCompanyCode,"
        SqlStr = SqlStr & "SO.ContractCustomerCode,"
        SqlStr = SqlStr & "SO.Voucher,"
        SqlStr = SqlStr & "SO.OrderCompanyCode,"
        SqlStr = SqlStr & "SO.OrderCode,"
        SqlStr = SqlStr & "1 as LinkQuantity,"
        SqlStr = SqlStr & "SO.ClientCompanyCode,"
        SqlStr = SqlStr & "SO.ClientCode"
        SqlStr = SqlStr & " FROM CashState as CS, SaleOperation as SO"
        SqlStr = SqlStr & " WHERE CS.InternalRef" & CSIRef.VBtoSQLEgal
        SqlStr = SqlStr & " AND CS.InternalRef = SO.CashState_InternalRef"
        SqlStr = SqlStr & " AND CS.CompanyCode = SO.CompanyCode"
        SqlStr = SqlStr & ")"

        SqlStr = SqlStr & "UNION"

        SqlStr = SqlStr & "("
        SqlStr = SqlStr & "SELECT CS.InternalRef,"
        SqlStr = SqlStr & "OO.InternalRef,"
        SqlStr = SqlStr & "OO.MOrderOperation_InternalRef as MainInternalRef,"
        SqlStr = SqlStr & "OO.TransactionCode,"
        SqlStr = SqlStr & "OO.CompanyCode,"
        SqlStr = SqlStr & "OO.OperationType,"
        SqlStr = SqlStr & "OO.OperationDate,"
        SqlStr = SqlStr & "OO.TicketCompanyCode,"
        SqlStr = SqlStr & "OO.TicketCode,"
        SqlStr = SqlStr & "OO.TicketMinUnit,"
        SqlStr = SqlStr & "OO.TicketUsage as Usage,"
        SqlStr = SqlStr & "NULL as TicketLabel,"
        SqlStr = SqlStr & "NULL as PaymentTypeCode,"
        SqlStr = SqlStr & "OO.PriceGroupCode,"
        SqlStr = SqlStr & "OO.MainCurrencyCode,"
        SqlStr = SqlStr & "OO.Ticketprice,"
        SqlStr = SqlStr & "OO.Amount,"
        SqlStr = SqlStr & "OO.TicketQuantity as Quantity,"
        SqlStr = SqlStr & "OO.Difference,"
        SqlStr = SqlStr & "OO.CurrencyCode,"
        SqlStr = SqlStr & "OO.CurrencyAmount,"
        SqlStr = SqlStr & "OO.ContractCustomerCompanyCode,"
        SqlStr = SqlStr & "OO.ContractCustomerCode,"
        SqlStr = SqlStr & "OO.Voucher,"
        SqlStr = SqlStr & "OO.OrderCompanyCode,"
        SqlStr = SqlStr & "OO.OrderCode,"
        SqlStr = SqlStr & "1 as LinkQuantity,"
        SqlStr = SqlStr & "OO.ClientCompanyCode,"
        SqlStr = SqlStr & "OO.ClientCode"
        SqlStr = SqlStr & " FROM CashState as CS, OrderOperation as OO"
        SqlStr = SqlStr & " WHERE CS.InternalRef" & CSIRef.VBtoSQLEgal
        SqlStr = SqlStr & " AND CS.InternalRef = OO.CashState_InternalRef"
        SqlStr = SqlStr & " AND CS.CompanyCode = OO.CompanyCode"
        SqlStr = SqlStr & ")"

        SqlStr = SqlStr & "UNION"

        SqlStr = SqlStr & "("
        SqlStr = SqlStr & "SELECT CS.InternalRef,"
        SqlStr = SqlStr & "PO.InternalRef,"
        SqlStr = SqlStr & "0 as MainInternalRef,"
        SqlStr = SqlStr & "PO.TransactionCode,"
        SqlStr = SqlStr & "PO.CompanyCode,"
        SqlStr = SqlStr & "PO.OperationType,"
        SqlStr = SqlStr & "PO.OperationDate,"
        SqlStr = SqlStr & "NULL as TicketCompanyCode,"
        SqlStr = SqlStr & "NULL as TicketCode,"
        SqlStr = SqlStr & "0 as TicketMinUnit,"
        SqlStr = SqlStr & "0 as Usage,"
        SqlStr = SqlStr & "NULL as TicketLabel,"
        SqlStr = SqlStr & "PO.PaymentTypeCode,"
        SqlStr = SqlStr & "NULL as PriceGroupCode,"
        SqlStr = SqlStr & "PO.MainCurrencyCode,"
        SqlStr = SqlStr & "0,"
        SqlStr = SqlStr & "PO.Amount,"
        SqlStr = SqlStr & "0 as Quantity,"
        SqlStr = SqlStr & "PO.Difference,"
        SqlStr = SqlStr & "PO.CurrencyCode,"
        SqlStr = SqlStr & "PO.CurrencyAmount,"
        SqlStr = SqlStr & "PO.ContractCustomerCompanyCode,"
        SqlStr = SqlStr & "PO.ContractCustomerCode,"
        SqlStr = SqlStr & "PO.Voucher,"
        SqlStr = SqlStr & "NULL as OrderCompanyCode,"
        SqlStr = SqlStr & "NULL as OrderCode,"
        SqlStr = SqlStr & "1 as LinkQuantity,"
        SqlStr = SqlStr & "PO.ClientCompanyCode,"
        SqlStr = SqlStr & "PO.ClientCode"
        SqlStr = SqlStr & " FROM CashState as CS, PaymentOperation as PO"
        SqlStr = SqlStr & " WHERE CS.InternalRef" & CSIRef.VBtoSQLEgal
        SqlStr = SqlStr & " AND CS.CompanyCode=PO.CompanyCode"
        SqlStr = SqlStr & " AND CS.InternalRef=PO.CashState_InternalRef"
        SqlStr = SqlStr & ")"

        ' order by marche possible seulement au debut ou a la fin
        SqlStr = SqlStr & " ORDER BY IRef " & IIf(Asc_Renamed, "ASC", "DESC")

        ' This call returns no row count, so nbOp is counted by hand, starting at 1 for the first
        ' record.
        FindFirstSOperationRDO = UpgradeSupport.GAccountGAGlobal_definst.GA.ExecuteQueryWithResultNoNbr(SqlStr, resultRDO)

        If FindFirstSOperationRDO Then
            FindFirstSOperationRDO = Not resultRDO.EOF
            If FindFirstSOperationRDO Then
                Call InitSOperation(resultRDO, SOperation)
                nbOp = nbOp + 1
            End If
        Else
            GUI.GErrorMessage.Display(UpgradeSupport.GSaleGSLGlobal_definst.GSL.Error, True, "")
        End If
    End Function

    ''' <summary>
    ''' Returns the open result for the current mode; both readers use it late-bound.
    ''' </summary>
    Private Function GetResult() As Object
        If CSFromFile() Then
            Return resultDAO
        Else
            Return resultRDO
        End If
    End Function

    ''' <summary>
    ''' File mode means no cash-state reference was given.
    ''' </summary>
    Private Function CSFromFile() As Boolean
        Return (CSIRef Is Nothing)
    End Function

    ''' <summary>
    ''' Rebuilds X and reruns both passes, picking up the current state of the inventory checkbox.
    ''' </summary>
    Private Sub cmdRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRefresh.Click
        Call LoadGrid()
    End Sub
#End Region

#End Region

End Class
