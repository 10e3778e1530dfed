' Shows a login dialog where the user picks a company and enters a user code and password. OK
' validates them through GD and GGEXP, then connects the company database. mContinue is reset on
' load and set only when OK succeeds and any dongle check passes. The Closed handler turns
' mContinue into DialogResult OK or Cancel, so the caller reads the outcome once the form has
' closed.
Option Strict Off
Option Explicit On
Imports GBasic
Imports GData
Friend Class frmConnect
	Inherits System.Windows.Forms.Form
	
	' type de variable
    Private Enum EfrmConnect
        EcmdCancel = 1
        EcmdOK = 2
        ElblCompany = 3
        ElblPassword = 4
        ElblUserCode = 5
        EfraUser = 6
    End Enum
	
	'contains true if user sets OK, false otherwise
	Private mContinue As Boolean
	
	
	'UPGRADE_WARNING: Event cmdCancel.Click may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		
		Me.Close()
		
	End Sub
	
	'UPGRADE_WARNING: Event cmdOK.Click may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		
		Dim Password As New GBString
		Dim OK As Boolean
		
		OK = True
		
		With GGEXP
			
			.Company.Code.Value = GcmbCompany.Text
			.Cashier.Code.Value = mskUserCode.Text
			Password.Value = mskPassword.Text
			
			' Each step runs only if the one before it succeeded: the company lookup fills
			' .Company, Connect fills .Cashier, then the "SExport" right is checked and the
			' company database is connected; on the first failure .Error is left for display.
			OK = GD.FindCompany(.Company.Code, .Company)
			If OK Then OK = GD.Connect(.Company.Code, .Cashier.Code, Password, True, .Cashier, New GCashDesk)
			If OK Then OK = .Cashier.Allow("SExport")
			If OK Then OK = .ConnectDBUnderCompany
			
			If OK Then
				
				mContinue = True
				
				' Admins skip the dongle check; for everyone else a failed check still closes the
				' form, but mContinue is False, so the result is Cancel.
				If .Company.WithDongle.Value And Not .Cashier.IsAdmin Then
					' The company code must convert to Short here, or CType throws.
					mContinue = GB.Dongle.CheckDongleMsgBox(CType(.Company.Code.Value, Short), False, 0)
				End If
				
				Me.Close()
				
			Else
				
				' The form stays open, so the user can correct the input and retry.
				GUI.GErrorMessage.Display(.Error, False, "")
				
			End If
			
		End With
		
	End Sub
	
	'UPGRADE_WARNING: Event frmConnect.Load may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
	Private Sub frmConnect_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		mContinue = False
		
		Me.Text = GPLApplication.GetApplicationTitle(GPLApplication.ApplicationEnum.GExport)
		Me.Icon = GPLApplication.GetApplicationIcon(GPLApplication.ApplicationEnum.GExport)
		
		' When the program is started with command-line arguments, captions and the company list
		' are not loaded.
		If Command() = "" Then
			
			loadMessage()
			
			loadGcmbCompany()
			
		End If
		
	End Sub
	
	'UPGRADE_WARNING: Event frmConnect.Closed may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
	Private Sub frmConnect_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Closed
		
		If mContinue Then
			Me.DialogResult = System.Windows.Forms.DialogResult.OK
		Else
			Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
		End If
		
		GcmbCompany.GConnectClose()
		
	End Sub
	
	Private Sub loadMessage()
		
		' Each caption is message group 2, with the enum value as the message number.
		cmdOK.Text = GGlobal.MMessage.FindMessage(2, EfrmConnect.EcmdOK)
		cmdCancel.Text = GGlobal.MMessage.FindMessage(2, EfrmConnect.EcmdCancel)
		fraUser.Text = GGlobal.MMessage.FindMessage(2, EfrmConnect.EfraUser)
		lblUserCode.Text = GGlobal.MMessage.FindMessage(2, EfrmConnect.ElblUserCode)
		lblPassword.Text = GGlobal.MMessage.FindMessage(2, EfrmConnect.ElblPassword)
		lblCompany.Text = GGlobal.MMessage.FindMessage(2, EfrmConnect.ElblCompany)
		
	End Sub
	
	
	Private Sub loadGcmbCompany()
		
		Dim SqlComm As String
		
		' The trimmed code is the bound value; the list shows the code followed by the name.
		SqlComm = "SELECT ltrim(rtrim(Code)) as CCode,Code+' '+Name As CodeLabel"
		SqlComm = SqlComm & " FROM Company "
		SqlComm = SqlComm & " ORDER BY Code,Name"
		
		GcmbCompany.DSN = GD.DSN
		GcmbCompany.SQL = SqlComm
		GcmbCompany.BoundColumn = "CCode"
		GcmbCompany.ListField = "CodeLabel"
		
		' With a single company, it is preselected and the combo is locked.
		If GD.NumberOfCompany = 1 Then
			
			GcmbCompany.BoundText = GD.CompanyCode.Value
			GcmbCompany.GEnabled = False
			
		End If
		
	End Sub
End Class
