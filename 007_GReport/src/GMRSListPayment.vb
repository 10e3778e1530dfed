' Stores payment rows in the RSListPayment table and reads them back as GRSListPayment objects.
' DeleteAllGRSListPayment empties the table and AddNewGRSListPayment writes one row per call, so a
' caller that wants a fresh set clears the table before adding. GetReportSListPayments selects
' every row, and InitReport maps each record onto a new object. Both write methods return the
' Boolean from GGlobal.MDB.ExecuteQuery and set GB.Error.Class and Method when it is False.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Public Class GMRSListPayment
    Public Function DeleteAllGRSListPayment(ByVal GCommit As Boolean) As Boolean
        Dim SQLQuery As String
        DeleteAllGRSListPayment = True
        SQLQuery = "DELETE FROM RSListPayment"
        DeleteAllGRSListPayment = GGlobal.MDB.ExecuteQuery(SQLQuery)
        If Not DeleteAllGRSListPayment Then
            GB.Error.Class = "GMRSListPayment"
            GB.Error.Method = "DeleteAllGRSListPayment"
        End If
    End Function

    Public Function AddNewGRSListPayment(ByVal RSListPayment As GRSListPayment, ByVal GCommit As Boolean) As Boolean
        Dim SQLQuery As String
        AddNewGRSListPayment = True
        ' The nine column names here and the nine values appended below are matched by position.
        ' Adding, removing or moving a column means changing both lists in the same order.
        SQLQuery = "INSERT INTO RSListPayment (PaymentTypeCode,Label,OrderPaymentType,"
        SQLQuery = SQLQuery & "NbOperation,Amount,Difference,EuroAmount,CurrencyAmount,OperationDate)"
        SQLQuery = SQLQuery & " VALUES (" & RSListPayment.PaymentTypeCode.VBtoSQL
        SQLQuery = SQLQuery & "," & RSListPayment.Label.VBtoSQL
        ' OrderPaymentType and NbOperation are joined by implicit string conversion rather than
        ' VBtoSQL, so their text goes into the statement without quoting.
        SQLQuery = SQLQuery & "," & RSListPayment.OrderPaymentType
        SQLQuery = SQLQuery & "," & RSListPayment.NbOperation
        SQLQuery = SQLQuery & "," & RSListPayment.Amount.VBtoSQL
        SQLQuery = SQLQuery & "," & RSListPayment.Difference.VBtoSQL
        SQLQuery = SQLQuery & "," & RSListPayment.EuroAmount.VBtoSQL
        SQLQuery = SQLQuery & "," & RSListPayment.CurrencyAmount.VBtoSQL
        SQLQuery = SQLQuery & "," & RSListPayment.OperationDate.DateTimeVBtoSQL(GAccount.GA.BaseType)
        SQLQuery = SQLQuery & ")"
        If AddNewGRSListPayment Then AddNewGRSListPayment = GGlobal.MDB.ExecuteQuery(SQLQuery)
        If Not AddNewGRSListPayment Then
            GB.Error.Class = "GRSListPayment"
            GB.Error.Method = "AddNewGRSListPayment"
            GB.Error.Info = RSListPayment.PaymentTypeCode.Value & " " & RSListPayment.Label.Value
        End If
    End Function

    Public Function GetReportSListPayments(ByRef RSListPayments As List(Of GRSListPayment)) As Boolean
        Dim SQLQuery As String
        Dim reportResult As DAO.Recordset = Nothing
        Dim lNbRecords As Integer
        Dim RSListPayment As New GRSListPayment
        Try
            SQLQuery = "SELECT PaymentTypeCode, Label, OrderPaymentType, NbOperation, Amount,"
            SQLQuery = SQLQuery & "Difference, EuroAmount, CurrencyAmount, OperationDate"
            SQLQuery = SQLQuery & " FROM RSListPayment"
            ' Rows come back grouped by OrderPaymentType, then PaymentTypeCode, then date. For
            ' example, a row with OrderPaymentType 1 is added before any row with 2, whatever its
            ' code.
            SQLQuery = SQLQuery & " ORDER BY OrderPaymentType, PaymentTypeCode, OperationDate"
            GetReportSListPayments = GGlobal.MDB.ExecuteQueryWithResult(SQLQuery, reportResult, lNbRecords)
            If GetReportSListPayments And lNbRecords > 0 Then
                While reportResult.EOF = False
                    InitReport(reportResult, RSListPayment)
                    RSListPayments.Add(RSListPayment)
                    RSListPayment = Nothing
                    ' Each row gets a new object so that list entries stay separate. Reusing one
                    ' instance would leave every entry pointing at the same object, holding the
                    ' last row's values.
                    RSListPayment = New GRSListPayment
                    reportResult.MoveNext()
                End While
            End If
        Finally
            ' This runs whether the loop finishes or a field conversion throws, so the recordset
            ' is closed on both paths. Any exception still reaches the caller.
            If reportResult IsNot Nothing Then reportResult.Close()
        End Try
    End Function

    Private Sub InitReport(ByVal reportResult As DAO.Recordset, ByRef RSListPayment As GRSListPayment)
        RSListPayment.PaymentTypeCode.SQLToVB(reportResult.Fields("PaymentTypeCode").Value)
        RSListPayment.Label.SQLToVB(reportResult.Fields("Label").Value)
        RSListPayment.OrderPaymentType = reportResult.Fields("OrderPaymentType").Value
        RSListPayment.NbOperation = reportResult.Fields("NbOperation").Value
        RSListPayment.Amount.SQLToVB(reportResult.Fields("Amount").Value)
        RSListPayment.Difference.SQLToVB(reportResult.Fields("Difference").Value)
        RSListPayment.EuroAmount.SQLToVB(reportResult.Fields("EuroAmount").Value)
        RSListPayment.CurrencyAmount.SQLToVB(reportResult.Fields("CurrencyAmount").Value)
        RSListPayment.OperationDate.SQLToVB(reportResult.Fields("OperationDate").Value)
    End Sub
End Class
