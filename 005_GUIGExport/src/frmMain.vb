' Main window of the export application. On load it sets the icon, status bar, help availability,
' an optional background picture, the localized menu captions and the title. Each menu or toolbar
' action is then routed to the export global object's list screens, the configuration dialog, help
' or the about box. A shared default instance gives single-form access: it is created lazily and
' rebuilt once the previous form is disposed. Every menu Popup handler just forwards to its Click
' handler, and closing asks for Yes/No confirmation unless a flag skips the prompt.
Option Strict Off
Option Explicit On

Friend Class frmMain
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Shared default form. The first frmMain constructed claims it in New, so later DefInstance
	''' calls return that same window.
	''' </summary>
	Private Shared m_vb6FormDefInstance As frmMain
	''' <summary>
	''' Set to True only while DefInstance is constructing a replacement form.
	''' </summary>
	Private Shared m_InitializingDefInstance As Boolean

	Public MyStatusBar As GUI.GStatusBar

	Private myForm As New GUI.GForm

	''' <summary>
	''' When True, frmMain_Closing lets the window close without asking the user.
	''' </summary>
	Private bUnloadBecauseDongle As Boolean

	''' <summary>
	''' Message keys passed with group 1 to FindMessage. Menu captions use 1 to 12 and 15, and
	''' tooltips use 13 and 14, so a new entry needs a key not already in this list.
	''' </summary>
	Private Enum EfrmMain
        'titre des menus
        EmnuConfig = 1
        EmnuAbout = 2
        EmnuExit = 3
        EmnuHelpSummary = 4
        EmnuDesign = 5
        EmnuBatch = 6
        EmnuExport = 7
        EmnuTableExp = 8
        EmnuLine = 9
        EmnuTranslation = 10
        EmnuLimit = 11
        EmnuMain = 12
        'titre des icones (tooltiptext)
        EtttConfig = 13
        EtttBatchList = 14
        EmnuNumCounter = 15
    End Enum

	Public Sub New()
		MyBase.New()
		If m_vb6FormDefInstance Is Nothing Then
			m_vb6FormDefInstance = Me
		End If
		InitializeComponent()
	End Sub

	''' <summary>
	''' Returns the live default form. It builds a new one when the slot is empty or holds a
	''' disposed form; in the disposed case New leaves the slot alone, so the assignment that
	''' follows stores the new form.
	''' </summary>
	Public Shared Property DefInstance() As frmMain
		Get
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
	''' Overwrites each listed menu caption and both toolbar tooltips with text from FindMessage(1,
	''' key), so labels follow the external message set rather than the designer text. Load calls it
	''' once.
	''' </summary>
	Private Sub loadMessage()
		'********libellé des menus****************
		mnuMain.Text = GGlobal.MMessage.FindMessage(1, EfrmMain.EmnuMain)
		mnuConfig.Text = GGlobal.MMessage.FindMessage(1, EfrmMain.EmnuConfig)
		mnuExit.Text = GGlobal.MMessage.FindMessage(1, EfrmMain.EmnuExit)
		mnuAbout.Text = GGlobal.MMessage.FindMessage(1, EfrmMain.EmnuAbout)
		mnuHelpSummary.Text = GGlobal.MMessage.FindMessage(1, EfrmMain.EmnuHelpSummary)
		mnuDesign.Text = GGlobal.MMessage.FindMessage(1, EfrmMain.EmnuDesign)
		mnuBatch.Text = GGlobal.MMessage.FindMessage(1, EfrmMain.EmnuBatch)
		mnuExport.Text = GGlobal.MMessage.FindMessage(1, EfrmMain.EmnuExport)
		mnuTableExp.Text = GGlobal.MMessage.FindMessage(1, EfrmMain.EmnuTableExp)
		mnuLine.Text = GGlobal.MMessage.FindMessage(1, EfrmMain.EmnuLine)
		mnuTranslation.Text = GGlobal.MMessage.FindMessage(1, EfrmMain.EmnuTranslation)
		mnuLimit.Text = GGlobal.MMessage.FindMessage(1, EfrmMain.EmnuLimit)
        mnuNumCounter.Text = GGlobal.MMessage.FindMessage(1, EfrmMain.EmnuNumCounter)


        ToolStripButtonConfig.ToolTipText = GGlobal.MMessage.FindMessage(1, EfrmMain.EtttConfig)
        ToolStripButtonBatch.ToolTipText = GGlobal.MMessage.FindMessage(1, EfrmMain.EtttBatchList)


    End Sub
	
	Private Sub frmMain_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		' Wait cursor for the whole load sequence; the last step of this handler restores the
		' default cursor.
		Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

        Me.Icon = UpgradeSupport.GGPLApplication_definst.GetApplicationIcon(GPLApplication.ApplicationEnum.AppliGExport)
		' The helper must be bound to this form before DisplayTitle calls myForm.Title.
		myForm.Frm = Me
		MyStatusBar = New GUI.GStatusBar(Me.StatusBar1)
		'aide
		mnuHelpSummary.Enabled = Not ((GGlobal.MHelp.FileName = "") Or (Dir(GGlobal.MHelp.FileName) = ""))
		'-Gel01
		If Not UpgradeSupport.GGExportGGExportGlobal_definst.GGEXP.Cashier.IsAdmin() Then
			On Error Resume Next
			Me.BackgroundImage = System.Drawing.Image.FromFile(GGlobal.UI.PictureName)
			On Error GoTo 0
		End If
		'-Gel01
		'***********libellé des menus par messages externes***********
		loadMessage()
		DisplayTitle()
		'****fin libellé des menus par messages externes*********
		Me.Cursor = System.Windows.Forms.Cursors.Default
	End Sub
	
	''' <summary>
	''' Builds the window title from the company name and a user label. Admins are shown by cashier
	''' code; other cashiers by surname and name joined with one space, so surname "A" and name "B"
	''' give "A B". Public so other code can refresh the title after a change.
	''' </summary>
	Public Sub DisplayTitle()
		With UpgradeSupport.GGExportGGExportGlobal_definst.GGEXP
			If .Cashier.IsAdmin Then
				myForm.Title(GPLApplication.ApplicationEnum.AppliGExport, .Company.Name.Value, .Cashier.Code.Value, "")
			Else
				myForm.Title(GPLApplication.ApplicationEnum.AppliGExport, .Company.Name.Value, .Cashier.Surname.Value & " " & .Cashier.Name.Value, "")
			End If
		End With
	End Sub
	
    Private Sub frmMain_Closing(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Starts from the incoming Cancel value, which is kept unchanged when the prompt is
        ' skipped.
        Dim Cancel As Boolean = eventArgs.Cancel
        If Not bUnloadBecauseDongle Then
            ' The answer decides the close: No cancels it, and Yes sets Cancel to False,
            ' overriding any earlier cancel request.
            Cancel = (GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.MsgYesNo) = MsgBoxResult.No)
        End If
        eventArgs.Cancel = Cancel
    End Sub

    ''' <summary>
    ''' Drops the helper and status bar references once the window is closed.
    ''' </summary>
    Private Sub frmMain_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        myForm = Nothing
        MyStatusBar = Nothing

    End Sub

    ''' <summary>
    ''' Popup forwards to Click, so the action runs whichever event the menu item raises; the same
    ''' pattern repeats for every item below.
    ''' </summary>
    Public Sub mnuAbout_Popup(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuAbout.Popup
        mnuAbout_Click(eventSender, eventArgs)
    End Sub

    Public Sub mnuAbout_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuAbout.Click
        UpgradeSupport.GUIGUIGlobal_definst.GU.ShowAbout(GPLApplication.ApplicationEnum.AppliGExport)
    End Sub

    Public Sub mnuConfig_Popup(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuConfig.Popup
        mnuConfig_Click(eventSender, eventArgs)
    End Sub

    Public Sub mnuConfig_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuConfig.Click
        ' Opens the configuration dialog modally on its default instance, blocking this window
        ' until it is closed.
        frmConfig.DefInstance.ShowDialog()
    End Sub

    Public Sub mnuExit_Popup(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuExit.Popup
        mnuExit_Click(eventSender, eventArgs)
    End Sub

    Public Sub mnuExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuExit.Click
        ' Goes through frmMain_Closing, so exiting from the menu still asks for confirmation.
        Me.Close()
    End Sub

    Public Sub mnuExport_Popup(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuExport.Popup
        mnuExport_Click(eventSender, eventArgs)
    End Sub

    Public Sub mnuExport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuExport.Click
        UpgradeSupport.GGExportGGExportGlobal_definst.GGEXP.ShowExportList()
    End Sub

    Public Sub mnuHelpSummary_Popup(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuHelpSummary.Popup
        mnuHelpSummary_Click(eventSender, eventArgs)
    End Sub

    Public Sub mnuHelpSummary_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuHelpSummary.Click
        ' Passes this window's handle, as a 32-bit integer, to the help display.
        GGlobal.MHelp.Display((Me.Handle.ToInt32))
    End Sub

    Public Sub mnuLimit_Popup(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuLimit.Popup
        mnuLimit_Click(eventSender, eventArgs)
    End Sub

    Public Sub mnuLimit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuLimit.Click
        UpgradeSupport.GGExportGGExportGlobal_definst.GGEXP.ShowLimitList()
    End Sub

    Public Sub mnuNumCounter_Popup(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuNumCounter.Popup
        mnuNumCounter_Click(eventSender, eventArgs)
    End Sub

    Public Sub mnuNumCounter_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuNumCounter.Click
        UpgradeSupport.GGExportGGExportGlobal_definst.GGEXP.ShowNumCounterList()
    End Sub

    Public Sub mnuLine_Popup(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuLine.Popup
        mnuLine_Click(eventSender, eventArgs)
    End Sub

    Public Sub mnuLine_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuLine.Click
        UpgradeSupport.GGExportGGExportGlobal_definst.GGEXP.ShowLineList()
    End Sub

    Public Sub mnuTableExp_Popup(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTableExp.Popup
        mnuTableExp_Click(eventSender, eventArgs)
    End Sub

    Public Sub mnuTableExp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTableExp.Click
        UpgradeSupport.GGExportGGExportGlobal_definst.GGEXP.ShowTableExpList()
    End Sub

    Public Sub mnuBatch_Popup(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuBatch.Popup
        mnuBatch_Click(eventSender, eventArgs)
    End Sub

    Public Sub mnuBatch_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuBatch.Click
        UpgradeSupport.GGExportGGExportGlobal_definst.GGEXP.ShowBatchList()
    End Sub

    Public Sub mnuTranslation_Popup(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTranslation.Popup
        mnuTranslation_Click(eventSender, eventArgs)
    End Sub

    Public Sub mnuTranslation_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTranslation.Click
        UpgradeSupport.GGExportGGExportGlobal_definst.GGEXP.ShowTranslationList()
    End Sub

    ''' <summary>
    ''' The wizard item is not among those captioned by loadMessage, so its text is never replaced
    ''' by external messages.
    ''' </summary>
    Public Sub mnuWizard_Popup(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuWizard.Popup
        mnuWizard_Click(eventSender, eventArgs)
    End Sub

    Public Sub mnuWizard_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuWizard.Click
        UpgradeSupport.GGExportGGExportGlobal_definst.GGEXP.ShowWizard()
    End Sub

    Private Sub ToolStripButtonConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonConfig.Click
        ' Toolbar buttons reuse the menu handlers, passing the matching menu item as sender with
        ' empty event arguments, so both entry points share one code path.
        mnuConfig_Click(Me.mnuConfig, New System.EventArgs())
    End Sub

    Private Sub ToolStripButtonBatch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonBatch.Click
        ' Same delegation for the batch list, which is also reachable from mnuBatch.
        mnuBatch_Click(Me.mnuBatch, New System.EventArgs())
    End Sub
End Class
