Option Strict Off
Option Explicit On

Friend Class GMADMConfig
	
	''' <summary>
	''' The statement has no Where clause, so every row of Config is rewritten. With GCommit True
	''' the query runs inside its own transaction and EndTransaction receives Success. With GCommit
	''' False no transaction is opened here, and Success starts True so the query still runs.
	''' </summary>
	Public Function Update(ByVal ADMConfig As GADMConfig, ByVal GCommit As Boolean) As Boolean
		Dim SQLstring As String
		Dim Success As Boolean = True
		
		SQLstring = "UPDATE Config SET Administrator=" & VBtoSQL(ADMConfig.Administrator)
		SQLstring = SQLstring & ", Password=" & VBtoSQL(ADMConfig.Password)
		SQLstring = SQLstring & ", ActiveSeason=" & VBtoSQL(ADMConfig.ActiveSeason)
		
		If GCommit Then Success = GGlobal.MDB.BeginTransaction()
		If Success Then Success = GGlobal.MDB.ExecuteQuery(SQLstring)
		If GCommit Then GGlobal.MDB.EndTransaction(Success)
		
		If Not Success Then
			GGlobal.GADMI.Error.Class = "GMADMConfig"
			GGlobal.GADMI.Error.Method = "Update"
			GGlobal.GADMI.Error.Info = ""
		End If
		Update = Success
	End Function
	
	Public Function FindConfig(ByRef ADMConfig As GADMConfig) As Boolean
		Dim GRS As GBasic.GMDBResultSet
		Dim RowsCount As Integer
		Dim Success As Boolean
		Dim SQLString As String
		
		SQLString = "SELECT Administrator, Password, ActiveSeason"
		SQLString = SQLString & " FROM Config"
		
		Success = GGlobal.MDB.ExecuteQueryWithResult(SQLString, GRS, RowsCount)
		' Exactly one Config row is required. Zero or several rows give False and leave ADMConfig
		' unchanged.
		Success = Success And RowsCount = 1
		If Success Then
			ADMConfig.Administrator = SQLtoVB(GRS.rdoColumns("Administrator").Value)
			ADMConfig.Password = SQLtoVB(GRS.rdoColumns("Password").Value)
			ADMConfig.ActiveSeason = SQLtoVB(GRS.rdoColumns("ActiveSeason").Value)
		End If
		
		FindConfig = Success
	End Function
End Class
