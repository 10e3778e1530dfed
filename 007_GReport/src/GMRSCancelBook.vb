' Clears RSCancelBook and appends rows to it through the shared MDB connection. Each method
' returns whether its single statement succeeded and, on failure, records the class and method in
' GB.Error.
Option Strict Off
Option Explicit On

Imports DAO
Imports GBasic

Friend Class GMRSCancelBook
	
	Function DeleteAllGRSCancelBook(ByVal GCommit As Boolean) As Boolean
		
		Dim SQLQueryStr As String
		Dim GCheck As Boolean
		
		GCheck = True
		
		SQLQueryStr = "Delete From RSCancelBook"
		GCheck = MDB.ExecuteQuery(SQLQueryStr)
		
		If GCheck = False Then
			GBasicGBGlobal_definst.GB.Error.Class = "GMRSCancelBook"
			GBasicGBGlobal_definst.GB.Error.Method = "DeleteAllGRSCancelBook"
		End If
		
		' Assigning to the function name sets its return value, so this returns GCheck just as
		' Return would.
		DeleteAllGRSCancelBook = GCheck
		
	End Function
	
	Function AddNewGRSCancelBook(ByVal RSCancelBook As GRSCancelBook, ByVal GCommit As Boolean) As Boolean
		
		Dim SQLQueryStr As String
		Dim GCheck As Boolean
		
		GCheck = True
		
		' The eleven columns named here line up, position by position, with the values appended
		' below.
		SQLQueryStr = "INSERT INTO RSCancelBook (CompanyCode,CompanyName,Ticket,"
		SQLQueryStr = SQLQueryStr & "PriceGroupCode,Label,Quantity,UnitPrice,EuroUnitPrice,"
		SQLQueryStr = SQLQueryStr & "Amount,EuroAmount,NumTicket)"
		SQLQueryStr = SQLQueryStr & " VALUES (" & RSCancelBook.CompanyCode.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSCancelBook.CompanyName.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSCancelBook.Ticket.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSCancelBook.PriceGroupCode.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSCancelBook.Label.VBtoSQL()
		' Quantity goes in through implicit string conversion, unquoted; NumTicket below is
		' handled the same way.
		SQLQueryStr = SQLQueryStr & "," & RSCancelBook.Quantity
		SQLQueryStr = SQLQueryStr & "," & RSCancelBook.UnitPrice.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSCancelBook.EuroUnitPrice.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSCancelBook.Amount.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSCancelBook.euroAmount.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSCancelBook.NumTicket
		SQLQueryStr = SQLQueryStr & ")"
		
		If GCheck Then GCheck = MDB.ExecuteQuery(SQLQueryStr)
		
		If GCheck = False Then
			GBasicGBGlobal_definst.GB.Error.Class = "GRSCancelBook"
			GBasicGBGlobal_definst.GB.Error.Method = "AddNewGRSCancelBook"
			' The ticket value is stored in Info so that a failure report identifies which row
			' could not be inserted.
			GBasicGBGlobal_definst.GB.Error.Info = RSCancelBook.Ticket.Value
		End If
		
		Return GCheck
		
	End Function
	
End Class
