' Maintains the TermPayment table. DeleteAllGRTermPayment empties it, and AddNewGRTermPayment
' inserts one GRTermPayment as a row. On failure each method records its class and method in
' GB.Error, and the insert also records the customer.
Option Strict Off
Option Explicit On
Public Class GMRTermPayment
    Public Function DeleteAllGRTermPayment(ByVal GCommit As Boolean) As Boolean

        Dim Reg As String
        DeleteAllGRTermPayment = True
        Reg = "DELETE FROM TermPayment"
        ' The result is whatever ExecuteQuery returns, replacing the True set above.
        DeleteAllGRTermPayment = GGlobal.MDB.ExecuteQuery(Reg)
        If Not DeleteAllGRTermPayment Then
            GBasic.GB.Error.Class = "GMRTermPayment"
            GBasic.GB.Error.Method = "DeleteAllGRTermPayment"
        End If
    End Function
    Public Function AddNewGRTermPayment(ByVal TermPayment As GReport.GRTermPayment, ByVal GCommit As Boolean) As Boolean
        Dim Reg As String
        AddNewGRTermPayment = True
        ' The fourteen column names must stay in the same order as the values appended below.
        Reg = "INSERT INTO TermPayment (CompanyCode,ContractCustomerCode,"
        Reg = Reg & "ContractCustomerLabel,OrderPaymentType,"
        Reg = Reg & "NbOperation,Amount,EuroAmount,Voucher,PDate,CashierCode,CashierName"
        Reg = Reg & ",PeriodStartDate,PeriodEndDate,PeriodLabel)"
        Reg = Reg & " VALUES (" & TermPayment.CompanyCode.VBtoSQL
        Reg = Reg & "," & TermPayment.ContractCustomerCode.VBtoSQL
        Reg = Reg & "," & TermPayment.ContractCustomerLabel.VBtoSQL
            ' Numeric fields are written with CStr, unquoted, unlike the VBtoSQL fields.
            Reg = Reg & "," & CStr(TermPayment.OrderPaymentType)
            Reg = Reg & "," & CStr(TermPayment.NbOperation)
        Reg = Reg & "," & TermPayment.Amount.VBtoSQL
        Reg = Reg & "," & TermPayment.EuroAmount.VBtoSQL
        Reg = Reg & "," & TermPayment.Voucher.VBtoSQL
        ' PDate is written as a date, while the period bounds are written as date-times. Both are
        ' formatted for MDB.BaseType.
        Reg = Reg & "," & TermPayment.PDate.DateVBtoSQL(MDB.BaseType)
        Reg = Reg & "," & TermPayment.CashierCode.VBtoSQL
        Reg = Reg & "," & TermPayment.CashierName.VBtoSQL
        Reg = Reg & "," & TermPayment.PeriodStartDate.DateTimeVBtoSQL(MDB.BaseType)
        Reg = Reg & "," & TermPayment.PeriodEndDate.DateTimeVBtoSQL(MDB.BaseType)
        Reg = Reg & "," & TermPayment.PeriodLabel.VBtoSQL
        Reg = Reg & ")"
        ' The flag is still True here, so the insert always runs.
        If AddNewGRTermPayment Then AddNewGRTermPayment = GGlobal.MDB.ExecuteQuery(Reg)
        If Not AddNewGRTermPayment Then
            GBasic.GB.Error.Class = "GRTermPayment"
            GBasic.GB.Error.Method = "AddNewGRTermPayment"
            ' Info names the failing row by customer code and label.
            GBasic.GB.Error.Info = TermPayment.ContractCustomerCode.Value & " " & TermPayment.ContractCustomerLabel.Value
        End If
    End Function
End Class
