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
            If mShiftWriter IsNot Nothing Then mShiftWriter.Close()
            mShiftWriter = Nothing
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

        ' ---- the open shift of a cash desk (the online-order integration) --------------------

        ''' <summary>The open shift file's own connection: what the sales write, in the shift's transaction.</summary>
        Private mShiftWriter As SqlStandIn.SqliteDb

        ''' <summary>The file of the open shift of a cash desk: GPath\DB\&lt;company&gt;\&lt;Company&gt;-&lt;User&gt;-&lt;Model&gt;-&lt;Desk&gt;.mdb.</summary>
        Private Shared Function CurrentShiftPath(ByVal companyCode As GBString, ByVal userCode As GBString, ByVal cashDeskModelCode As GBString, ByVal cashDeskCode As GBString) As String
            Return CompanyFolder(companyCode) & "\" & String.Join("-", Trim(companyCode.Value), Trim(userCode.Value), Trim(cashDeskModelCode.Value), Trim(cashDeskCode.Value)) & ".mdb"
        End Function

        ''' <summary>Opens the open shift of the cash desk; False when the cash desk has none.</summary>
        Public Function GetCurrentSCashState(ByVal companyCode As GBString, ByVal userCode As GBString, ByVal cashDeskModelCode As GBString, ByVal cashDeskCode As GBString) As Boolean
            Dim path As String = CurrentShiftPath(companyCode, userCode, cashDeskModelCode, cashDeskCode)
            If Not GBGlobal.GB.FileIsAccessible(path) Then
                DisconnectSCashState()
                [Error].InitWithString("The cash desk has no open shift.", GBasic.GDeclaration.EErrorLevel.EError, "GSLGlobal", "GetCurrentSCashState", path)
                Return False
            End If
            Return GetSCashStateFromFile(path)
        End Function

        ''' <summary>
        ''' Opens a new shift for the cash desk: a copy of G7Path\ModelDB\SCashState.mdb holding its cash
        ''' state (locked, reference company + desk + creation time), then opens it.
        ''' </summary>
        Public Function CreateCurrentSCashState(ByVal companyCode As GBString, ByVal userCode As GBString, ByVal cashDeskModelCode As GBString, ByVal cashDeskCode As GBString) As Boolean
            DisconnectSCashState()
            Dim GB As GBGlobal = GBGlobal.GB
            Dim path As String = CurrentShiftPath(companyCode, userCode, cashDeskModelCode, cashDeskCode)
            If Not GB.MakeDirectory(CompanyFolder(companyCode)) OrElse Not GB.CopyFile(GB.G7Path & "\ModelDB\SCashState.mdb", path, True) Then Return False
            Dim created As Date = Now
            Try
                Using file As SqlStandIn.SqliteDb = SqlStandIn.SqliteDb.Open(GGBasic.NativePath(path), SqlStandIn.Dialect.Jet)
                    file.Execute("INSERT INTO SCashState (CompanyCode, InternalRef, UserCode, CashDeskCode, CashDeskModelCode, PositionNumber, CreationDate, Status) VALUES (@p0, @p1, @p2, @p3, @p4, 0, @p5, @p6)",
                        Trim(companyCode.Value), Trim(companyCode.Value) & Trim(cashDeskCode.Value) & created.ToString("yyyyMMddHHmmss"), userCode.Value, cashDeskCode.Value, cashDeskModelCode.Value, created.ToString("yyyy-MM-dd HH:mm:ss"), StatusLocked)
                End Using
            Catch ex As Exception
                GMDB.ReportError(ex)
                Return False
            End Try
            Return GetSCashStateFromFile(path)
        End Function

        ''' <summary>
        ''' Stops the open shift: its accounting date, its first and last ticket numbers, stopped and
        ''' no longer locked; the file goes to the day's folder GPath\DB\&lt;company&gt;\&lt;yyyymmdd&gt;
        ''' under the next free position (&lt;name&gt;-&lt;Pos&gt;.mdb).
        ''' </summary>
        Public Function StopCashDesk(ByVal accountingDate As GBDate) As Boolean
            If Not ShiftIsOpen("StopCashDesk") Then Return False
            Dim state As GSCashState = mSCashState
            Dim folder As String = CompanyFolder(state.CompanyCode) & "\" & accountingDate.Value.ToString("yyyyMMdd")
            Dim name As String = IO.Path.GetFileNameWithoutExtension(GGBasic.NativePath(state.FilePath))
            Dim position As Short = 1
            Do While GBGlobal.GB.FileIsAccessible(folder & "\" & name & "-" & position & ".mdb")
                position += 1S
            Loop
            Dim status As Short = (state.Status Or ECashStateStatus.ECSSClosed) And Not StatusLocked
            If Not ShiftExecute("StopCashDesk", "UPDATE SCashState SET AccountingDate=@p0, PositionNumber=@p1, Status=@p2, NumFirstTicket=(SELECT IFNULL(MIN(NumFirstTicket), 0) FROM SOperation WHERE NumFirstTicket>0), NumLastTicket=(SELECT IFNULL(MAX(NumFirstTicket), 0) FROM SOperation) WHERE CompanyCode=@p3 AND InternalRef=@p4",
                    accountingDate.Value.Date.ToString("yyyy-MM-dd HH:mm:ss"), position, status, state.CompanyCode.Value, state.InternalRef.Value) Then Return False
            DisconnectSCashState()
            If Not GBGlobal.GB.MakeDirectory(folder) Then Return False
            Try
                IO.File.Move(GGBasic.NativePath(state.FilePath), GGBasic.NativePath(folder & "\" & name & "-" & position & ".mdb"))
            Catch ex As Exception
                GMDB.ReportError(ex)
                Return False
            End Try
            mSCashState = Nothing
            Return True
        End Function

        ''' <summary>Runs a statement of GSale's own on the open shift file (GB.Error filled when it fails).</summary>
        Friend Function ShiftExecute(ByVal method As String, ByVal sql As String, ByVal ParamArray values As Object()) As Boolean
            If Not ShiftIsOpen(method) Then Return False
            Try
                ShiftWriter.Execute(sql, values)
                Return True
            Catch ex As Exception
                GMDB.ReportError(ex, method)
                Return False
            End Try
        End Function

        Private ReadOnly Property ShiftWriter() As SqlStandIn.SqliteDb
            Get
                If mShiftWriter Is Nothing Then mShiftWriter = SqlStandIn.SqliteDb.Open(GGBasic.NativePath(mSCashState.FilePath), SqlStandIn.Dialect.Jet)
                Return mShiftWriter
            End Get
        End Property

        ''' <summary>Writes the operation as its row of the open shift file (a row of that InternalRef is replaced).</summary>
        Friend Function SaveSOperation(ByVal operation As GSOperation) As Boolean
            If Not ShiftIsOpen("SaveSOperation") Then Return False
            If operation.CompanyCode.Value = "" Then operation.CompanyCode.Value = mSCashState.CompanyCode.Value
            If operation.SCashState_InternalRef.Value = "" Then operation.SCashState_InternalRef.Value = mSCashState.InternalRef.Value
            Dim marks As New List(Of String)
            Dim values() As Object = operation.Values(mSCashState)
            For i As Integer = 0 To values.Length - 1
                marks.Add("@p" & i)
            Next
            Return ShiftExecute("SaveSOperation", "INSERT OR REPLACE INTO SOperation (" & GSOperation.Columns & ") VALUES (" & String.Join(", ", marks) & ")", values)
        End Function

        ''' <summary>Adds (or writes over) an operation of the open shift, dated now.</summary>
        Public Function AddNewUpdateSOperation(ByVal operation As GSOperation, ByVal numberOfOperations As Integer, ByVal GCommit As Boolean) As Boolean
            operation.OperationDate.Value = Now
            Return SaveSOperation(operation)
        End Function

        ''' <summary>The operation of the open shift with the highest InternalRef; False when the shift has none.</summary>
        Public Function FindLastOperation(ByRef operation As GSOperation) As Boolean
            Return ReadSOperation("FindLastOperation", "SELECT * FROM SOperation WHERE SCashState_InternalRef=@p0 ORDER BY InternalRef DESC", operation, mSCashState?.InternalRef.Value)
        End Function

        ''' <summary>The operation of the open shift with that InternalRef; False when there is none.</summary>
        Public Function FindSOperation(ByVal internalRef As Double, ByRef operation As GSOperation) As Boolean
            Return ReadSOperation("FindSOperation", "SELECT * FROM SOperation WHERE SCashState_InternalRef=@p0 AND InternalRef=@p1", operation, mSCashState?.InternalRef.Value, internalRef)
        End Function

        Private Function ReadSOperation(ByVal method As String, ByVal sql As String, ByRef operation As GSOperation, ByVal ParamArray values As Object()) As Boolean
            If Not ShiftIsOpen(method) Then Return False
            Dim rows As DataTable
            Try
                rows = ShiftWriter.Query(sql, values)
            Catch ex As Exception
                GMDB.ReportError(ex, method)
                Return False
            End Try
            If rows.Rows.Count = 0 Then
                [Error].InitWithString("Operation not found.", GBasic.GDeclaration.EErrorLevel.EError, "GSLGlobal", method)
                Return False
            End If
            If operation Is Nothing Then operation = New GSOperation
            operation.Read(rows.Rows(0))
            Return True
        End Function

        ''' <summary>Starts a transaction on the open shift file: what the sales write until EndTransaction.</summary>
        Public Function BeginTransaction() As Boolean
            If Not ShiftIsOpen("BeginTransaction") Then Return False
            Try
                ShiftWriter.BeginTransaction()
                Return True
            Catch ex As Exception
                GMDB.ReportError(ex)
                Return False
            End Try
        End Function

        ''' <summary>Commits the open shift's transaction when commit is True, rolls it back otherwise.</summary>
        Public Function EndTransaction(ByVal commit As Boolean) As Boolean
            If Not ShiftIsOpen("EndTransaction") Then Return False
            Try
                If commit Then ShiftWriter.Commit() Else ShiftWriter.Rollback()
                Return True
            Catch ex As Exception
                GMDB.ReportError(ex)
                Return False
            End Try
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
            Return IsTurnOverOperation(type) OrElse type = GDeclaration.EOperation.EType_CancelSale OrElse type = GDeclaration.EOperation.EType_CancelOrderSale OrElse
                type = GDeclaration.EOperation.CuponCancel OrElse type = GDeclaration.EOperation.TicketReject OrElse type = GDeclaration.EOperation.CuponReject
        End Function

        ''' <summary>The sales taken back (their amounts count against the turnover).</summary>
        Public Function IsCancelOperation(ByVal type As GDeclaration.EOperation) As Boolean
            Select Case type
                Case GDeclaration.EOperation.EType_CancelSale, GDeclaration.EOperation.EType_CancelOrderSale, GDeclaration.EOperation.CuponCancel, GDeclaration.EOperation.EType_VoucherSaleCancel, GDeclaration.EOperation.EType_CreditVoucherSaleCancel
                    Return True
            End Select
            Return False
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
            state.FilePath = path
            Return shiftDB
        End Function

        ''' <summary>A number column's value; a null is 0.</summary>
        Private Shared Function Number(ByVal v As Object) As Double
            If GGBasic.IsDBValueNull(v) Then Return 0
            Return CDbl(v)
        End Function

    End Class

End Namespace
