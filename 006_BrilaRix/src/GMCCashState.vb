Option Strict Off
Option Explicit On

Public Class GMCCashState
	
	''' <summary>
	''' Inserts one cash state row into the ControlSale database (MDBCS). The date and flag
	''' conversions receive MDBCS.BaseType, so the literal format follows that database's type.
	''' </summary>
	Public Function AddNewCCashState(ByVal CCashState As GCCashState, ByVal GCommit As Boolean) As Boolean
		Dim SQLstring As String
		Dim Success As Boolean = True
		
		SQLstring = "Insert Into CCashState (CompanyCode,InternalRef,UserCode,CashDeskCode,"
		SQLstring = SQLstring & "CashDeskModelCode,CreationDate,PositionNumber,AccountingDate,NumFirstTicket,"
		SQLstring = SQLstring & "NumLastTicket,Status,TurnOver, IsAjusted, ControlState, Comment)"
		SQLstring = SQLstring & " Values (" & VBtoSQL(CCashState.CompanyCode)
		SQLstring = SQLstring & "," & VBtoSQL(CCashState.InternalRef)
		SQLstring = SQLstring & "," & VBtoSQL(CCashState.UserCode)
		SQLstring = SQLstring & "," & VBtoSQL(CCashState.CashDeskCode)
		SQLstring = SQLstring & "," & VBtoSQL(CCashState.CashDeskModelCode)
		SQLstring = SQLstring & "," & DateTimeVBtoSQL(CCashState.CreationDate, GGlobal.GADMI.ControlSale.MDBCS.BaseType)
		' PositionNumber, the ticket numbers, Status and ControlState are appended without
		' VBtoSQL, so they rely on rendering as bare numeric literals.
		SQLstring = SQLstring & "," & CCashState.PositionNumber
		SQLstring = SQLstring & "," & DateVBtoSQL(CCashState.AccountingDate, GGlobal.GADMI.ControlSale.MDBCS.BaseType)
		SQLstring = SQLstring & "," & CCashState.NumFirstTicket
		SQLstring = SQLstring & "," & CCashState.NumLastTicket
		SQLstring = SQLstring & "," & CCashState.Status
		SQLstring = SQLstring & "," & VBtoSQL(CCashState.TurnOver)
        SQLstring = SQLstring & "," & VBtoSQL(CCashState.IsAjusted, GGlobal.GADMI.ControlSale.MDBCS.BaseType)
		SQLstring = SQLstring & "," & CCashState.ControlState
		SQLstring = SQLstring & "," & VBtoSQL(CCashState.Comment)
		SQLstring = SQLstring & ")"

        ' With GCommit False the caller owns the transaction and no Begin or End call is made;
        ' Success starts True so the query still executes. With GCommit True, a failed
        ' BeginTransaction skips the query and EndTransaction receives False.
        If GCommit Then Success = GGlobal.GADMI.ControlSale.MDBCS.BeginTransaction
        If Success Then Success = GGlobal.GADMI.ControlSale.MDBCS.ExecuteQuery(SQLstring)
        If GCommit Then GGlobal.GADMI.ControlSale.MDBCS.EndTransaction(Success)
		If Not Success Then
			' Failures are recorded on GAccount.GA.Error, not on GGlobal.GADMI.Error, with
			' InternalRef as the context.
			GAccount.GA.Error.Class = "GMCCashState"
			GAccount.GA.Error.Method = "AddNewCCashState"
			GAccount.GA.Error.Info = CCashState.InternalRef.Value
		End If
		AddNewCCashState = Success
	End Function
	
	''' <summary>
	''' Rewrites every column except the key pair CompanyCode and InternalRef, and except
	''' CreationDate, which keeps its inserted value.
	''' </summary>
	Public Function UpdateCCashState(ByVal CCashState As GCCashState, ByVal GCommit As Boolean) As Boolean
		Dim SQLstring As String
		Dim Success As Boolean = True
		
		SQLstring = "Update CCashState set UserCode=" & VBtoSQL(CCashState.UserCode)
		SQLstring = SQLstring & ", CashDeskCode=" & VBtoSQL(CCashState.CashDeskCode)
		SQLstring = SQLstring & ", CashDeskModelCode=" & VBtoSQL(CCashState.CashDeskModelCode)
		SQLstring = SQLstring & ", PositionNumber=" & CCashState.PositionNumber
		SQLstring = SQLstring & ", AccountingDate=" & DateVBtoSQL(CCashState.AccountingDate, GGlobal.GADMI.ControlSale.MDBCS.BaseType)
		SQLstring = SQLstring & ", NumFirstTicket=" & CCashState.NumFirstTicket
		SQLstring = SQLstring & ", NumLastTicket=" & CCashState.NumLastTicket
		SQLstring = SQLstring & ", Status=" & CCashState.Status
		SQLstring = SQLstring & ", TurnOver=" & VBtoSQL(CCashState.TurnOver)
		SQLstring = SQLstring & ", IsAjusted=" & VBtoSQL(CCashState.IsAjusted, GGlobal.GADMI.ControlSale.MDBCS.BaseType)
		SQLstring = SQLstring & ", ControlState=" & CCashState.ControlState
		SQLstring = SQLstring & ", Comment=" & VBtoSQL(CCashState.Comment)
		' No operator is written here, so VBtoSQLEgal supplies the comparison together with the
		' value. The two conditions select the row keyed the way AddNewCCashState wrote it.
		SQLstring = SQLstring & " Where CompanyCode" & VBtoSQLEgal(CCashState.CompanyCode)
		SQLstring = SQLstring & " And InternalRef" & VBtoSQLEgal(CCashState.InternalRef)
		
        ' Same transaction pattern as the insert: the query runs only if Success is still True.
        If GCommit Then Success = GGlobal.GADMI.ControlSale.MDBCS.BeginTransaction
        If Success Then Success = GGlobal.GADMI.ControlSale.MDBCS.ExecuteQuery(SQLstring)
        If GCommit Then GGlobal.GADMI.ControlSale.MDBCS.EndTransaction(Success)
		If Not Success Then
			GAccount.GA.Error.Class = "GMCCashState"
			GAccount.GA.Error.Method = "UpdateCCashState"
			GAccount.GA.Error.Info = CCashState.InternalRef.Value
		End If
		UpdateCCashState = Success
	End Function
End Class
