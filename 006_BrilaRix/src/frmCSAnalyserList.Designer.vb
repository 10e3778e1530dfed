<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmCSAnalyserList
#Region "Windows Form Designer generated code "
	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
      Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCSAnalyserList))
      Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
      Me.cmdDelete = New System.Windows.Forms.Button
      Me.cmdZipAs = New System.Windows.Forms.Button
      Me.cmdOpen = New System.Windows.Forms.Button
      Me.cmdAnalyse = New System.Windows.Forms.Button
      Me.cmdSaveAs = New System.Windows.Forms.Button
      Me.cmdClose = New System.Windows.Forms.Button
      Me.SSTab = New System.Windows.Forms.TabControl
      Me._SSTab_TabPage0 = New System.Windows.Forms.TabPage
      Me.lblEndDate = New System.Windows.Forms.Label
      Me.lblStartDate = New System.Windows.Forms.Label
      Me.mskEndDate = New GXMask.GMask
      Me.mskStartDate = New GXMask.GMask
      Me.TDBGrid = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
      Me.cmdRefresh = New System.Windows.Forms.Button
      Me.cmdPeriod = New System.Windows.Forms.Button
      Me.lstDates = New System.Windows.Forms.ListBox
      Me._SSTab_TabPage1 = New System.Windows.Forms.TabPage
      Me.cmdSearch = New System.Windows.Forms.Button
      Me.txtFilePath = New System.Windows.Forms.TextBox
      Me.lblFilePath = New System.Windows.Forms.Label
      Me.lstSorted = New System.Windows.Forms.ListBox
      Me.ImageList = New System.Windows.Forms.ImageList(Me.components)
      Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel
      Me.MyStatusStrip = New System.Windows.Forms.StatusStrip
      Me.ToolStripStatusLabelCS = New System.Windows.Forms.ToolStripStatusLabel
      Me.ToolStripStatusLabelTurnOver = New System.Windows.Forms.ToolStripStatusLabel
      Me.ToolStripStatusLabelError = New System.Windows.Forms.ToolStripStatusLabel
      Me.MyToolStripProgressBar = New System.Windows.Forms.ToolStripProgressBar
      Me.SSTab.SuspendLayout()
      Me._SSTab_TabPage0.SuspendLayout()
      CType(Me.mskEndDate, System.ComponentModel.ISupportInitialize).BeginInit()
      CType(Me.mskStartDate, System.ComponentModel.ISupportInitialize).BeginInit()
      CType(Me.TDBGrid, System.ComponentModel.ISupportInitialize).BeginInit()
      Me._SSTab_TabPage1.SuspendLayout()
      Me.FlowLayoutPanel1.SuspendLayout()
      Me.MyStatusStrip.SuspendLayout()
      Me.SuspendLayout()
      '
      'cmdDelete
      '
      Me.cmdDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.cmdDelete.BackColor = System.Drawing.SystemColors.Control
      Me.cmdDelete.Cursor = System.Windows.Forms.Cursors.Default
      Me.cmdDelete.Enabled = False
      Me.cmdDelete.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.cmdDelete.ForeColor = System.Drawing.SystemColors.ControlText
      Me.cmdDelete.Location = New System.Drawing.Point(275, 3)
      Me.cmdDelete.Name = "cmdDelete"
      Me.cmdDelete.RightToLeft = System.Windows.Forms.RightToLeft.No
      Me.cmdDelete.Size = New System.Drawing.Size(81, 27)
      Me.cmdDelete.TabIndex = 1
      Me.cmdDelete.Text = "cmdDelete"
      Me.cmdDelete.UseVisualStyleBackColor = True
      '
      'cmdZipAs
      '
      Me.cmdZipAs.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.cmdZipAs.BackColor = System.Drawing.SystemColors.Control
      Me.cmdZipAs.Cursor = System.Windows.Forms.Cursors.Default
      Me.cmdZipAs.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.cmdZipAs.ForeColor = System.Drawing.SystemColors.ControlText
      Me.cmdZipAs.Location = New System.Drawing.Point(362, 3)
      Me.cmdZipAs.Name = "cmdZipAs"
      Me.cmdZipAs.RightToLeft = System.Windows.Forms.RightToLeft.No
      Me.cmdZipAs.Size = New System.Drawing.Size(104, 27)
      Me.cmdZipAs.TabIndex = 2
      Me.cmdZipAs.Text = "cmdZipAs..."
      Me.cmdZipAs.UseVisualStyleBackColor = True
      '
      'cmdOpen
      '
      Me.cmdOpen.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.cmdOpen.BackColor = System.Drawing.SystemColors.Control
      Me.cmdOpen.Cursor = System.Windows.Forms.Cursors.Default
      Me.cmdOpen.Enabled = False
      Me.cmdOpen.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.cmdOpen.ForeColor = System.Drawing.SystemColors.ControlText
      Me.cmdOpen.Location = New System.Drawing.Point(188, 3)
      Me.cmdOpen.Name = "cmdOpen"
      Me.cmdOpen.RightToLeft = System.Windows.Forms.RightToLeft.No
      Me.cmdOpen.Size = New System.Drawing.Size(81, 27)
      Me.cmdOpen.TabIndex = 0
      Me.cmdOpen.Text = "cmdOpen"
      Me.cmdOpen.UseVisualStyleBackColor = True
      '
      'cmdAnalyse
      '
      Me.cmdAnalyse.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.cmdAnalyse.BackColor = System.Drawing.SystemColors.Control
      Me.cmdAnalyse.Cursor = System.Windows.Forms.Cursors.Default
      Me.cmdAnalyse.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.cmdAnalyse.ForeColor = System.Drawing.SystemColors.ControlText
      Me.cmdAnalyse.Location = New System.Drawing.Point(607, 3)
      Me.cmdAnalyse.Name = "cmdAnalyse"
      Me.cmdAnalyse.RightToLeft = System.Windows.Forms.RightToLeft.No
      Me.cmdAnalyse.Size = New System.Drawing.Size(81, 27)
      Me.cmdAnalyse.TabIndex = 4
      Me.cmdAnalyse.Text = "Analyser"
      Me.cmdAnalyse.UseVisualStyleBackColor = True
      '
      'cmdSaveAs
      '
      Me.cmdSaveAs.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.cmdSaveAs.BackColor = System.Drawing.SystemColors.Control
      Me.cmdSaveAs.Cursor = System.Windows.Forms.Cursors.Default
      Me.cmdSaveAs.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.cmdSaveAs.ForeColor = System.Drawing.SystemColors.ControlText
      Me.cmdSaveAs.Location = New System.Drawing.Point(472, 3)
      Me.cmdSaveAs.Name = "cmdSaveAs"
      Me.cmdSaveAs.RightToLeft = System.Windows.Forms.RightToLeft.No
      Me.cmdSaveAs.Size = New System.Drawing.Size(129, 27)
      Me.cmdSaveAs.TabIndex = 3
      Me.cmdSaveAs.Text = "cmdSaveAs..."
      Me.cmdSaveAs.UseVisualStyleBackColor = True
      '
      'cmdClose
      '
      Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
      Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
      Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
      Me.cmdClose.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
      Me.cmdClose.Location = New System.Drawing.Point(694, 3)
      Me.cmdClose.Name = "cmdClose"
      Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
      Me.cmdClose.Size = New System.Drawing.Size(81, 27)
      Me.cmdClose.TabIndex = 5
      Me.cmdClose.Text = "cmdClose"
      Me.cmdClose.UseVisualStyleBackColor = True
      '
      'SSTab
      '
      Me.SSTab.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                  Or System.Windows.Forms.AnchorStyles.Left) _
                  Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.SSTab.Controls.Add(Me._SSTab_TabPage0)
      Me.SSTab.Controls.Add(Me._SSTab_TabPage1)
      Me.SSTab.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.SSTab.ItemSize = New System.Drawing.Size(42, 18)
      Me.SSTab.Location = New System.Drawing.Point(3, 3)
      Me.SSTab.Name = "SSTab"
      Me.SSTab.SelectedIndex = 0
      Me.SSTab.Size = New System.Drawing.Size(775, 372)
      Me.SSTab.TabIndex = 8
      '
      '_SSTab_TabPage0
      '
      Me._SSTab_TabPage0.Controls.Add(Me.lblEndDate)
      Me._SSTab_TabPage0.Controls.Add(Me.lblStartDate)
      Me._SSTab_TabPage0.Controls.Add(Me.mskEndDate)
      Me._SSTab_TabPage0.Controls.Add(Me.mskStartDate)
      Me._SSTab_TabPage0.Controls.Add(Me.TDBGrid)
      Me._SSTab_TabPage0.Controls.Add(Me.cmdRefresh)
      Me._SSTab_TabPage0.Controls.Add(Me.cmdPeriod)
      Me._SSTab_TabPage0.Controls.Add(Me.lstDates)
      Me._SSTab_TabPage0.Location = New System.Drawing.Point(4, 22)
      Me._SSTab_TabPage0.Name = "_SSTab_TabPage0"
      Me._SSTab_TabPage0.Size = New System.Drawing.Size(767, 346)
      Me._SSTab_TabPage0.TabIndex = 0
      Me._SSTab_TabPage0.Text = "Tab 0"
      '
      'lblEndDate
      '
      Me.lblEndDate.AutoSize = True
      Me.lblEndDate.BackColor = System.Drawing.SystemColors.Control
      Me.lblEndDate.Cursor = System.Windows.Forms.Cursors.Default
      Me.lblEndDate.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.lblEndDate.ForeColor = System.Drawing.SystemColors.ControlText
      Me.lblEndDate.Location = New System.Drawing.Point(311, 12)
      Me.lblEndDate.Name = "lblEndDate"
      Me.lblEndDate.RightToLeft = System.Windows.Forms.RightToLeft.No
      Me.lblEndDate.Size = New System.Drawing.Size(38, 16)
      Me.lblEndDate.TabIndex = 15
      Me.lblEndDate.Text = "End :"
      '
      'lblStartDate
      '
      Me.lblStartDate.AutoSize = True
      Me.lblStartDate.BackColor = System.Drawing.SystemColors.Control
      Me.lblStartDate.Cursor = System.Windows.Forms.Cursors.Default
      Me.lblStartDate.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.lblStartDate.ForeColor = System.Drawing.SystemColors.ControlText
      Me.lblStartDate.Location = New System.Drawing.Point(133, 13)
      Me.lblStartDate.Name = "lblStartDate"
      Me.lblStartDate.RightToLeft = System.Windows.Forms.RightToLeft.No
      Me.lblStartDate.Size = New System.Drawing.Size(49, 16)
      Me.lblStartDate.TabIndex = 16
      Me.lblStartDate.Text = "Start : "
      '
      'mskEndDate
      '
      Me.mskEndDate.BackColor = System.Drawing.SystemColors.Window
      Me.mskEndDate.BorderStyle = CType(1, Short)
      Me.mskEndDate.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.mskEndDate.FontBold = False
      Me.mskEndDate.FontSize = CType(10, Short)
      Me.mskEndDate.GEnabled = True
      Me.mskEndDate.Location = New System.Drawing.Point(375, 9)
      Me.mskEndDate.Mask = "##/##/####"
      Me.mskEndDate.MaxLength = CType(0, Short)
      Me.mskEndDate.Name = "mskEndDate"
      Me.mskEndDate.PasswordChar = ""
      Me.mskEndDate.PromptInclude = True
      Me.mskEndDate.Size = New System.Drawing.Size(109, 23)
      Me.mskEndDate.TabIndex = 14
      Me.mskEndDate.UpperLower = True
      '
      'mskStartDate
      '
      Me.mskStartDate.BackColor = System.Drawing.SystemColors.Window
      Me.mskStartDate.BorderStyle = CType(1, Short)
      Me.mskStartDate.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.mskStartDate.FontBold = False
      Me.mskStartDate.FontSize = CType(10, Short)
      Me.mskStartDate.GEnabled = True
      Me.mskStartDate.Location = New System.Drawing.Point(186, 8)
      Me.mskStartDate.Mask = "##/##/####"
      Me.mskStartDate.MaxLength = CType(0, Short)
      Me.mskStartDate.Name = "mskStartDate"
      Me.mskStartDate.PasswordChar = ""
      Me.mskStartDate.PromptInclude = True
      Me.mskStartDate.Size = New System.Drawing.Size(109, 23)
      Me.mskStartDate.TabIndex = 13
      Me.mskStartDate.UpperLower = True
      '
      'TDBGrid
      '
      Me.TDBGrid.AllowColSelect = False
      Me.TDBGrid.AllowFilter = False
      Me.TDBGrid.AllowRowSelect = False
      Me.TDBGrid.AllowRowSizing = C1.Win.C1TrueDBGrid.RowSizingEnum.None
      Me.TDBGrid.AllowSort = False
      Me.TDBGrid.AllowUpdate = False
      Me.TDBGrid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                  Or System.Windows.Forms.AnchorStyles.Left) _
                  Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.TDBGrid.ExtendRightColumn = True
      Me.TDBGrid.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.TDBGrid.GroupByCaption = "Drag a column header here to group by that column"
      Me.TDBGrid.Images.Add(CType(resources.GetObject("TDBGrid.Images"), System.Drawing.Image))
      Me.TDBGrid.Location = New System.Drawing.Point(89, 37)
      Me.TDBGrid.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
      Me.TDBGrid.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.Simple
      Me.TDBGrid.Name = "TDBGrid"
      Me.TDBGrid.PreviewInfo.Location = New System.Drawing.Point(0, 0)
      Me.TDBGrid.PreviewInfo.Size = New System.Drawing.Size(0, 0)
      Me.TDBGrid.PreviewInfo.ZoomFactor = 75
      Me.TDBGrid.PrintInfo.PageSettings = CType(resources.GetObject("TDBGrid.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
      Me.TDBGrid.RecordSelectorWidth = 16
      Me.TDBGrid.RowHeight = 15
      Me.TDBGrid.Size = New System.Drawing.Size(673, 299)
      Me.TDBGrid.TabIndex = 9
      Me.TDBGrid.PropBag = resources.GetString("TDBGrid.PropBag")
      '
      'cmdRefresh
      '
      Me.cmdRefresh.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.cmdRefresh.BackColor = System.Drawing.SystemColors.Control
      Me.cmdRefresh.Cursor = System.Windows.Forms.Cursors.Default
      Me.cmdRefresh.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.cmdRefresh.ForeColor = System.Drawing.SystemColors.ControlText
      Me.cmdRefresh.Location = New System.Drawing.Point(667, 4)
      Me.cmdRefresh.Name = "cmdRefresh"
      Me.cmdRefresh.RightToLeft = System.Windows.Forms.RightToLeft.No
      Me.cmdRefresh.Size = New System.Drawing.Size(95, 27)
      Me.cmdRefresh.TabIndex = 10
      Me.cmdRefresh.Text = "cmdRefresh"
      Me.cmdRefresh.UseVisualStyleBackColor = True
      '
      'cmdPeriod
      '
      Me.cmdPeriod.BackColor = System.Drawing.SystemColors.Control
      Me.cmdPeriod.Cursor = System.Windows.Forms.Cursors.Default
      Me.cmdPeriod.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.cmdPeriod.ForeColor = System.Drawing.SystemColors.ControlText
      Me.cmdPeriod.Image = CType(resources.GetObject("cmdPeriod.Image"), System.Drawing.Image)
      Me.cmdPeriod.Location = New System.Drawing.Point(89, 9)
      Me.cmdPeriod.Name = "cmdPeriod"
      Me.cmdPeriod.RightToLeft = System.Windows.Forms.RightToLeft.No
      Me.cmdPeriod.Size = New System.Drawing.Size(26, 26)
      Me.cmdPeriod.TabIndex = 11
      Me.cmdPeriod.TextAlign = System.Drawing.ContentAlignment.BottomCenter
      Me.cmdPeriod.UseVisualStyleBackColor = True
      '
      'lstDates
      '
      Me.lstDates.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                  Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
      Me.lstDates.BackColor = System.Drawing.SystemColors.Window
      Me.lstDates.Cursor = System.Windows.Forms.Cursors.Default
      Me.lstDates.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.lstDates.ForeColor = System.Drawing.SystemColors.WindowText
      Me.lstDates.IntegralHeight = False
      Me.lstDates.Location = New System.Drawing.Point(4, 9)
      Me.lstDates.Name = "lstDates"
      Me.lstDates.RightToLeft = System.Windows.Forms.RightToLeft.No
      Me.lstDates.Size = New System.Drawing.Size(82, 327)
      Me.lstDates.TabIndex = 12
      '
      '_SSTab_TabPage1
      '
      Me._SSTab_TabPage1.Controls.Add(Me.cmdSearch)
      Me._SSTab_TabPage1.Controls.Add(Me.txtFilePath)
      Me._SSTab_TabPage1.Controls.Add(Me.lblFilePath)
      Me._SSTab_TabPage1.Location = New System.Drawing.Point(4, 22)
      Me._SSTab_TabPage1.Name = "_SSTab_TabPage1"
      Me._SSTab_TabPage1.Size = New System.Drawing.Size(767, 346)
      Me._SSTab_TabPage1.TabIndex = 1
      Me._SSTab_TabPage1.Text = "Tab 1"
      '
      'cmdSearch
      '
      Me.cmdSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.cmdSearch.BackColor = System.Drawing.SystemColors.Control
      Me.cmdSearch.Cursor = System.Windows.Forms.Cursors.Default
      Me.cmdSearch.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.cmdSearch.ForeColor = System.Drawing.SystemColors.ControlText
      Me.cmdSearch.Location = New System.Drawing.Point(663, 82)
      Me.cmdSearch.Name = "cmdSearch"
      Me.cmdSearch.RightToLeft = System.Windows.Forms.RightToLeft.No
      Me.cmdSearch.Size = New System.Drawing.Size(32, 27)
      Me.cmdSearch.TabIndex = 19
      Me.cmdSearch.Text = "..."
      Me.cmdSearch.UseVisualStyleBackColor = True
      '
      'txtFilePath
      '
      Me.txtFilePath.AcceptsReturn = True
      Me.txtFilePath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                  Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.txtFilePath.BackColor = System.Drawing.SystemColors.Window
      Me.txtFilePath.Cursor = System.Windows.Forms.Cursors.IBeam
      Me.txtFilePath.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.txtFilePath.ForeColor = System.Drawing.SystemColors.WindowText
      Me.txtFilePath.Location = New System.Drawing.Point(70, 82)
      Me.txtFilePath.MaxLength = 0
      Me.txtFilePath.Name = "txtFilePath"
      Me.txtFilePath.RightToLeft = System.Windows.Forms.RightToLeft.No
      Me.txtFilePath.Size = New System.Drawing.Size(587, 22)
      Me.txtFilePath.TabIndex = 18
      '
      'lblFilePath
      '
      Me.lblFilePath.AutoSize = True
      Me.lblFilePath.BackColor = System.Drawing.SystemColors.Control
      Me.lblFilePath.Cursor = System.Windows.Forms.Cursors.Default
      Me.lblFilePath.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.lblFilePath.ForeColor = System.Drawing.SystemColors.ControlText
      Me.lblFilePath.Location = New System.Drawing.Point(69, 60)
      Me.lblFilePath.Name = "lblFilePath"
      Me.lblFilePath.RightToLeft = System.Windows.Forms.RightToLeft.No
      Me.lblFilePath.Size = New System.Drawing.Size(75, 16)
      Me.lblFilePath.TabIndex = 17
      Me.lblFilePath.Text = "lblFilePath :"
      '
      'lstSorted
      '
      Me.lstSorted.BackColor = System.Drawing.SystemColors.Window
      Me.lstSorted.Cursor = System.Windows.Forms.Cursors.Default
      Me.lstSorted.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.lstSorted.ForeColor = System.Drawing.SystemColors.WindowText
      Me.lstSorted.ItemHeight = 16
      Me.lstSorted.Location = New System.Drawing.Point(695, 67)
      Me.lstSorted.Name = "lstSorted"
      Me.lstSorted.RightToLeft = System.Windows.Forms.RightToLeft.No
      Me.lstSorted.Size = New System.Drawing.Size(82, 4)
      Me.lstSorted.Sorted = True
      Me.lstSorted.TabIndex = 7
      Me.lstSorted.TabStop = False
      Me.lstSorted.Visible = False
      '
      'ImageList
      '
      Me.ImageList.ImageStream = CType(resources.GetObject("ImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
      Me.ImageList.TransparentColor = System.Drawing.Color.Transparent
      Me.ImageList.Images.SetKeyName(0, "error.ico")
      '
      'FlowLayoutPanel1
      '
      Me.FlowLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.FlowLayoutPanel1.Controls.Add(Me.cmdClose)
      Me.FlowLayoutPanel1.Controls.Add(Me.cmdAnalyse)
      Me.FlowLayoutPanel1.Controls.Add(Me.cmdSaveAs)
      Me.FlowLayoutPanel1.Controls.Add(Me.cmdZipAs)
      Me.FlowLayoutPanel1.Controls.Add(Me.cmdDelete)
      Me.FlowLayoutPanel1.Controls.Add(Me.cmdOpen)
      Me.FlowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
      Me.FlowLayoutPanel1.Location = New System.Drawing.Point(3, 380)
      Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
      Me.FlowLayoutPanel1.Size = New System.Drawing.Size(778, 34)
      Me.FlowLayoutPanel1.TabIndex = 17
      '
      'MyStatusStrip
      '
      Me.MyStatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabelCS, Me.ToolStripStatusLabelTurnOver, Me.ToolStripStatusLabelError, Me.MyToolStripProgressBar})
      Me.MyStatusStrip.Location = New System.Drawing.Point(0, 418)
      Me.MyStatusStrip.Name = "MyStatusStrip"
      Me.MyStatusStrip.Size = New System.Drawing.Size(781, 22)
      Me.MyStatusStrip.TabIndex = 18
      Me.MyStatusStrip.Text = "StatusStrip1"
      '
      'ToolStripStatusLabelCS
      '
      Me.ToolStripStatusLabelCS.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                  Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                  Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
      Me.ToolStripStatusLabelCS.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
      Me.ToolStripStatusLabelCS.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
      Me.ToolStripStatusLabelCS.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
      Me.ToolStripStatusLabelCS.Name = "ToolStripStatusLabelCS"
      Me.ToolStripStatusLabelCS.Size = New System.Drawing.Size(344, 19)
      Me.ToolStripStatusLabelCS.Spring = True
      Me.ToolStripStatusLabelCS.Text = "ToolStripStatusLabel1"
      Me.ToolStripStatusLabelCS.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
      '
      'ToolStripStatusLabelTurnOver
      '
      Me.ToolStripStatusLabelTurnOver.AutoSize = False
      Me.ToolStripStatusLabelTurnOver.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                  Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                  Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
      Me.ToolStripStatusLabelTurnOver.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
      Me.ToolStripStatusLabelTurnOver.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
      Me.ToolStripStatusLabelTurnOver.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
      Me.ToolStripStatusLabelTurnOver.Name = "ToolStripStatusLabelTurnOver"
      Me.ToolStripStatusLabelTurnOver.Size = New System.Drawing.Size(160, 19)
      Me.ToolStripStatusLabelTurnOver.Text = "ToolStripStatusLabel2"
      Me.ToolStripStatusLabelTurnOver.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
      '
      'ToolStripStatusLabelError
      '
      Me.ToolStripStatusLabelError.AutoSize = False
      Me.ToolStripStatusLabelError.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                  Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                  Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
      Me.ToolStripStatusLabelError.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
      Me.ToolStripStatusLabelError.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
      Me.ToolStripStatusLabelError.Name = "ToolStripStatusLabelError"
      Me.ToolStripStatusLabelError.Size = New System.Drawing.Size(160, 19)
      Me.ToolStripStatusLabelError.Text = "ToolStripStatusLabel3"
      Me.ToolStripStatusLabelError.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
      '
      'MyToolStripProgressBar
      '
      Me.MyToolStripProgressBar.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
      Me.MyToolStripProgressBar.AutoSize = False
      Me.MyToolStripProgressBar.Margin = New System.Windows.Forms.Padding(1, 3, 1, 0)
      Me.MyToolStripProgressBar.Name = "MyToolStripProgressBar"
      Me.MyToolStripProgressBar.Size = New System.Drawing.Size(100, 19)
      Me.MyToolStripProgressBar.Step = 1
      '
      'frmCSAnalyserList
      '
      Me.AcceptButton = Me.cmdRefresh
      Me.AutoScaleBaseSize = New System.Drawing.Size(6, 16)
      Me.BackColor = System.Drawing.SystemColors.Control
      Me.CancelButton = Me.cmdClose
      Me.ClientSize = New System.Drawing.Size(781, 440)
      Me.Controls.Add(Me.MyStatusStrip)
      Me.Controls.Add(Me.FlowLayoutPanel1)
      Me.Controls.Add(Me.SSTab)
      Me.Controls.Add(Me.lstSorted)
      Me.Cursor = System.Windows.Forms.Cursors.Default
      Me.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
      Me.Location = New System.Drawing.Point(3, 22)
      Me.MinimizeBox = False
      Me.MinimumSize = New System.Drawing.Size(789, 474)
      Me.Name = "frmCSAnalyserList"
      Me.RightToLeft = System.Windows.Forms.RightToLeft.No
      Me.ShowInTaskbar = False
      Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
      Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
      Me.Text = "frmCSAnalyserList"
      Me.SSTab.ResumeLayout(False)
      Me._SSTab_TabPage0.ResumeLayout(False)
      Me._SSTab_TabPage0.PerformLayout()
      CType(Me.mskEndDate, System.ComponentModel.ISupportInitialize).EndInit()
      CType(Me.mskStartDate, System.ComponentModel.ISupportInitialize).EndInit()
      CType(Me.TDBGrid, System.ComponentModel.ISupportInitialize).EndInit()
      Me._SSTab_TabPage1.ResumeLayout(False)
      Me._SSTab_TabPage1.PerformLayout()
      Me.FlowLayoutPanel1.ResumeLayout(False)
      Me.MyStatusStrip.ResumeLayout(False)
      Me.MyStatusStrip.PerformLayout()
      Me.ResumeLayout(False)
      Me.PerformLayout()

	End Sub
   Public ToolTip1 As System.Windows.Forms.ToolTip
   Public WithEvents cmdDelete As System.Windows.Forms.Button
   Public WithEvents cmdZipAs As System.Windows.Forms.Button
   Public WithEvents cmdOpen As System.Windows.Forms.Button
   Public WithEvents cmdAnalyse As System.Windows.Forms.Button
   Public WithEvents cmdSaveAs As System.Windows.Forms.Button
   Public WithEvents cmdClose As System.Windows.Forms.Button
   Public WithEvents lblEndDate As System.Windows.Forms.Label
   Public WithEvents lblStartDate As System.Windows.Forms.Label
   Public WithEvents mskEndDate As GXMask.GMask
   Public WithEvents mskStartDate As GXMask.GMask
   Public WithEvents TDBGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid
   Public WithEvents cmdRefresh As System.Windows.Forms.Button
   Public WithEvents cmdPeriod As System.Windows.Forms.Button
   Public WithEvents lstDates As System.Windows.Forms.ListBox
   Public WithEvents _SSTab_TabPage0 As System.Windows.Forms.TabPage
   Public WithEvents cmdSearch As System.Windows.Forms.Button
   Public WithEvents txtFilePath As System.Windows.Forms.TextBox
   Public WithEvents lblFilePath As System.Windows.Forms.Label
   Public WithEvents _SSTab_TabPage1 As System.Windows.Forms.TabPage
   Public WithEvents SSTab As System.Windows.Forms.TabControl
   Public WithEvents lstSorted As System.Windows.Forms.ListBox
   Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
   Friend WithEvents MyStatusStrip As System.Windows.Forms.StatusStrip
   Friend WithEvents ToolStripStatusLabelCS As System.Windows.Forms.ToolStripStatusLabel
   Friend WithEvents ToolStripStatusLabelTurnOver As System.Windows.Forms.ToolStripStatusLabel
   Friend WithEvents ToolStripStatusLabelError As System.Windows.Forms.ToolStripStatusLabel
   Friend WithEvents MyToolStripProgressBar As System.Windows.Forms.ToolStripProgressBar
   Friend WithEvents ImageList As System.Windows.Forms.ImageList
#End Region
End Class
