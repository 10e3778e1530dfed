' Main window of the import application: the Load handler sets the icon, the status bar wrapper,
' an optional background picture, localized menu captions and the title. Each menu item's Popup
' handler forwards to its Click handler, and the two toolbar buttons reuse the Click handlers of
' their menu items, so each action has one implementation. Click handlers open the configuration
' dialog, the about box, help, or list windows held by the import library global. Closing asks a
' yes/no question unless bUnloadBecauseDongle is true, and Closed then drops the form helper and
' status bar.
Option Strict Off
Option Explicit On

Friend Class frmMain
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Values are message numbers looked up under section 1 by loadMessage, so changing one changes
	''' which text a control receives.
	''' </summary>
	Private Enum EfrmMain
		'--- MainMenu
		EmnuConfig = 1
		EmnuAbout = 2
		EmnuExit = 3
		EmnuHelpSummary = 4
		EmnuDesign = 5
		'--- objectList
		EmnuMain = 12
		'--- ToolTip
		EtttConfig = 13
		EtttBatchList = 14
	End Enum
	
	''' <summary>
	''' Shared default instance: the constructor claims it only when it is empty, and the
	''' DefInstance getter rebuilds it when it is Nothing or disposed.
	''' </summary>
	Private Shared m_vb6FormDefInstance As frmMain
	''' <summary>
	''' True only while the DefInstance getter is constructing a replacement form.
	''' </summary>
	Private Shared m_InitializingDefInstance As Boolean
	
	''' <summary>
	''' Public so other code can write to the status bar; it is Nothing before Load runs and again
	''' after Closed.
	''' </summary>
	Public MyStatusBar As GUI.GStatusBar
	
	''' <summary>
	''' Bound to this form in Load; DisplayTitle depends on Frm being set first.
	''' </summary>
	Private myForm As New GUI.GForm
	
	''' <summary>
	''' When True, Closing lets the form close without the confirmation prompt.
	''' </summary>
	Dim bUnloadBecauseDongle As Boolean
	
	Public Sub New()
		MyBase.New()
		If m_vb6FormDefInstance Is Nothing Then
			m_vb6FormDefInstance = Me
		End If
		InitializeComponent()
	End Sub
	
	Public Shared Property DefInstance() As frmMain
		Get
			' A closed and disposed form cannot be shown again, so a fresh one replaces it.
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New frmMain()
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As frmMain)
			m_vb6FormDefInstance = Value
		End Set
	End Property
	
	''' <summary>
	''' Fixed items take their text from the message table, while the object-list items take the
	''' plural object names supplied by the import library.
	''' </summary>
	Private Sub loadMessage()
		mnuMain.Text = GGlobal.MMessage.FindMessage(1, EfrmMain.EmnuMain)
		mnuConfig.Text = GGlobal.MMessage.FindMessage(1, EfrmMain.EmnuConfig)
		mnuExit.Text = GGlobal.MMessage.FindMessage(1, EfrmMain.EmnuExit)
		mnuAbout.Text = GGlobal.MMessage.FindMessage(1, EfrmMain.EmnuAbout)
		mnuHelpSummary.Text = GGlobal.MMessage.FindMessage(1, EfrmMain.EmnuHelpSummary)
		
		mnuDesign.Text = GGlobal.MMessage.FindMessage(1, EfrmMain.EmnuDesign)
		
		mnuBatch.Text = GGImportGGImportGlobal_definst.GGIMP.GetPluralObjectName(GGImport.GDeclaration.EObjectName.oBatch)
		mnuImport.Text = GGImportGGImportGlobal_definst.GGIMP.GetPluralObjectName(GGImport.GDeclaration.EObjectName.oImport)
		mnuLine.Text = GGImportGGImportGlobal_definst.GGIMP.GetPluralObjectName(GGImport.GDeclaration.EObjectName.oLine)
		mnuBuilder.Text = GGImportGGImportGlobal_definst.GGIMP.GetPluralObjectName(GGImport.GDeclaration.EObjectName.oBuilder)
		mnuTranslation.Text = GGImportGGImportGlobal_definst.GGIMP.GetPluralObjectName(GGImport.GDeclaration.EObjectName.oTranslation)
		ToolStripButtonConfig.ToolTipText = GGlobal.MMessage.FindMessage(1, EfrmMain.EtttConfig)
		ToolStripButtonBatch.ToolTipText = GGlobal.MMessage.FindMessage(1, EfrmMain.EtttBatchList)
	End Sub
	
	Private Sub frmMain_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Load
		' Reset to the default cursor at the end of Load; an exception before that point would
		' leave the wait cursor showing.
		Cursor = System.Windows.Forms.Cursors.WaitCursor
		Me.Icon = GGPLApplication_definst.GetApplicationIcon(GPLApplication.ApplicationEnum.ApplicationGGImport)
		' Must precede DisplayTitle, which writes the title through myForm.
		myForm.Frm = Me
        MyStatusBar = New GUI.GStatusBar(StatusBar1)
		' Only non-admin users with a non-empty picture path get a background; a failed image load
		' is ignored and the form keeps its normal background.
		If Not GGlobal.UI.Cashier.IsAdmin AndAlso GGlobal.UI.PictureName <> "" Then
			Try 
				
				Me.BackgroundImage = System.Drawing.Image.FromFile(GGlobal.UI.PictureName)
			Catch ex As Exception
			End Try
		End If
		loadMessage()
		DisplayTitle()
		Cursor = System.Windows.Forms.Cursors.Default
	End Sub
	
	Sub DisplayTitle()
		' Admins are shown by cashier code; other users by surname, a space, then name, e.g.
		' surname "A" and name "B" give "A B".
		If (GGlobal.UI.Cashier.IsAdmin) Then
			myForm.Title(GPLApplication.ApplicationEnum.ApplicationGGImport, GGlobal.UI.Company.Name.Value, GGlobal.UI.Cashier.Code.Value, "")
		Else
			myForm.Title(GPLApplication.ApplicationEnum.ApplicationGGImport, GGlobal.UI.Company.Name.Value, GGlobal.UI.Cashier.Surname.Value & " " & GGlobal.UI.Cashier.Name.Value, "")
		End If
	End Sub
	
	Private Sub frmMain_Closing(ByVal eventSender As Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
		' Cancel starts from the incoming value; with Option Strict Off the Boolean converts to
		' Short and back, e.g. the user choosing No makes the comparison True, Cancel becomes -1,
		' and eventArgs.Cancel becomes True, keeping the form open.
		Dim Cancel As Short = eventArgs.Cancel
		' The empty branch leaves Cancel as it came in.
		If bUnloadBecauseDongle Then
			
		Else
			Cancel = GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.TypeYesNo) = MsgBoxResult.No
		End If
		eventArgs.Cancel = Cancel
	End Sub
	
	Private Sub frmMain_Closed(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
		' Releases the helper and status bar wrapper once the window is gone.
		myForm = Nothing
		MyStatusBar = Nothing
	End Sub
	
	''' <summary>
	''' Popup simply runs the Click handler; every menu item below follows the same pattern.
	''' </summary>
	Public Sub mnuAbout_Popup(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuAbout.Popup
        mnuAbout_Click(eventSender, eventArgs)
    End Sub
	Public Sub mnuAbout_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuAbout.Click
        GUIGUIGlobal_definst.GU.ShowAbout(GPLApplication.ApplicationEnum.ApplicationGGImport)
    End Sub
	Public Sub mnuConfig_Popup(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuConfig.Popup
        mnuConfig_Click(eventSender, eventArgs)
    End Sub
	Public Sub mnuConfig_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuConfig.Click
        ' Shown modally and disposed explicitly afterwards, because a form shown with ShowDialog
        ' is not disposed when it closes.
        Dim frm As New frmConfig()
        frm.ShowDialog()
        frm.Dispose()
    End Sub
	Public Sub mnuExit_Popup(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuExit.Popup
        mnuExit_Click(eventSender, eventArgs)
    End Sub
	Public Sub mnuExit_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub
	Public Sub mnuHelpSummary_Popup(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuHelpSummary.Popup
        mnuHelpSummary_Click(eventSender, eventArgs)
    End Sub
	Public Sub mnuHelpSummary_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuHelpSummary.Click
        ' Help receives this window's handle as a 32-bit integer.
        GGlobal.MHelp.Display(Me.Handle.ToInt32)
    End Sub

    Public Sub mnuLine_Popup(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuLine.Popup
        mnuLine_Click(eventSender, eventArgs)
    End Sub
    Public Sub mnuLine_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuLine.Click
        GGImportGGImportGlobal_definst.GGIMP.ShowLineList()
    End Sub
    Public Sub mnuImport_Popup(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuImport.Popup
        mnuImport_Click(eventSender, eventArgs)
    End Sub
    Public Sub mnuImport_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuImport.Click
        GGImportGGImportGlobal_definst.GGIMP.ShowImportList()
    End Sub
    Public Sub mnuBatch_Popup(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuBatch.Popup
        mnuBatch_Click(eventSender, eventArgs)
    End Sub
    Public Sub mnuBatch_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuBatch.Click
        GGImportGGImportGlobal_definst.GGIMP.ShowBatchList()
    End Sub
    Public Sub mnuTranslation_Popup(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuTranslation.Popup
        mnuTranslation_Click(eventSender, eventArgs)
    End Sub
    Public Sub mnuTranslation_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuTranslation.Click
        GGImportGGImportGlobal_definst.GGIMP.ShowTranslationList()
    End Sub
    Public Sub mnuBuilder_Popup(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuBuilder.Popup
        mnuBuilder_Click(eventSender, eventArgs)
    End Sub
    Public Sub mnuBuilder_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuBuilder.Click
        GGImportGGImportGlobal_definst.GGIMP.ShowBuilderList()
    End Sub

    Private Sub ToolStripButtonBatch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonBatch.Click
        ' Passes the menu item as sender so the handler sees the same sender as a menu click.
        mnuBatch_Click(mnuBatch, New System.EventArgs())
	End Sub
	
	Private Sub ToolStripButtonConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonConfig.Click
		mnuConfig_Click(mnuConfig, New System.EventArgs())
	End Sub
End Class
