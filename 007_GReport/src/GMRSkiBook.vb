' Maintains counter rows (Count, CountSeason, CountAM, CountPM) in the SkiBook table, located by
' col1 and col2, through the shared MDB connection. AddNewGRSkiBook merges a record by inserting a
' new row or adding to the stored counters. AddNewGRSkiBookA creates a row with all counters at
' zero. UpdateGRSkiBook adds to the counters of rows whose one key matches and whose other key
' falls in a date range. Failures are recorded in the shared GB.Error object.
Option Strict Off
Option Explicit On

Imports DAO
Imports GBasic

Friend Class GMRSkiBook
	
	Function DeleteAllGRSkiBook(ByVal GCommit As Boolean) As Boolean
		
		Dim SQLQueryStr As String
		Dim GCheck As Boolean
		
		GCheck = True
		
		SQLQueryStr = "DELETE FROM SkiBook"
		GCheck = MDB.ExecuteQuery(SQLQueryStr)
		
		If GCheck = False Then
			GBasicGBGlobal_definst.GB.Error.Class = "GMRSkiBook"
			GBasicGBGlobal_definst.GB.Error.Method = "DeleteAllGRSkiBook"
		End If
		
		DeleteAllGRSkiBook = GCheck
		
	End Function
	
	''' <summary>
	''' Reads the counters stored for the same col1 and col2, then builds either an INSERT or an
	''' UPDATE, closes the lookup recordset, and only then runs the write.
	''' </summary>
	Function AddNewGRSkiBook(ByVal RSkiBook As GRSkiBook, ByVal GCommit As Boolean) As Boolean
		
		Dim SQLQueryStr As String
		Dim GCheck As Boolean
		Dim RSkiBook1 As New GRSkiBook
		Dim ResultQte As Integer
		Dim ResultRS As Recordset = Nothing
		Dim Count As Double
		Dim CountSaison As Double
		Dim CountAM As Double
		Dim CountPM As Double
		
		GCheck = True
		
		SQLQueryStr = "select Count,CountSeason, CountAM,CountPM from SkiBook "
		SQLQueryStr = SQLQueryStr & "where col1 " & RSkiBook.Col1.VBtoSQLEgal()
		SQLQueryStr = SQLQueryStr & " and col2 " & RSkiBook.Col2.VBtoSQLEgal()
		' If the lookup fails, GCheck becomes False, so whichever statement is built below is not
		' executed.
		If GCheck Then GCheck = MDB.ExecuteQueryWithResult(SQLQueryStr, ResultRS, ResultQte)
		' With no matching row, the record's own counters, keys and labels are inserted as they
		' are.
		If ResultQte = 0 Then
			SQLQueryStr = "INSERT INTO SkiBook ("
			SQLQueryStr = SQLQueryStr & "Count,CountSeason,CountAM,CountPM,col1,col1label,col2,col2label)"
			SQLQueryStr = SQLQueryStr & "VALUES (" & RSkiBook.Count.VBtoSQL()
			SQLQueryStr = SQLQueryStr & "," & RSkiBook.CountSeason.VBtoSQL()
			SQLQueryStr = SQLQueryStr & "," & RSkiBook.CountAM.VBtoSQL()
			SQLQueryStr = SQLQueryStr & "," & RSkiBook.CountPM.VBtoSQL()
			SQLQueryStr = SQLQueryStr & "," & RSkiBook.Col1.VBtoSQL()
			SQLQueryStr = SQLQueryStr & "," & RSkiBook.Col1label.VBtoSQL()
			SQLQueryStr = SQLQueryStr & "," & RSkiBook.Col2.VBtoSQL()
			SQLQueryStr = SQLQueryStr & "," & RSkiBook.Col2label.VBtoSQL()
			SQLQueryStr = SQLQueryStr & ")"
		Else
			' Stored counters are read with CInt and added to the incoming values; for example, a
			' stored Count of 5 and an incoming Count of 3 write count = 8. If several rows match,
			' the first row's values are used and all matching rows are updated.
			Count = CInt(ResultRS.Fields("count").Value) + RSkiBook.Count.Value
			CountSaison = CInt(ResultRS.Fields("countSeason").Value) + RSkiBook.CountSeason.Value
			CountAM = CInt(ResultRS.Fields("countAM").Value) + RSkiBook.CountAM.Value
			CountPM = CInt(ResultRS.Fields("countPM").Value) + RSkiBook.CountPM.Value
			
			SQLQueryStr = "update SkiBook set "
			SQLQueryStr = SQLQueryStr & " count = " & Count
			SQLQueryStr = SQLQueryStr & ", countSeason = " & CountSaison
			SQLQueryStr = SQLQueryStr & ", countAM = " & CountAM
			SQLQueryStr = SQLQueryStr & ", countPM = " & CountPM
			SQLQueryStr = SQLQueryStr & " where col1 " & RSkiBook.Col1.VBtoSQLEgal()
			SQLQueryStr = SQLQueryStr & " and col2 " & RSkiBook.Col2.VBtoSQLEgal()
		End If
		' The recordset is closed before the write runs, whichever branch was taken.
		If Not ResultRS Is Nothing Then ResultRS.Close()
		
		If GCheck Then GCheck = MDB.ExecuteQuery(SQLQueryStr)
		
		If GCheck = False Then
			GBasicGBGlobal_definst.GB.Error.Class = "GRSkiBook"
			GBasicGBGlobal_definst.GB.Error.Method = "AddNewGRSkiBook"
			GBasicGBGlobal_definst.GB.Error.Info = ""
		End If
		
		Return GCheck
		
	End Function
	
	''' <summary>
	''' Lets the database add the incoming counters to the stored ones, so no prior read is needed;
	''' col chooses which key is held equal and which is bounded by the range from datebegin to
	''' DateEnd.
	''' </summary>
	Function UpdateGRSkiBook(ByVal RSkiBook As GRSkiBook, ByVal col As Short, ByVal datebegin As GBDate, ByVal DateEnd As GBDate, ByVal GCommit As Boolean) As Boolean
		
		Dim SQLQueryStr As String
		Dim GCheck As Boolean
		Dim RSkiBook1 As New GRSkiBook
		
		GCheck = True
		
		SQLQueryStr = "update SkiBook set "
		SQLQueryStr = SQLQueryStr & " count = (count + " & RSkiBook.Count.Value
		SQLQueryStr = SQLQueryStr & "), countSeason = (countSeason + " & RSkiBook.CountSeason.Value
		SQLQueryStr = SQLQueryStr & "), countAM = (CountAM + " & RSkiBook.CountAM.Value
		SQLQueryStr = SQLQueryStr & "), countPM = (CountPM + " & RSkiBook.CountPM.Value
		SQLQueryStr = SQLQueryStr & ")"
		' With col equal to 1, col2 must match and col1 must lie in the range; any other value of
		' col swaps the two.
		If col = 1 Then
			SQLQueryStr = SQLQueryStr & " where col2 " & RSkiBook.Col2.VBtoSQLEgal()
			' Both bounds are DateFormatStringRevDB text wrapped in single quotes and compared
			' with >= and <=, so rows equal to either bound are included.
			SQLQueryStr = SQLQueryStr & " and col1 " & ">= '" & datebegin.DateFormatStringRevDB
			SQLQueryStr = SQLQueryStr & "' and col1 " & "<= '" & DateEnd.DateFormatStringRevDB
			SQLQueryStr = SQLQueryStr & "' "
		Else
			SQLQueryStr = SQLQueryStr & " where col1 " & RSkiBook.Col1.VBtoSQLEgal()
			SQLQueryStr = SQLQueryStr & " and col2 " & ">= '" & datebegin.DateFormatStringRevDB
			SQLQueryStr = SQLQueryStr & "' and col2 " & "<= '" & DateEnd.DateFormatStringRevDB
			SQLQueryStr = SQLQueryStr & "' "
		End If
		
		If GCheck Then GCheck = MDB.ExecuteQuery(SQLQueryStr)
		
		If GCheck = False Then
			GBasicGBGlobal_definst.GB.Error.Class = "GRSkiBook"
			GBasicGBGlobal_definst.GB.Error.Method = "AddNewGRSkiBook"
			GBasicGBGlobal_definst.GB.Error.Info = ""
		End If
		
		Return GCheck
		
	End Function
	
	''' <summary>
	''' Inserts a row for the given keys and labels with all four counters at zero, which
	''' UpdateGRSkiBook or the update branch of AddNewGRSkiBook can then increase.
	''' </summary>
	Function AddNewGRSkiBookA(ByVal RSkiBook As GRSkiBook, ByVal GCommit As Boolean) As Boolean
		
		Dim SQLQueryStr As String
		Dim GCheck As Boolean
		Dim RSkiBook1 As New GRSkiBook
		
		GCheck = True
		
		SQLQueryStr = "INSERT INTO SkiBook ("
		SQLQueryStr = SQLQueryStr & "Count,CountSeason,CountAM,CountPM,col1,col1label,col2,col2label)"
		SQLQueryStr = SQLQueryStr & "VALUES (0,0,0,0"
		SQLQueryStr = SQLQueryStr & "," & RSkiBook.Col1.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSkiBook.Col1label.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSkiBook.Col2.VBtoSQL()
		SQLQueryStr = SQLQueryStr & "," & RSkiBook.Col2label.VBtoSQL()
		SQLQueryStr = SQLQueryStr & ")"
		
		If GCheck Then GCheck = MDB.ExecuteQuery(SQLQueryStr)
		
		If GCheck = False Then
			GBasicGBGlobal_definst.GB.Error.Class = "GRSkiBook"
			GBasicGBGlobal_definst.GB.Error.Method = "AddNewGRSkiBook"
			GBasicGBGlobal_definst.GB.Error.Info = ""
		End If
		
		Return GCheck
		
	End Function
	
End Class
