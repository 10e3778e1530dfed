' Writes and removes rows of the RecycledKeycard table through the shared MDB connection, building
' each SQL statement as text from the fields of a GRRecycledKeycard. Every method follows the same
' sequence: build the statement, open a transaction if the commit flag is set, execute, close that
' transaction with the outcome, and on failure record this class and the method name in the shared
' GB.Error object before returning False. When the flag is False, no transaction is opened or
' closed here.
Option Strict Off
Option Explicit On


Public Class GMRRecycledKeycard

	''' <summary>
	''' Inserts one row; the column list and the VALUES list are built separately, so a column added
	''' to one must be added at the same position in the other.
	''' </summary>
	Function AddNewGRRecycledKeycard(ByVal p_RRecycledKeycard As GRRecycledKeycard, ByVal p_GCommit As Boolean) As Boolean
		
		Dim SQLQueryStr As String
		Dim GCheck As Boolean = True
		
		SQLQueryStr = "INSERT INTO RecycledKeycard (" & _
		              "CompanyCode, " & _
		              "SCashState_InternalRef, " & _
		              "InternalRef, " & _
		              "SerialNumber, " & _
		              "RecycledDate, " & _
		              "Col1, " & _
		              "Col2, " & _
		              "Col3, " & _
		              "Col4, " & _
		              "Col5, " & _
		              "Col6, " & _
		              "NbOfTimes, " & _
		              "FirstTimeDate, " & _
		              "LastTimeDate" & _
		              ") VALUES"
		
		SQLQueryStr = SQLQueryStr & "( " & p_RRecycledKeycard.CompanyCode.VBtoSQL
		SQLQueryStr = SQLQueryStr & ", " & p_RRecycledKeycard.SCashState_InternalRef.VBtoSQL
		SQLQueryStr = SQLQueryStr & ", " & p_RRecycledKeycard.InternalRef.VBtoSQL
		SQLQueryStr = SQLQueryStr & ", " & p_RRecycledKeycard.SerialNumber.VBtoSQL
		' Date columns are formatted according to MDB.BaseType, so the date text follows the back
		' end that MDB reports.
		SQLQueryStr = SQLQueryStr & ", " & p_RRecycledKeycard.RecycledDate.DateTimeVBtoSQL(MDB.BaseType)
		SQLQueryStr = SQLQueryStr & ", " & p_RRecycledKeycard.Col1.VBtoSQL
		SQLQueryStr = SQLQueryStr & ", " & p_RRecycledKeycard.Col2.VBtoSQL
		SQLQueryStr = SQLQueryStr & ", " & p_RRecycledKeycard.Col3.VBtoSQL
		SQLQueryStr = SQLQueryStr & ", " & p_RRecycledKeycard.Col4.VBtoSQL
		SQLQueryStr = SQLQueryStr & ", " & p_RRecycledKeycard.Col5.VBtoSQL
		SQLQueryStr = SQLQueryStr & ", " & p_RRecycledKeycard.Col6.VBtoSQL
		
		' NbOfTimes is appended through VB's implicit string conversion rather than VBtoSQL, so it
		' goes in unquoted.
		SQLQueryStr = SQLQueryStr & ", " & p_RRecycledKeycard.NbOfTimes
		
		SQLQueryStr = SQLQueryStr & ", " & p_RRecycledKeycard.FirstTimeDate.DateTimeVBtoSQL(MDB.BaseType)
		SQLQueryStr = SQLQueryStr & ", " & p_RRecycledKeycard.LastTimeDate.DateTimeVBtoSQL(MDB.BaseType)
		SQLQueryStr = SQLQueryStr & ")"
		
		' GCheck starts True, so without the commit flag the query still runs; with the flag set,
		' a failed BeginTransaction stops the query.
		If p_GCommit Then GCheck = MDB.BeginTransaction
		
		If GCheck Then GCheck = MDB.ExecuteQuery(SQLQueryStr)
		
		' EndTransaction is called whenever a transaction was requested, even after a failed begin
		' or query, and it receives the final GCheck.
		If p_GCommit Then MDB.EndTransaction(GCheck)
		
		If GCheck = False Then
			GBasicGBGlobal_definst.GB.Error.Class = "GMRRecycledKeycard"
			GBasicGBGlobal_definst.GB.Error.Method = "AddNewGRRecycledKeycard"
		End If
		
		Return GCheck
		
	End Function
	
	''' <summary>
	''' Removes the row identified by CompanyCode, SCashState_InternalRef and InternalRef;
	''' VBtoSQLEgal is appended straight after each column name, so it supplies the comparison as
	''' well as the value.
	''' </summary>
	Function DeleteGRRecycledKeycard(ByVal p_RRecycledKeycard As GRRecycledKeycard, ByVal p_GCommit As Boolean) As Boolean
		
		Dim SQLQueryStr As String
		Dim GCheck As Boolean
		
		GCheck = True
		
		SQLQueryStr = "DELETE FROM RecycledKeycard WHERE "
		SQLQueryStr = SQLQueryStr & "CompanyCode" & p_RRecycledKeycard.CompanyCode.VBtoSQLEgal
		SQLQueryStr = SQLQueryStr & "AND SCashstate_InternalRef" & p_RRecycledKeycard.SCashState_InternalRef.VBtoSQLEgal
		SQLQueryStr = SQLQueryStr & "AND InternalRef" & p_RRecycledKeycard.InternalRef.VBtoSQLEgal
		
		If p_GCommit Then GCheck = MDB.BeginTransaction
		
		If GCheck Then GCheck = MDB.ExecuteQuery(SQLQueryStr)
		
		If p_GCommit Then MDB.EndTransaction(GCheck)
		
		If GCheck = False Then
			GBasicGBGlobal_definst.GB.Error.Class = "GMRRecycledKeycard"
			GBasicGBGlobal_definst.GB.Error.Method = "DeleteGRRecycledKeycard"
		End If
		
		Return GCheck
		
	End Function
	
	''' <summary>
	''' Empties the whole RecycledKeycard table, with the same optional transaction handling as the
	''' other methods.
	''' </summary>
	Function DeleteAllGRRecycledKeycard(ByVal p_GCommit As Boolean) As Boolean
		
		Dim SQLQueryStr As String
		Dim GCheck As Boolean
		
		GCheck = True
		
		SQLQueryStr = "DELETE FROM RecycledKeycard "
		
		If p_GCommit Then GCheck = MDB.BeginTransaction
		
		If GCheck Then GCheck = MDB.ExecuteQuery(SQLQueryStr)
		If p_GCommit Then MDB.EndTransaction(GCheck)
		
		If GCheck = False Then
			GBasicGBGlobal_definst.GB.Error.Class = "GMRRecycledKeycard"
			GBasicGBGlobal_definst.GB.Error.Method = "DeleteAllGRRecycledKeycard"
		End If
		
		Return GCheck

	End Function
	
End Class
