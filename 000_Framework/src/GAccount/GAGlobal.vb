Imports GBasic

Namespace GAccount

    ''' <summary>
    ''' The accounting global: each company's accounting database (GPath\DB\&lt;Company&gt;\GAccount.mdb,
    ''' the data source GPath\INI\GAccount.ini [Database] GAccount names, followed by the company code),
    ''' whose CashState table holds the shifts loaded into accounting. Every way the parts reach GA
    ''' gives the one shared object. Failures fill GB.Error.
    ''' </summary>
    Public Class GAGlobal
        Inherits GDBGlobal

        Private Shared ReadOnly mGA As New GAGlobal

        Public Shared ReadOnly Property GA() As GAGlobal
            Get
                Return mGA
            End Get
        End Property

        ''' <summary>The lock flag of a cash state's Status (the flags of GSale's cash states: 1 locked, 2 stopped, 4 transmitted, 8 accounted).</summary>
        Private Const StatusLocked As Short = 1

        Public Sub New()
            MyBase.New("GAccount", True)
        End Sub

        ''' <summary>Starts GB when it has not been started, then opens the accounting database of the company.</summary>
        Public Function Init(ByVal companyCode As GBString) As Boolean
            Return InitCompany(companyCode.Value)
        End Function

        ''' <summary>Reads into cashState the accounted cash state of that reference; False when accounting has none.</summary>
        Public Function FindCashState(ByVal companyCode As GBString, ByVal internalRef As GBString, ByRef cashState As GCashState) As Boolean
            Dim rows As DataTable = Query("SELECT Status, PositionNumber, AccountingDate FROM CashState WHERE CompanyCode=@p0 AND InternalRef=@p1", companyCode.Value, internalRef.Value)
            If rows Is Nothing OrElse rows.Rows.Count = 0 Then Return False
            If cashState Is Nothing Then cashState = New GCashState
            cashState.Status = CShort(rows.Rows(0)("Status"))
            cashState.PositionNumber = CInt(rows.Rows(0)("PositionNumber"))
            cashState.AccountingDate.SQLToVB(rows.Rows(0)("AccountingDate"))
            Return True
        End Function

        ''' <summary>Clears the lock flag of every cash state of the accounting database.</summary>
        Public Function UnLockAll() As Boolean
            Dim rs As GMDBResultSet = Nothing
            If Not ExecuteQueryWithResultNoNbr("SELECT DISTINCT Status FROM CashState", rs) Then Return False
            Do While Not rs.EOF
                Dim status As Short = CShort(rs("Status").Value)
                If (status And StatusLocked) <> 0 AndAlso Not Execute("UPDATE CashState SET Status=@p0 WHERE Status=@p1", status And Not StatusLocked, status) Then Return False
                rs.MoveNext()
            Loop
            Return True
        End Function

    End Class

End Namespace
