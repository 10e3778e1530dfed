' A connection dialog for the import program. On load it sets the title and icon, and it fills the
' captions and company list only when the program was started without command-line arguments. OK
' runs a chain of steps: look up the company, connect the cashier with the password, check the
' "SImport" right, then initialise the importer and, for dongle companies, check the dongle.
' Closing maps mContinue to DialogResult, so the caller gets OK only after that chain succeeds.
Option Strict Off
Option Explicit On
Friend Class frmConnect
	Inherits System.Windows.Forms.Form
	'------------------------------------------------------------------
	'-- Desc    : Connect  Form
	'------------------------------------------------------------------

	Private Enum EfrmConnect
		EcmdCancel = 1
		EcmdOK = 2
		ElblCompany = 3
		ElblPassword = 4
		ElblUserCode = 5
		EfraUser = 6
	End Enum
	''' <summary>
	''' Reset to False on each load and read by the Closed handler, which turns it into the
	''' DialogResult.
	''' </summary>
	Private mContinue As Boolean
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		Me.Close()
	End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		Dim CDK As GData.GCashDesk
		Dim GBP As GBasic.GBString
		Dim Res As Boolean
		
		GBP = New GBasic.GBString
		CDK = New GData.GCashDesk
		Res = True
		
		GGlobal.UI.Company.Code.Value = GcmbCompany.Text
		GGlobal.UI.Cashier.Code.Value = mskUserCode.Text
		GBP.Value = mskPassword.Text
		
		
		' Each step runs only if the previous one returned True, so any failure skips the rest and
		' shows the importer's error instead of closing.
		Res = GDataGDGlobal_definst.GD.FindCompany(GGlobal.UI.Company.Code, GGlobal.UI.Company)
		If Res Then
			Res = GDataGDGlobal_definst.GD.Connect(GGlobal.UI.Company.Code, GGlobal.UI.Cashier.Code, GBP, True, GGlobal.UI.Cashier, CDK)
		End If
		
		If Res Then Res = GGlobal.UI.Cashier.Allow("SImport")
		
		If Res Then
			GGImportGGImportGlobal_definst.GGIMP.InitAfterConnect(GGlobal.UI.Cashier, CDK, GGlobal.UI.Company)
			
			mContinue = True
			' Admins skip the dongle check. If a non-admin's check fails, the form still closes,
			' but with Cancel.
			If (GGlobal.UI.Company.WithDongle.Value And Not GGlobal.UI.Cashier.IsAdmin()) Then
				mContinue = GBasicGBGlobal_definst.GB.Dongle.CheckDongleMsgBox(CShort(GGlobal.UI.Company.Code.Value), False, 0)
			End If
			
			Me.Close()
		Else
			GUI.GErrorMessage.Display(GGImportGGImportGlobal_definst.GGIMP.Error, False, "")
		End If
		
	End Sub
	
	Private Sub frmConnect_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		mContinue = False
		Me.Text = GGPLApplication_definst.GetApplicationTitle(GPLApplication.ApplicationEnum.IqImport)
        Me.Icon = GGPLApplication_definst.GetApplicationIcon(GPLApplication.ApplicationEnum.IqImport)
		
		' Command() returns the command-line arguments. When any are given, the captions and
		' company combo are left unloaded.
		If Command() = "" Then
			Call loadMessage()
			Call loadGcmbCompany()
		End If
		
	End Sub
	
	Private Sub frmConnect_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
		If mContinue Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Else
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End If
		GcmbCompany.GConnectClose()
	End Sub
	
	Private Sub loadMessage()
		With Me
			.cmdOK.Text = GGlobal.MMessage.FindMessage(2, 2)
			.cmdCancel.Text = GGlobal.MMessage.FindMessage(2, 1)
			.fraUser.Text = GGlobal.MMessage.FindMessage(2, 6)
			.lblUserCode.Text = GGlobal.MMessage.FindMessage(2, 5)
			.lblPassword.Text = GGlobal.MMessage.FindMessage(2, 4)
			.lblCompany.Text = GGlobal.MMessage.FindMessage(2, 3)
		End With
	End Sub
	
	Private Sub loadGcmbCompany()
		Dim SQL As String
		' The combo shows "code name" but binds the trimmed code, which becomes the company code
		' read on OK.
		SQL = "SELECT ltrim(rtrim(Code)) as CCode,Code+' '+Name As CodeLabel"
		SQL = SQL & " FROM Company "
		SQL = SQL & " ORDER BY Code,Name"
		GcmbCompany.DSN = GDataGDGlobal_definst.GD.DSN
		GcmbCompany.SQL = SQL
		GcmbCompany.BoundColumn = "CCode"
		GcmbCompany.ListField = "CodeLabel"
		' With exactly one company, it is preselected and the combo is locked.
		If GDataGDGlobal_definst.GD.NumberOfCompany = 1 Then
			GcmbCompany.BoundText = GDataGDGlobal_definst.GD.CompanyCode.Value
			GcmbCompany.GEnabled = False
		End If
	End Sub
End Class
