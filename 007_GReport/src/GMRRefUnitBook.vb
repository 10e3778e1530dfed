' Clears and fills the RefUnitBook table through the shared MDB connection, one SQL statement per
' call. Each method reports success as True or False, and failures are recorded in the shared
' GB.Error object. The statements run directly, with no transaction opened here.
Option Strict Off
Option Explicit On

Imports DAO
Imports GBasic

Public Class GMRRefUnitBook
	
	''' <summary>
	''' Removes every RefUnitBook row in one statement; the returned value is exactly what
	''' ExecuteQuery reports.
	''' </summary>
	Function DeleteAllGRRefUnitBook(ByVal GCommit As Boolean) As Boolean
		
		Dim SQLQueryStr As String
		Dim GCheck As Boolean
		
		GCheck = True
		
		SQLQueryStr = "DELETE FROM RefUnitBook"
		GCheck = MDB.ExecuteQuery(SQLQueryStr)
		
		If GCheck = False Then
			GBasicGBGlobal_definst.GB.Error.Class = "GMRRefUnitBook"
			GBasicGBGlobal_definst.GB.Error.Method = "DeleteAllGRRefUnitBook"
		End If
		
		Return GCheck
		
	End Function
	
	''' <summary>
	''' Inserts one row; columns and values are appended in matching order, so any new column must
	''' be added at the same position in both lists.
	''' </summary>
	Function AddNewGRRefUnitBook(ByVal RRefUnitBook As GRRefUnitBook, ByVal GCommit As Boolean) As Boolean
		
		Dim SQLQueryStr As String
		Dim GCheck As Boolean
		
		GCheck = True
		
		SQLQueryStr = "INSERT INTO RefUnitBook ("
		SQLQueryStr = SQLQueryStr & "CompanyCode,Ticket,PriceGroupCode,"
		SQLQueryStr = SQLQueryStr & "Label,Quantity,Price,Amount,EuroAmount"
		SQLQueryStr = SQLQueryStr & ",Col1,Col2,Col3,Col4,Col5,Col6,Count"
		SQLQueryStr = SQLQueryStr & ",PeriodStartDate,PeriodEndDate,PeriodLabel)"
		SQLQueryStr = SQLQueryStr & " VALUES (" & RRefUnitBook.CompanyCode.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RRefUnitBook.Ticket.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RRefUnitBook.PriceGroupCode.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RRefUnitBook.Label.VBtoSQL()
		' Quantity is appended through VB's implicit string conversion instead of VBtoSQL, so it
		' is written unquoted.
		SQLQueryStr = SQLQueryStr & "," & RRefUnitBook.Quantity
		SQLQueryStr = SQLQueryStr & "," & RRefUnitBook.Price.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RRefUnitBook.Amount.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RRefUnitBook.euroAmount.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RRefUnitBook.Col1.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RRefUnitBook.Col2.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RRefUnitBook.Col3.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RRefUnitBook.Col4.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RRefUnitBook.Col5.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RRefUnitBook.Col6.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RRefUnitBook.Count.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RRefUnitBook.PeriodStartDate.DateTimeVBtoSQL(MDB.BaseType)
		SQLQueryStr = SQLQueryStr & "," & RRefUnitBook.PeriodEndDate.DateTimeVBtoSQL(MDB.BaseType)
		SQLQueryStr = SQLQueryStr & "," & RRefUnitBook.PeriodLabel.VBtoSQL()
		SQLQueryStr = SQLQueryStr & ")"
		
		If GCheck Then GCheck = MDB.ExecuteQuery(SQLQueryStr)
		
		If GCheck = False Then
			GBasicGBGlobal_definst.GB.Error.Class = "GRRefUnitBook"
			GBasicGBGlobal_definst.GB.Error.Method = "AddNewGRRefUnitBook"
			' Info is reset to an empty string so that text left by an earlier failure is not
			' reported along with this one.
			GBasicGBGlobal_definst.GB.Error.Info = ""
		End If
		
		Return GCheck
		
	End Function
	
End Class
