' Stores term rows (company, contract customer, voucher, amounts, operation count and date) in the
' RSListTerm table and reads them back as GRSListTerm objects. DeleteAllGRSListTerm can empty the
' table first, and AddNewGRSListTerm then writes one row per call. GetReportSListTerms selects
' every row and has InitReport copy each record's columns onto a new object appended to the
' caller's list. Failures surface as a False result plus GB.Error fields.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Public Class GMRSListTerm
    Public Function DeleteAllGRSListTerm(ByVal GCommit As Boolean) As Boolean
        Dim SQLQuery As String
        DeleteAllGRSListTerm = True
        SQLQuery = "Delete From RSListTerm"
        ' There is no WHERE clause, so every row is removed. The True set just above is replaced
        ' by whatever ExecuteQuery returns.
        DeleteAllGRSListTerm = GGlobal.MDB.ExecuteQuery(SQLQuery)
        If Not DeleteAllGRSListTerm Then
            GB.Error.Class = "GMRSListTerm"
            GB.Error.Method = "DeleteAllGRSListTerm"
        End If
    End Function

    Public Function AddNewGRSListTerm(ByVal RSListTerm As GRSListTerm, ByVal GCommit As Boolean) As Boolean
        Dim SQLQuery As String
        AddNewGRSListTerm = True
        SQLQuery = "Insert into RSListTerm (CompanyCode,CompanyName,ContractCustomerCode,"
        SQLQuery = SQLQuery & "ContractCustomerName,Voucher,Amount,EuroAmount,NbOperation,OperationDate)"
        SQLQuery = SQLQuery & " Values (" & RSListTerm.CompanyCode.VBtoSQL
        SQLQuery = SQLQuery & "," & RSListTerm.CompanyName.VBtoSQL
        SQLQuery = SQLQuery & "," & RSListTerm.ContractCustomerCode.VBtoSQL
        SQLQuery = SQLQuery & "," & RSListTerm.ContractCustomerName.VBtoSQL
        SQLQuery = SQLQuery & "," & RSListTerm.Voucher.VBtoSQL
        SQLQuery = SQLQuery & "," & RSListTerm.Amount.VBtoSQL
        SQLQuery = SQLQuery & "," & RSListTerm.EuroAmount.VBtoSQL
        SQLQuery = SQLQuery & "," & RSListTerm.NbOperation
        SQLQuery = SQLQuery & "," & RSListTerm.OperationDate.DateTimeVBtoSQL(GAccount.GA.BaseType)
        SQLQuery = SQLQuery & ")"
        ' AddNewGRSListTerm is still True at this point, so the insert always runs and its outcome
        ' becomes the result.
        If AddNewGRSListTerm Then AddNewGRSListTerm = GGlobal.MDB.ExecuteQuery(SQLQuery)
        If Not AddNewGRSListTerm Then
            GB.Error.Class = "GRSListTerm"
            GB.Error.Method = "AddNewGRSListTerm"
            ' Info holds the company code and name of the row that failed, so the error can be
            ' tied to one record.
            GB.Error.Info = RSListTerm.CompanyCode.Value & " " & RSListTerm.CompanyName.Value
        End If
    End Function

    Public Function GetReportSListTerms(ByRef RSListTerms As List(Of GRSListTerm)) As Boolean
        Dim SQLQuery As String
        Dim reportResult As DAO.Recordset = Nothing
        Dim lNbRecords As Integer
        Dim RSListTerm As New GRSListTerm
        Try
            SQLQuery = "SELECT CompanyCode, CompanyName, ContractCustomerCode, ContractCustomerName,"
            SQLQuery = SQLQuery & " Voucher, Amount, EuroAmount, NbOperation, OperationDate"
            ' There is no ORDER BY here, so the list order is whatever the database returns rather
            ' than a fixed sort.
            SQLQuery = SQLQuery & " FROM RSListTerm"
            GetReportSListTerms = GGlobal.MDB.ExecuteQueryWithResult(SQLQuery, reportResult, lNbRecords)
            ' The loop runs only when the query succeeded and reported at least one record.
            ' Otherwise the list is left as passed in, and the result is the query's Boolean.
            If GetReportSListTerms And lNbRecords > 0 Then
                While reportResult.EOF = False
                    InitReport(reportResult, RSListTerm)
                    ' The caller's list is not cleared, so it must already exist, and earlier
                    ' entries stay ahead of the new ones.
                    RSListTerms.Add(RSListTerm)
                    RSListTerm = Nothing
                    RSListTerm = New GRSListTerm
                    reportResult.MoveNext()
                End While
            End If
        Finally
            If reportResult IsNot Nothing Then reportResult.Close()
        End Try
    End Function

    Private Sub InitReport(ByVal reportResult As DAO.Recordset, ByRef RSListTerm As GRSListTerm)
        RSListTerm.CompanyCode.SQLToVB(reportResult.Fields("CompanyCode").Value)
        RSListTerm.CompanyName.SQLToVB(reportResult.Fields("CompanyName").Value)
        RSListTerm.ContractCustomerCode.SQLToVB(reportResult.Fields("ContractCustomerCode").Value)
        RSListTerm.ContractCustomerName.SQLToVB(reportResult.Fields("ContractCustomerName").Value)
        RSListTerm.Voucher.SQLToVB(reportResult.Fields("Voucher").Value)
        RSListTerm.Amount.SQLToVB(reportResult.Fields("Amount").Value)
        RSListTerm.EuroAmount.SQLToVB(reportResult.Fields("EuroAmount").Value)
        ' NbOperation takes Field.Value directly instead of going through SQLToVB like the other
        ' columns.
        RSListTerm.NbOperation = reportResult.Fields("NbOperation").Value
        RSListTerm.OperationDate.SQLToVB(reportResult.Fields("OperationDate").Value)
    End Sub
End Class
