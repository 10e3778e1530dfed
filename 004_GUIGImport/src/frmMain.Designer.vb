Partial Class frmMain
#Region "Windows Form Designer generated code "
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(Disposing)
	End Sub
	
	Private components As System.ComponentModel.IContainer
	
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.tmrDongle = New System.Windows.Forms.Timer(components)
		Me.MainMenu1 = New System.Windows.Forms.MainMenu(components)
		Me.mnuMain = New System.Windows.Forms.MenuItem()
		Me.mnuConfig = New System.Windows.Forms.MenuItem()
		Me.mnuBar = New System.Windows.Forms.MenuItem()
		Me.mnuExit = New System.Windows.Forms.MenuItem()
		Me.mnuDesign = New System.Windows.Forms.MenuItem()
		Me.mnuLine = New System.Windows.Forms.MenuItem()
		Me.mnuImport = New System.Windows.Forms.MenuItem()
		Me.mnuBatch = New System.Windows.Forms.MenuItem()
		Me.mnuTranslation = New System.Windows.Forms.MenuItem()
		Me.mnuBuilder = New System.Windows.Forms.MenuItem()
		Me.mnuHelp = New System.Windows.Forms.MenuItem()
		Me.mnuHelpSummary = New System.Windows.Forms.MenuItem()
		Me.mnuS5 = New System.Windows.Forms.MenuItem()
		Me.mnuAbout = New System.Windows.Forms.MenuItem()
		Me.StatusBar1 = New System.Windows.Forms.StatusBar()
		Me.MyToolStrip = New System.Windows.Forms.ToolStrip()
		Me.ToolStripButtonConfig = New System.Windows.Forms.ToolStripButton()
		Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
		Me.ToolStripButtonBatch = New System.Windows.Forms.ToolStripButton()
		Me.MyToolStrip.SuspendLayout()
		Me.SuspendLayout()
		'
		'tmrDongle
		'
		Me.tmrDongle.Enabled = True
		Me.tmrDongle.Interval = 1000
		'
		'MainMenu1
		'
		Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuMain, Me.mnuDesign, Me.mnuTranslation, Me.mnuBuilder, Me.mnuHelp})
		'
		'mnuMain
		'
		Me.mnuMain.Index = 0
		Me.mnuMain.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuConfig, Me.mnuBar, Me.mnuExit})
		Me.mnuMain.MergeType = System.Windows.Forms.MenuMerge.Remove
		Me.mnuMain.Text = "&mnuMain"
		'
		'mnuConfig
		'
		Me.mnuConfig.Index = 0
		Me.mnuConfig.MergeType = System.Windows.Forms.MenuMerge.Remove
		Me.mnuConfig.Text = "&mnuConfig"
		'
		'mnuBar
		'
		Me.mnuBar.Index = 1
		Me.mnuBar.MergeType = System.Windows.Forms.MenuMerge.Remove
		Me.mnuBar.Text = "-"
		'
		'mnuExit
		'
		Me.mnuExit.Index = 2
		Me.mnuExit.MergeType = System.Windows.Forms.MenuMerge.Remove
		Me.mnuExit.Text = "&mnuQuit"
		'
		'mnuDesign
		'
		Me.mnuDesign.Index = 1
		Me.mnuDesign.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuLine, Me.mnuImport, Me.mnuBatch})
		Me.mnuDesign.MergeType = System.Windows.Forms.MenuMerge.Remove
		Me.mnuDesign.Text = "mnuDesign"
		'
		'mnuLine
		'
		Me.mnuLine.Index = 0
		Me.mnuLine.MergeType = System.Windows.Forms.MenuMerge.Remove
		Me.mnuLine.Text = "mnuLine"
		'
		'mnuImport
		'
		Me.mnuImport.Index = 1
		Me.mnuImport.MergeType = System.Windows.Forms.MenuMerge.Remove
		Me.mnuImport.Text = "mnuImport"
		'
		'mnuBatch
		'
		Me.mnuBatch.Index = 2
		Me.mnuBatch.MergeType = System.Windows.Forms.MenuMerge.Remove
		Me.mnuBatch.Text = "mnuBatch"
		'
		'mnuTranslation
		'
		Me.mnuTranslation.Index = 2
		Me.mnuTranslation.MergeType = System.Windows.Forms.MenuMerge.Remove
		Me.mnuTranslation.Text = "mnuTranslation"
		'
		'mnuBuilder
		'
		Me.mnuBuilder.Index = 3
		Me.mnuBuilder.MergeType = System.Windows.Forms.MenuMerge.Remove
		Me.mnuBuilder.Text = "mnuBuilder"
		'
		'mnuHelp
		'
		Me.mnuHelp.Index = 4
		Me.mnuHelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuHelpSummary, Me.mnuS5, Me.mnuAbout})
		Me.mnuHelp.MergeType = System.Windows.Forms.MenuMerge.Remove
		Me.mnuHelp.Text = "&?"
		'
		'mnuHelpSummary
		'
		Me.mnuHelpSummary.Index = 0
		Me.mnuHelpSummary.MergeType = System.Windows.Forms.MenuMerge.Remove
		Me.mnuHelpSummary.Text = "&mnuHelp"
		'
		'mnuS5
		'
		Me.mnuS5.Index = 1
		Me.mnuS5.MergeType = System.Windows.Forms.MenuMerge.Remove
		Me.mnuS5.Text = "-"
		'
		'mnuAbout
		'
		Me.mnuAbout.Index = 2
		Me.mnuAbout.MergeType = System.Windows.Forms.MenuMerge.Remove
		Me.mnuAbout.Text = "mnuAbout"
		'
		'StatusBar1
		'
		Me.StatusBar1.Location = New System.Drawing.Point(0, 444)
		Me.StatusBar1.Name = "StatusBar1"
		Me.StatusBar1.Size = New System.Drawing.Size(616, 19)
		Me.StatusBar1.TabIndex = 3
		Me.StatusBar1.Text = "StatusBar1"
		'
		'MyToolStrip
		'
		Me.MyToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
		Me.MyToolStrip.ImageScalingSize = New System.Drawing.Size(24, 24)
		Me.MyToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButtonConfig, Me.ToolStripSeparator1, Me.ToolStripButtonBatch})
		Me.MyToolStrip.Location = New System.Drawing.Point(0, 0)
		Me.MyToolStrip.Name = "MyToolStrip"
		Me.MyToolStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
		Me.MyToolStrip.Size = New System.Drawing.Size(616, 31)
		Me.MyToolStrip.TabIndex = 5
		Me.MyToolStrip.Text = "ToolStrip1"
		'
		'ToolStripButtonConfig
		'
		Me.ToolStripButtonConfig.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.ToolStripButtonConfig.Image = CType(resources.GetObject("ToolStripButtonConfig.Image"), System.Drawing.Image)
		Me.ToolStripButtonConfig.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.ToolStripButtonConfig.Name = "ToolStripButtonConfig"
		Me.ToolStripButtonConfig.Size = New System.Drawing.Size(28, 28)
		Me.ToolStripButtonConfig.Text = "ToolStripButton1"
		'
		'ToolStripSeparator1
		'
		Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
		Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 31)
		'
		'ToolStripButtonBatch
		'
		Me.ToolStripButtonBatch.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.ToolStripButtonBatch.Image = CType(resources.GetObject("ToolStripButtonBatch.Image"), System.Drawing.Image)
		Me.ToolStripButtonBatch.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.ToolStripButtonBatch.Name = "ToolStripButtonBatch"
		Me.ToolStripButtonBatch.Size = New System.Drawing.Size(28, 28)
		Me.ToolStripButtonBatch.Text = "ToolStripButton2"
		'
		'frmMain
		'
		Me.BackColor = System.Drawing.SystemColors.AppWorkspace
		Me.ClientSize = New System.Drawing.Size(616, 463)
		Me.Controls.Add(Me.MyToolStrip)
		Me.Controls.Add(Me.StatusBar1)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.IsMdiContainer = True
		Me.Location = New System.Drawing.Point(11, 49)
		Me.Menu = Me.MainMenu1
		Me.Name = "frmMain"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Text = "GESKI 7 - frmMain"
		Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
		Me.MyToolStrip.ResumeLayout(False)
		Me.MyToolStrip.PerformLayout()
		Me.ResumeLayout(False)
		Me.PerformLayout()

End Sub
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents tmrDongle As System.Windows.Forms.Timer
	Public WithEvents mnuConfig As System.Windows.Forms.MenuItem
	Public WithEvents mnuBar As System.Windows.Forms.MenuItem
	Public WithEvents mnuExit As System.Windows.Forms.MenuItem
	Public WithEvents mnuMain As System.Windows.Forms.MenuItem
	Public WithEvents mnuLine As System.Windows.Forms.MenuItem
	Public WithEvents mnuImport As System.Windows.Forms.MenuItem
	Public WithEvents mnuBatch As System.Windows.Forms.MenuItem
	Public WithEvents mnuDesign As System.Windows.Forms.MenuItem
	Public WithEvents mnuTranslation As System.Windows.Forms.MenuItem
	Public WithEvents mnuBuilder As System.Windows.Forms.MenuItem
	Public WithEvents mnuHelpSummary As System.Windows.Forms.MenuItem
	Public WithEvents mnuS5 As System.Windows.Forms.MenuItem
	Public WithEvents mnuAbout As System.Windows.Forms.MenuItem
	Public WithEvents mnuHelp As System.Windows.Forms.MenuItem
	Public MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MyToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButtonConfig As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonBatch As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents StatusBar1 As System.Windows.Forms.StatusBar
#End Region
End Class
