Option Strict Off
Option Explicit On
Public Class GMCompactDB
	
	Public Function Compact(ByRef Company As String) As Boolean
        Dim End_Renamed As String
		Dim Success As Boolean
		
        ' Connections are dropped before any file is compacted. ConnectAll restores them
        ' afterwards whether or not compaction succeeded.
        GGlobal.GADMI.DisconnectAll()
		Success = True

		' Dir with a pattern starts the listing. Dir() continues it and returns "" when done,
		' which ends the loop, as does the first failure.
		End_Renamed = Dir(GBasic.GB.GPath & "\DB\*.mdb")
		Do Until End_Renamed = "" Or Not Success
			Success = GBasic.GB.CompactDatabase(GBasic.GB.GPath & "\DB\" & End_Renamed, True)
			End_Renamed = Dir()
		Loop 
		If Success Then Success = GBasic.GB.CompactDatabase(GBasic.GB.GPath & "\DB\" & Company & "\GAccount.mdb", True)
        If Success Then Success = GBasic.GB.CompactDatabase(GBasic.GB.GPath & "\DB\" & Company & "\GInvoicing.mdb", True)

        GGlobal.GADMI.ConnectAll()

        Compact = Success
	End Function
End Class
