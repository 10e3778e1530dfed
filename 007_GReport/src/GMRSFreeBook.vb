' Maintains the RSFreeBook table through the shared MDB connection: one method empties it, one
' inserts a row built from a GRSFreeBook, and one reads every row back into GRSFreeBook objects.
' Reading goes through GetReportSFreeBooks, which runs the SELECT, hands each recordset row to
' InitReport for field mapping, and then closes the recordset. Write failures are recorded in the
' shared GB.Error object.
Option Strict Off
Option Explicit On

Imports DAO
Imports GBasic

Public Class GMRSFreeBook
	
	Function DeleteAllGRSFreeBook(ByVal GCommit As Boolean) As Boolean
		
		Dim SQLQueryStr As String
		Dim GCheck As Boolean
		
		GCheck = True
		
		SQLQueryStr = "Delete From RSFreeBook"
		GCheck = MDB.ExecuteQuery(SQLQueryStr)
		
		If GCheck = False Then
			GBasicGBGlobal_definst.GB.Error.Class = "GMRSFreeBook"
			GBasicGBGlobal_definst.GB.Error.Method = "DeleteAllGRSFreeBook"
		End If
		
		Return GCheck
		
	End Function
	
	Function AddNewGRSFreeBook(ByVal RSFreeBook As GRSFreeBook, ByVal GCommit As Boolean) As Boolean
		
		Dim SQLQueryStr As String
		Dim GCheck As Boolean
		
		GCheck = True
		
		SQLQueryStr = "INSERT INTO RSFreeBook (CompanyCode,CompanyName,PriceGroupCode,PriceGroupLabel,"
		' Fourteen columns are listed and fourteen values follow in the same order; NumTicket and
		' InfoQte are appended unquoted through implicit conversion.
		SQLQueryStr = SQLQueryStr & "NumTicket,Ticket,Label,InfoQte,Info,InfoLabel,Info1Label,Info1Value,Info2Label,Info2Value)"
		SQLQueryStr = SQLQueryStr & " VALUES (" & RSFreeBook.CompanyCode.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSFreeBook.CompanyName.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSFreeBook.PriceGroupCode.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSFreeBook.PriceGroupLabel.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSFreeBook.NumTicket
		SQLQueryStr = SQLQueryStr & "," & RSFreeBook.Ticket.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSFreeBook.Label.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSFreeBook.InfoQte
		SQLQueryStr = SQLQueryStr & "," & RSFreeBook.Info.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSFreeBook.InfoLabel.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSFreeBook.Info1Label.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSFreeBook.Info1Value.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSFreeBook.Info2Label.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSFreeBook.Info2Value.VBtoSQL()
		SQLQueryStr = SQLQueryStr & ")"
		
		If GCheck Then GCheck = MDB.ExecuteQuery(SQLQueryStr)
		
		If GCheck = False Then
			GBasicGBGlobal_definst.GB.Error.Class = "GRSFreeBook"
			GBasicGBGlobal_definst.GB.Error.Method = "AddNewGRSFreeBook"
			GBasicGBGlobal_definst.GB.Error.Info = RSFreeBook.Ticket.Value
		End If
		
		Return GCheck
		
	End Function
	
	''' <summary>
	''' Appends one GRSFreeBook per RSFreeBook row to the caller's list, leaving existing entries in
	''' place. It returns whatever ExecuteQueryWithResult reported, so with zero rows the list is
	''' unchanged and the result reflects only the query.
	''' </summary>
	Function GetReportSFreeBooks(ByRef RSFreeBooks As List(Of GRSFreeBook)) As Boolean
		Dim SQLQueryStr As String
		Dim reportResult As Recordset = Nothing
		Dim RSFreeBook As GRSFreeBook = New GRSFreeBook
		Dim ResultQte As Integer
		
		Try
			SQLQueryStr =          "SELECT CompanyCode, CompanyName, PriceGroupCode, PriceGroupLabel, NumTicket, Ticket, Label,"
			SQLQueryStr = SQLQueryStr & "InfoQte, Info, InfoLabel, Info1Label, Info1Value, Info2Label, Info2Value"
			SQLQueryStr = SQLQueryStr & " FROM RSFreeBook"
			
			GetReportSFreeBooks = MDB.ExecuteQueryWithResult(SQLQueryStr, reportResult, ResultQte)
			' Rows are read only when the query succeeded and reported at least one row.
			If GetReportSFreeBooks And ResultQte > 0 Then
				While Not reportResult.EOF
					InitReport(reportResult , RSFreeBook )
					RSFreeBooks.Add(RSFreeBook)
					' A fresh object is created for each row because the list holds the reference
					' just added; refilling the same object would make every entry show the last
					' row.
					RSFreeBook = Nothing
					RSFreeBook = New GRSFreeBook
					reportResult.MoveNext
				End While
			End If
		Finally
			' The Finally block closes the recordset even when mapping throws; the exception
			' itself is not caught and reaches the caller.
			If reportResult IsNot Nothing then 
				reportResult.Close
			End If	
		End Try
	End Function
	
	''' <summary>
	''' Copies each column of the current recordset row into the matching property, converting
	''' through SQLToVB except for NumTicket and InfoQte, which are assigned directly.
	''' </summary>
	Private Sub InitReport(ByVal reportResult As Recordset, ByRef RSFreeBook As GRSFreeBook)
		RSFreeBook.CompanyCode.SQLToVB(reportResult.Fields("CompanyCode").Value)
		RSFreeBook.CompanyName.SQLToVB(reportResult.Fields("CompanyName").Value)
		RSFreeBook.PriceGroupCode.SQLToVB(reportResult.Fields("PriceGroupCode").Value)
		RSFreeBook.PriceGroupLabel.SQLToVB(reportResult.Fields("PriceGroupLabel").Value)
		RSFreeBook.NumTicket = reportResult.Fields("NumTicket").Value
		RSFreeBook.Ticket.SQLToVB(reportResult.Fields("Ticket").Value)
		RSFreeBook.Label.SQLToVB(reportResult.Fields("Label").Value)
		RSFreeBook.InfoQte = reportResult.Fields("InfoQte").Value
		RSFreeBook.Info.SQLToVB(reportResult.Fields("Info").Value)
		RSFreeBook.InfoLabel.SQLToVB(reportResult.Fields("InfoLabel").Value)
		RSFreeBook.Info1Label.SQLToVB(reportResult.Fields("Info1Label").Value)
		RSFreeBook.Info1Value.SQLToVB(reportResult.Fields("Info1Value").Value)
		RSFreeBook.Info2Label.SQLToVB(reportResult.Fields("Info2Label").Value)
		RSFreeBook.Info2Value.SQLToVB(reportResult.Fields("Info2Value").Value)
	End Sub
	
End Class
