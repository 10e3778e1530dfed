' Clears and fills the RSaleCancel table through the shared MDB connection. Each method runs one
' statement, returns whether it succeeded, and on failure records a class and method name in the
' shared GB.Error object.
Option Strict Off
Option Explicit On


Public Class GMRSaleCancel

	Function DeleteAllGRSaleCancel(ByVal GCommit As Boolean) As Boolean
		
		Dim SQLQueryStr As String
		Dim GCheck As Boolean
		
		GCheck = True
		
		SQLQueryStr = "DELETE FROM RSaleCancel"
		GCheck = MDB.ExecuteQuery(SQLQueryStr)
		
		If GCheck = False Then
			GBasicGBGlobal_definst.GB.Error.Class = "GMRSaleCancel"
			GBasicGBGlobal_definst.GB.Error.Method = "DeleteAllGRSaleCancel"
		End If
		
		' Assigning to the function name sets the return value, which is equivalent to Return
		' GCheck.
		DeleteAllGRSaleCancel = GCheck
		
	End Function

	Function AddNewGRSaleCancel(ByVal RSaleCancel As GRSaleCancel, ByVal GCommit As Boolean) As Boolean
		
		Dim SQLQueryStr As String
		Dim GCheck As Boolean
		
		GCheck = True
		
		' Fourteen columns are listed and the values follow in the same order; a change to one
		' list must be mirrored in the other.
		SQLQueryStr = "INSERT INTO RSaleCancel (CompanyCode,SCType,Ticket,Label,NumTicket,OperationDate,"
		SQLQueryStr = SQLQueryStr & "CancelCashState,CashState,ContractCustomerCode,PriceGroupCode,UnitPrice,"
		SQLQueryStr = SQLQueryStr & "PeriodStartDate,PeriodEndDate,PeriodLabel)"
		SQLQueryStr = SQLQueryStr & " VALUES (" & RSaleCancel.CompanyCode.VBtoSQL()
		' SCType is converted with CStr and inserted without quotes, as is NumTicket below.
		SQLQueryStr = SQLQueryStr & "," & CStr(RSaleCancel.SCType)
		SQLQueryStr = SQLQueryStr & "," & RSaleCancel.Ticket.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSaleCancel.Label.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSaleCancel.NumTicket
		' OperationDate and the period dates are formatted for the back end given by MDB.BaseType.
		SQLQueryStr = SQLQueryStr & "," & RSaleCancel.OperationDate.DateTimeVBtoSQL(MDB.BaseType)
		SQLQueryStr = SQLQueryStr & "," & RSaleCancel.CancelCashState.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSaleCancel.CashState.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSaleCancel.ContractCustomerCode.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSaleCancel.PriceGroupCode.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSaleCancel.UnitPrice.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSaleCancel.PeriodStartDate.DateTimeVBtoSQL(MDB.BaseType)
		SQLQueryStr = SQLQueryStr & "," & RSaleCancel.PeriodEndDate.DateTimeVBtoSQL(MDB.BaseType)
		SQLQueryStr = SQLQueryStr & "," & RSaleCancel.PeriodLabel.VBtoSQL()
		SQLQueryStr = SQLQueryStr & ")"
		
		If GCheck Then GCheck = MDB.ExecuteQuery(SQLQueryStr)
		
		If GCheck = False Then
			GBasicGBGlobal_definst.GB.Error.Class = "GRSaleCancel"
			GBasicGBGlobal_definst.GB.Error.Method = "AddNewGRSaleCancel"
			' The ticket value is stored in Info so that the failing row can be identified.
			GBasicGBGlobal_definst.GB.Error.Info = RSaleCancel.Ticket.Value
		End If
		
		Return GCheck

	End Function

End Class
