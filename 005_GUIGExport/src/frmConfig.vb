' A settings dialog for choosing a logo picture path, which it saves to configuration under
' Parameters/Picture and applies as the main form's background. On load it shows the current
' picture name, takes its captions from the message table, and enables editing only when the
' cashier holds the "SEUpdate" permission. A shared default instance gives single-form access, and
' DefInstance rebuilds it when it is missing or disposed.
Option Strict Off
Option Explicit On
Imports GData.GTable
Friend Class frmConfig
	Inherits System.Windows.Forms.Form
	
	Private Shared m_vb6FormDefInstance As frmConfig
	Private Shared m_InitializingDefInstance As Boolean
	
	Dim AllowUpd As Boolean
	
	Private Enum EfrmCongig
		ETitle
		EcmdOK
		EcmdCancel
		EcmdSearch
		ElblLogo
		EPicture
	End Enum
	
	Public Sub New()
		MyBase.New()
		' Only an instance built by DefInstance, or the first startup-form instance, becomes the
		' default.
		If m_vb6FormDefInstance Is Nothing Then
			If m_InitializingDefInstance Then
				m_vb6FormDefInstance = Me
			Else
				Try 
					'For the start-up form, the first instance created is the default instance.
					If System.Reflection.Assembly.GetExecutingAssembly.EntryPoint.DeclaringType Is Me.GetType Then
						m_vb6FormDefInstance = Me
					End If
				Catch
				End Try
			End If
		End If
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	
	Public Shared Property DefInstance() As frmConfig
		Get
			' A closed form is disposed and cannot be shown again, so a fresh one replaces it.
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New frmConfig()
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As frmConfig)
			m_vb6FormDefInstance = Value
		End Set
	End Property
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		
		Me.Close()
		
	End Sub
	
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		Dim bOk As Boolean
		
		bOk = True
		If bOk Then
			' If the write fails, bOk stays False, so nothing is applied and the dialog stays
			' open.
			bOk = GGlobal.Config.WriteString("Parameters", "Picture", mskLogo.Text)
		End If
		
		If bOk Then
			GGlobal.UI.PictureName = Trim(mskLogo.Text)
			' For admins the path is saved, but the main form's background is left unchanged.
			If Not GGExportGGExportGlobal_definst.GGEXP.Cashier.IsAdmin Then
				' The old image is kept so it can be disposed after the replacement, which frees
				' its resources.
				Dim oOldImage As System.Drawing.Image = frmMain.DefInstance.BackgroundImage
				If GGlobal.UI.PictureName <> "" Then
					Try 
						frmMain.DefInstance.BackgroundImage = system.Drawing.Image.FromFile(GGlobal.UI.PictureName)
					Catch
						frmMain.DefInstance.BackgroundImage = Nothing
					End Try
				Else
					frmMain.DefInstance.BackgroundImage = Nothing
				End If
				If Not oOldImage Is Nothing Then oOldImage.Dispose()
			End If
		End If
		
		If bOk Then
			Me.Close()
		End If
		
	End Sub
	
	Private Sub cmdSearch_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSearch.Click
		
		Dim bOk As Boolean
		bOk = GUI.GGUI.PicBrowser(mskLogo.Text)
		
	End Sub
	
	Private Sub frmConfig_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
        AllowUpd = GGExportGGExportGlobal_definst.GGEXP.Cashier.Allow("SEUpdate")
		mskLogo.Text = GGlobal.UI.PictureName
		loadMessage()
		
        ' This stops the window from shrinking below its size at load.
        MinimumSize = Size
		UpdateContext()
		
	End Sub
	
	Private Sub loadMessage()
		
		cmdOK.Text = GGlobal.MMessage.FindMessage(EWhere.LMGExport, EfrmCongig.EcmdOK)
		cmdCancel.Text = GGlobal.MMessage.FindMessage(EWhere.LMGExport, EfrmCongig.EcmdCancel)
		Me.Text = GGlobal.MMessage.FindMessage(EWhere.LMGExport, EfrmCongig.ETitle)
		lblLogo.Text = GGlobal.MMessage.FindMessage(EWhere.LMGExport, EfrmCongig.ElblLogo)
		
	End Sub
	
	Private Sub UpdateContext()
		
		' These controls all follow the permission read in frmConfig_Load, so Cancel is the only
		' action when it is denied.
		cmdOK.Enabled = AllowUpd
		cmdSearch.Enabled = AllowUpd
		mskLogo.Enabled = AllowUpd
		
	End Sub
End Class
