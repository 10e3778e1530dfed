Imports GBasic

Namespace GSale

    ''' <summary>
    ''' GSale's global services. The shared sale database (GSale.mdb, the data source named by
    ''' GPath\INI\GSale.ini [Database] GSale) holds the shifts of every cash desk; the shift files
    ''' GPath\DB\&lt;company&gt;\&lt;yyyymmdd&gt;\&lt;Company&gt;-&lt;User&gt;-&lt;Model&gt;-&lt;Desk&gt;-&lt;Pos&gt;.mdb (the open
    ''' shift of a cash desk: GPath\DB\&lt;company&gt;\&lt;Company&gt;-&lt;User&gt;-&lt;Model&gt;-&lt;Desk&gt;.mdb) hold one
    ''' shift each: tables SCashState and SOperation. One shift file at a time is open: SCashState is its
    ''' cash state. Every way the parts reach GSL gives the one shared object. Failures fill GB.Error.
    ''' </summary>
    Public Class GSLGlobal
        Inherits GDBGlobal

        Private Shared ReadOnly mGSL As New GSLGlobal

        Public Shared ReadOnly Property GSL() As GSLGlobal
            Get
                Return mGSL
            End Get
        End Property

        ''' <summary>The lock flag of a cash state's Status (see GSCashState).</summary>
        Private Const StatusLocked As Short = 1

        Private mShift As GMDBDAO
        Private mSCashState As GSCashState

        Public Sub New()
            MyBase.New("GSale", False)
        End Sub

        ''' <summary>Starts GB when it has not been started, then opens the shared sale database.</summary>
        Public Function Init() As Boolean
            If Not GBGlobal.GB.Initialized AndAlso Not GBGlobal.GB.Init() Then Return False
            If InitDB("") Then Return True
            GetDSN() ' an unknown data source fills GB.Error
            Return False
        End Function

        ''' <summary>The cash state of the open shift file.</summary>
        Public ReadOnly Property SCashState() As GSCashState
            Get
                Return mSCashState
            End Get
        End Property

        ' ---- the shared sale database -------------------------------------------------------

        ''' <summary>Empties the shared sale data; with GCommit in one transaction.</summary>
        Public Function ResetSharedDB(ByVal GCommit As Boolean) As Boolean
            Return ResetShared("", GCommit)
        End Function

        ''' <summary>Removes the shared sale data of one cash desk of a company; with GCommit in one transaction.</summary>
        Public Function ResetSharedDBForCashDesk(ByVal companyCode As String, ByVal cashDeskCode As String, ByVal GCommit As Boolean) As Boolean
            Return ResetShared(" WHERE CompanyCode=@p0 AND CashDeskCode=@p1", GCommit, companyCode, cashDeskCode)
        End Function

        Private Function ResetShared(ByVal where As String, ByVal GCommit As Boolean, ByVal ParamArray values As Object()) As Boolean
            Dim base As GMDB = DB
            If base Is Nothing Then Return False
            If GCommit AndAlso Not base.BeginTransaction() Then Return False
            Dim ok As Boolean = base.Execute("DELETE FROM SOperation" & where, values) AndAlso base.Execute("DELETE FROM SCashState" & where, values)
            If GCommit Then base.EndTransaction(ok)
            Return ok
        End Function

        ' ---- shift files ----------------------------------------------------------------------

        ''' <summary>Opens the shift file at path and reads its cash state (SCashState).</summary>
        Public Function GetSCashStateFromFile(ByVal path As String) As Boolean
            DisconnectSCashState()
            Dim state As New GSCashState
            Dim shiftDB As GMDBDAO = OpenShift(path, state)
            If shiftDB Is Nothing Then Return False
            mShift = shiftDB
            mSCashState = state
            Return True
        End Function

        ''' <summary>Opens the shift file of a stopped shift, named by its company, accounting date, user, cash desk model, cash desk and position.</summary>
        Public Function GetSCashState(ByRef companyCode As GBString, ByRef accountingDate As GBDate, ByRef userCode As GBString, ByRef cashDeskModelCode As GBString, ByRef cashDeskCode As GBString, ByVal positionNumber As Short) As Boolean
            Dim path As String = CompanyFolder(companyCode) & "\" & accountingDate.Value.ToString("yyyyMMdd") & "\" & String.Join("-", Trim(companyCode.Value), Trim(userCode.Value), Trim(cashDeskModelCode.Value), Trim(cashDeskCode.Value), CStr(positionNumber)) & ".mdb"
            If Not GBGlobal.GB.FileIsAccessible(path) Then
                DisconnectSCashState()
                [Error].InitWithString("Shift file not found.", GBasic.GDeclaration.EErrorLevel.EError, "GSLGlobal", "GetSCashState", path)
                Return False
            End If
            Return GetSCashStateFromFile(path)
        End Function

        ''' <summary>
        ''' Finds the first shift of the company whose accounting date is that of d (open shifts and
        ''' stopped ones), reading it into cashState; with connect its file stays open. where keeps the
        ''' place the search has reached, for FindNextSCashStateWithDate.
        ''' </summary>
        Public Function FindFirstSCashStateWithDate(ByRef companyCode As GBString, ByRef d As GBDate, ByVal connect As Boolean, ByRef where As String, ByRef cashState As GSCashState) As Boolean
            where = ""
            Return FindNextSCashStateWithDate(companyCode, d, connect, where, cashState)
        End Function

        ''' <summary>Finds the next shift after the one where stands at; False when there is none left.</summary>
        Public Function FindNextSCashStateWithDate(ByRef companyCode As GBString, ByRef d As GBDate, ByVal connect As Boolean, ByRef where As String, ByRef cashState As GSCashState) As Boolean
            If connect Then DisconnectSCashState()
            Dim mask As String = Trim(companyCode.Value) & "-*.mdb"
            Dim files As List(Of String) = GDirectory.ListFiles(CompanyFolder(companyCode), mask, False)
            files.AddRange(GDirectory.ListFiles(CompanyFolder(companyCode) & "\" & d.Value.ToString("yyyyMMdd"), mask, False))
            files.Sort(StringComparer.Ordinal)
            For Each file As String In files
                If String.CompareOrdinal(file, where) <= 0 Then Continue For
                Dim state As New GSCashState
                Dim shiftDB As GMDBDAO = OpenShift(file, state)
                If shiftDB Is Nothing OrElse state.AccountingDate.Value.Date <> d.Value.Date Then
                    If shiftDB IsNot Nothing Then shiftDB.Dispose()
                    Continue For
                End If
                where = file
                cashState = state
                If connect Then
                    mShift = shiftDB
                    mSCashState = state
                Else
                    shiftDB.Dispose()
                End If
                Return True
            Next
            where = ""
            Return False
        End Function

        ''' <summary>Closes the open shift file.</summary>
        Public Sub DisconnectSCashState()
            If mShift IsNot Nothing Then mShift.Dispose()
            mShift = Nothing
        End Sub

        ''' <summary>Clears the lock flag of the open shift file's cash state.</summary>
        Public Function UnLockAll() As Boolean
            If Not ShiftIsOpen("UnLockAll") Then Return False
            If (mSCashState.Status And StatusLocked) = 0 Then Return True
            Dim status As Short = mSCashState.Status And Not StatusLocked
            If Not mShift.Execute("UPDATE SCashState SET Status=@p0 WHERE CompanyCode=@p1 AND InternalRef=@p2", status, mSCashState.CompanyCode.Value, mSCashState.InternalRef.Value) Then Return False
            mSCashState.Status = status
            Return True
        End Function

        ''' <summary>Runs a query on the open shift file (Jet SQL); Nbr is the number of rows.</summary>
        Public Overloads Function ExecuteQueryWithResult(ByVal RQuery As String, ByRef Rs As DAO.Recordset, ByRef Nbr As Integer) As Boolean
            If Not ShiftIsOpen("ExecuteQueryWithResult") Then Return False
            Return mShift.ExecuteQueryWithResult(RQuery, Rs, Nbr)
        End Function

        ''' <summary>
        ''' The turnover of the open shift: in turnOver the sum of Amount + Difference (main currency)
        ''' of its sales that make the turnover, in secondTurnOver the part of them taken in the second
        ''' currency (their CurrencyAmount). withCancellations also counts the cancellations.
        ''' </summary>
        Public Function CalculateTurnOver(ByVal mainCurrency As GData.GCurrency, ByVal secondCurrency As GData.GCurrency, ByRef turnOver As Double, ByRef secondTurnOver As Double, ByVal withCancellations As Boolean) As Boolean
            turnOver = 0
            secondTurnOver = 0
            If Not ShiftIsOpen("CalculateTurnOver") Then Return False
            Dim rows As DataTable = mShift.Query("SELECT OperationType, Amount, Difference, CurrencyCode, CurrencyAmount FROM SOperation WHERE SCashState_InternalRef=@p0", mSCashState.InternalRef.Value)
            If rows Is Nothing Then Return False
            For Each row As DataRow In rows.Rows
                Dim type As GDeclaration.EOperation = CType(Val(row("OperationType") & ""), GDeclaration.EOperation)
                If IsTurnOverOperation(type) OrElse (withCancellations AndAlso (type = GDeclaration.EOperation.EType_CancelSale OrElse type = GDeclaration.EOperation.EType_CancelOrderSale)) Then
                    turnOver += Number(row("Amount")) + Number(row("Difference"))
                    If secondCurrency IsNot Nothing AndAlso secondCurrency.Code.Value <> "" AndAlso Trim(GBString.ConvertFromSQL(row("CurrencyCode"))) = Trim(secondCurrency.Code.Value) Then
                        secondTurnOver += Number(row("CurrencyAmount"))
                    End If
                End If
            Next
            Return True
        End Function

        ''' <summary>
        ''' Reads a shift file's name (with or without its folder and extension)
        ''' &lt;Company&gt;-&lt;User&gt;-&lt;Model&gt;-&lt;Desk&gt;-&lt;Pos&gt;; False when it has not these five parts.
        ''' </summary>
        Public Function UnCodeFileName(ByVal fileName As String, ByRef companyCode As GBString, ByRef userCode As GBString, ByRef cashDeskModelCode As GBString, ByRef cashDeskCode As GBString, ByRef positionNumber As Short) As Boolean
            Dim name As String = IO.Path.GetFileNameWithoutExtension(GGBasic.NativePath(fileName))
            Dim parts() As String = name.Split("-"c)
            If parts.Length <> 5 Then
                [Error].InitWithString("Not the name of a shift file.", GBasic.GDeclaration.EErrorLevel.EError, "GSLGlobal", "UnCodeFileName", fileName)
                Return False
            End If
            If companyCode Is Nothing Then companyCode = New GBString
            If userCode Is Nothing Then userCode = New GBString
            If cashDeskModelCode Is Nothing Then cashDeskModelCode = New GBString
            If cashDeskCode Is Nothing Then cashDeskCode = New GBString
            companyCode.Value = parts(0)
            userCode.Value = parts(1)
            cashDeskModelCode.Value = parts(2)
            cashDeskCode.Value = parts(3)
            positionNumber = CShort(Val(parts(4)))
            Return True
        End Function

        ' ---- kinds of operations ----------------------------------------------------------------

        Public Function IsPaymentOperation(ByVal type As GDeclaration.EOperation) As Boolean
            Select Case type
                Case GDeclaration.EOperation.EType_Deposit, GDeclaration.EOperation.EType_Withdraw, GDeclaration.EOperation.EType_PayCreditCustomer
                    Return True
            End Select
            Return False
        End Function

        ''' <summary>The sales (the cancellations included): rows with a ticket and a price group.</summary>
        Public Function IsSaleOperation(ByVal type As GDeclaration.EOperation) As Boolean
            Return IsTurnOverOperation(type) OrElse type = GDeclaration.EOperation.EType_CancelSale OrElse type = GDeclaration.EOperation.EType_CancelOrderSale
        End Function

        ''' <summary>A ticket given with a main sale: it names the main sale (MainInternalRef).</summary>
        Public Function IsLinkOperation(ByVal type As GDeclaration.EOperation) As Boolean
            Return type = GDeclaration.EOperation.EType_ExemptedSale
        End Function

        ''' <summary>A sale that the link operations after it may name.</summary>
        Public Function IsMainOperation(ByVal type As GDeclaration.EOperation) As Boolean
            Return IsTurnOverOperation(type) AndAlso Not IsLinkOperation(type)
        End Function

        Private Shared Function IsTurnOverOperation(ByVal type As GDeclaration.EOperation) As Boolean
            Select Case type
                Case GDeclaration.EOperation.EType_Sale, GDeclaration.EOperation.EType_ExchangeSale, GDeclaration.EOperation.EType_OrderExchangeSale, GDeclaration.EOperation.EType_VoucherSale, GDeclaration.EOperation.EType_ExemptedSale
                    Return True
            End Select
            Return False
        End Function

        ' ---- helpers ------------------------------------------------------------------------------

        Private Shared Function CompanyFolder(ByVal companyCode As GBString) As String
            Return GBGlobal.GB.GPath & "\DB\" & Trim(companyCode.Value)
        End Function

        Private Function ShiftIsOpen(ByVal method As String) As Boolean
            If mShift IsNot Nothing Then Return True
            [Error].InitWithString("No shift file is open.", GBasic.GDeclaration.EErrorLevel.EError, "GSLGlobal", method)
            Return False
        End Function

        ''' <summary>Opens a shift file and reads its cash state into state; Nothing (GB.Error filled) when it cannot.</summary>
        Private Function OpenShift(ByVal path As String, ByVal state As GSCashState) As GMDBDAO
            Dim shiftDB As New GMDBDAO
            Dim rs As DAO.Recordset = Nothing
            Dim n As Integer
            If Not shiftDB.Init(path) OrElse Not shiftDB.ExecuteQueryWithResult("SELECT CompanyCode, InternalRef, UserCode, CashDeskCode, CashDeskModelCode, PositionNumber, AccountingDate, CreationDate, Status, NumFirstTicket, NumLastTicket FROM SCashState", rs, n) Then
                shiftDB.Dispose()
                Return Nothing
            End If
            If n = 0 Then
                shiftDB.Dispose()
                [Error].InitWithString("The shift file holds no cash state.", GBasic.GDeclaration.EErrorLevel.EError, "GSLGlobal", "OpenShift", path)
                Return Nothing
            End If
            state.CompanyCode.SQLToVB(rs.Fields("CompanyCode"))
            state.InternalRef.SQLToVB(rs.Fields("InternalRef"))
            state.UserCode.SQLToVB(rs.Fields("UserCode"))
            state.CashDeskCode.SQLToVB(rs.Fields("CashDeskCode"))
            state.CashDeskModelCode.SQLToVB(rs.Fields("CashDeskModelCode"))
            state.PositionNumber = CShort(Number(rs.Fields("PositionNumber").Value))
            state.AccountingDate.SQLToVB(rs.Fields("AccountingDate"))
            state.CreationDate.SQLToVB(rs.Fields("CreationDate"))
            state.Status = CShort(Number(rs.Fields("Status").Value))
            state.NumFirstTicket = CInt(Number(rs.Fields("NumFirstTicket").Value))
            state.NumLastTicket = CInt(Number(rs.Fields("NumLastTicket").Value))
            Return shiftDB
        End Function

        ''' <summary>A number column's value; a null is 0.</summary>
        Private Shared Function Number(ByVal v As Object) As Double
            If GGBasic.IsDBValueNull(v) Then Return 0
            Return CDbl(v)
        End Function

    End Class

End Namespace
