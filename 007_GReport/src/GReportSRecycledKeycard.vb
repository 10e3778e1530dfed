' Copies the RecycledKeycard table into the RSRecycledKeycard work table and prints it for one
' company. Make rebuilds the work table; Edit sets the captions, passes the company name as a
' report parameter and launches the report file named in configuration.
Option Strict Off
Option Explicit On

Public Class GReportSRecycledKeycard
	
	
	''' <summary>
	''' Returns False when rows were found and copied, True when the query failed or returned
	''' nothing; the delete result is ignored. The loop stops after the first failed AddNew, once it
	''' has moved past that row.
	''' </summary>
	Public Function Make() As Boolean
		Dim RsDev As DAO.Recordset = Nothing
        Dim NbRecordRS As Integer

		Dim SQL As String
		Dim RecordRSOk As Boolean
		
        Dim GRSRecycledKeycard As New GRSRecycledKeycard
		
		GGlobal.MRSRecycledKeycard.DeleteAllGRSRecycledKeycard(True)
				
		SQL = "SELECT * FROM RecycledKeycard"
		
        RecordRSOk = GSaleGSLGlobal_definst.GSL.ExecuteQueryWithResult(SQL, RsDev, NbRecordRS)
		
		If NbRecordRS > 0 And RecordRSOk Then
			Do While Not RsDev.EOF And RecordRSOk
				
                GRSRecycledKeycard.CompanyCode.Value = RsDev.Fields("CompanyCode").Value

                GRSRecycledKeycard.InternalRef.Value = RsDev.Fields("InternalRef").Value
                GRSRecycledKeycard.RecycledDate.Value = RsDev.Fields("RecycledDate").Value
                GRSRecycledKeycard.SCashState_InternalRef.Value = RsDev.Fields("SCashState_InternalRef").Value
                GRSRecycledKeycard.SerialNumber.Value = RsDev.Fields("SerialNumber").Value

                RecordRSOk = GRSRecycledKeycard.AddNew(True)
				
				RsDev.MoveNext()
			Loop 
			Make = False
		Else
			Make = True
		End If
		
        GBasic.GMDBDAO.SafeCloseResult(RsDev)
	End Function
	
	Private Enum Label
		EReportTitle
		ESerialNumber
		ERecycledDate
		ECountTotal
	End Enum
	
	Public Function Edit(ByVal destination As Short, ByVal CompanyCode As GBasic.GBString, ByVal windowTitle As String) As Boolean

		Dim Title As String = ""
        Dim RecordRSOk As Boolean
        Dim GCompany As New GData.GCompany

        Dim HeaderStart As Integer

		RecordRSOk = True
		
        ' Slots are numbered from the value RSHeader.Edit returns, so these three follow the
        ' header's own formulas whatever their count.
        HeaderStart = GGlobal.GRI.RSHeader.Edit(Nothing)

		GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(36, 0)
		GGlobal.GRI.CR.WindowTitle = windowTitle
		
		GGlobal.GRI.CR.FFormulas((HeaderStart + 1)) = "FRHSerialNumber='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(36, 1)) & "'"
		GGlobal.GRI.CR.FFormulas((HeaderStart + 2)) = "FRHRecycledDate='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(36, 2)) & "'"

		GGlobal.GRI.CR.FFormulas((HeaderStart + 3)) = "FGH1CountTotal='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(36, 3)) & " : '"
		
        ' The company name is passed as the PCompanyCode parameter; the lookup result is not
        ' checked.
        RecordRSOk = GDataGDGlobal_definst.GD.FindCompany(CompanyCode, GCompany)

		GGlobal.GRI.CR.ParameterFields(0) = "PCompanyCode;" & GCompany.Name.Value & ";TRUE"
		
        RecordRSOk = GGlobal.Config.ReadString("ReportRecycledKeycard", "Report", String.Empty, Title, False)
		If RecordRSOk Then
			GGlobal.GRI.CR.ReportFileName = GBasicGBGlobal_definst.GB.G7Path & "\" & Title
			GGlobal.GRI.CR.Destination = destination
			
			GGlobal.GRI.InitCR()
			
			GGlobal.GRI.CR.Action = 1
		End If
		
		' Returns whether the report file name was read, which is also whether the report was
		' launched.
		Edit = RecordRSOk
	End Function
End Class
