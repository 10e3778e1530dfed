' Handles the write side of two report tables, SaleBook and VATBook, through the shared MDB
' connection, with a delete-all and a single-row insert for each. Every method runs one statement
' directly, returns whether it succeeded, and on failure records a class and method name in the
' shared GB.Error object. Date columns are formatted for the back end reported by MDB.BaseType.
Option Strict Off
Option Explicit On

Imports DAO
Imports GBasic

Public Class GMRSaleBook
	
	''' <summary>
	''' Empties SaleBook in one statement; the result is exactly what ExecuteQuery returns.
	''' </summary>
	Function DeleteAllGRSaleBook(ByVal GCommit As Boolean) As Boolean
		
		Dim SQLQueryStr As String
		Dim GCheck As Boolean
		
		GCheck = True
		
		SQLQueryStr = "DELETE FROM SaleBook"
		GCheck = MDB.ExecuteQuery(SQLQueryStr)
		
		If GCheck = False Then
			GBasicGBGlobal_definst.GB.Error.Class = "GMRSaleBook"
			GBasicGBGlobal_definst.GB.Error.Method = "DeleteAllGRSaleBook"
		End If
		
		Return GCheck
		
	End Function
	
	Function AddNewGRSaleBook(ByVal RSaleBook As GRSaleBook, ByVal GCommit As Boolean) As Boolean
		
		Dim SQLQueryStr As String
		Dim GCheck As Boolean
		
		GCheck = True
		
		' Eighteen columns are named across these four lines, and the values below follow the same
		' order, so a column change must be made in both places.
		SQLQueryStr = "INSERT INTO SaleBook (CompanyCode,Ticket,PriceGroupCode,Label,"
		SQLQueryStr = SQLQueryStr & "Quantity,Price,EuroPrice,Amount,EuroAmount"
		SQLQueryStr = SQLQueryStr & ",PeriodStartDate,PeriodEndDate,PeriodLabel"
		SQLQueryStr = SQLQueryStr & ",Col1,Col2,Col3,Col4,Col5,Col6)"
		SQLQueryStr = SQLQueryStr & " VALUES (" & RSaleBook.CompanyCode.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSaleBook.Ticket.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSaleBook.PriceGroupCode.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSaleBook.Label.VBtoSQL()
		' Quantity is the only value here appended without a conversion helper, so it goes in
		' unquoted through implicit conversion.
		SQLQueryStr = SQLQueryStr & "," & RSaleBook.Quantity
		SQLQueryStr = SQLQueryStr & "," & RSaleBook.Price.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSaleBook.EuroPrice.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSaleBook.Amount.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSaleBook.euroAmount.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSaleBook.PeriodStartDate.DateTimeVBtoSQL(MDB.BaseType)
		SQLQueryStr = SQLQueryStr & "," & RSaleBook.PeriodEndDate.DateTimeVBtoSQL(MDB.BaseType)
		SQLQueryStr = SQLQueryStr & "," & RSaleBook.PeriodLabel.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSaleBook.Col1.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSaleBook.Col2.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSaleBook.Col3.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSaleBook.Col4.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSaleBook.Col5.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSaleBook.Col6.VBtoSQL()
		SQLQueryStr = SQLQueryStr & ")"
		
		If GCheck Then GCheck = MDB.ExecuteQuery(SQLQueryStr)
		
		If GCheck = False Then
			GBasicGBGlobal_definst.GB.Error.Class = "GRSaleBook"
			GBasicGBGlobal_definst.GB.Error.Method = "AddNewGRSaleBook"
			' The ticket value is kept in Info to identify the row that failed.
			GBasicGBGlobal_definst.GB.Error.Info = RSaleBook.Ticket.Value
		End If
		
		Return GCheck
		
	End Function
	
	''' <summary>
	''' Empties VATBook in one statement; failures are reported under this class's name.
	''' </summary>
	Function DeleteAllGRVATBook(ByVal GCommit As Boolean) As Boolean
		
		Dim SQLQueryStr As String
		Dim GCheck As Boolean
		
		GCheck = True
		
		SQLQueryStr = "DELETE FROM VATBook"
		GCheck = MDB.ExecuteQuery(SQLQueryStr)
		
		If GCheck = False Then
			GBasicGBGlobal_definst.GB.Error.Class = "GMRSaleBook"
			GBasicGBGlobal_definst.GB.Error.Method = "DeleteAllGRVATBook"
		End If
		
		Return GCheck
		
	End Function
	
	''' <summary>
	''' Inserts one VATBook row with fifteen columns (amounts, period and the six Col fields), again
	''' in the same order as the column list.
	''' </summary>
	Function AddNewGRVATBook(ByVal RVATBook As GRVATBook, ByVal GCommit As Boolean) As Boolean
		
		Dim SQLQueryStr As String
		Dim GCheck As Boolean
		
		GCheck = True
		
		SQLQueryStr = "INSERT INTO VATBook (CompanyCode,Ticket,Label,Amount,TaxAmount,HTAmount"
		SQLQueryStr = SQLQueryStr & ",PeriodStartDate,PeriodEndDate,PeriodLabel"
		SQLQueryStr = SQLQueryStr & ",Col1,Col2,Col3,Col4,Col5,Col6)"
		SQLQueryStr = SQLQueryStr & " VALUES (" & RVATBook.CompanyCode.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RVATBook.Ticket.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RVATBook.Label.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RVATBook.Amount.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RVATBook.TaxAmount.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RVATBook.HTAmount.VBtoSQL()
		' Period dates go through DateTimeVBtoSQL with MDB.BaseType, matching how SaleBook stores
		' them.
		SQLQueryStr = SQLQueryStr & "," & RVATBook.PeriodStartDate.DateTimeVBtoSQL(MDB.BaseType)
		SQLQueryStr = SQLQueryStr & "," & RVATBook.PeriodEndDate.DateTimeVBtoSQL(MDB.BaseType)
		SQLQueryStr = SQLQueryStr & "," & RVATBook.PeriodLabel.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RVATBook.Col1.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RVATBook.Col2.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RVATBook.Col3.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RVATBook.Col4.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RVATBook.Col5.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RVATBook.Col6.VBtoSQL()
		SQLQueryStr = SQLQueryStr & ")"
		
		If GCheck Then GCheck = MDB.ExecuteQuery(SQLQueryStr)
		
		If GCheck = False Then
			GBasicGBGlobal_definst.GB.Error.Class = "GRSaleBook"
			GBasicGBGlobal_definst.GB.Error.Method = "AddNewGRVATBook"
		End If
		
		Return GCheck
		
	End Function
	
End Class
