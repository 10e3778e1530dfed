<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCSAnalyserDetail
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents cmdNextErr As System.Windows.Forms.Button
    Public WithEvents cmdPreviousErr As System.Windows.Forms.Button
    Public WithEvents cmdClose As System.Windows.Forms.Button
    Public WithEvents TDBGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents StatusBar As System.Windows.Forms.StatusBar
    Public WithEvents cmdRefresh As System.Windows.Forms.Button
    Friend WithEvents chkCheckInventory As System.Windows.Forms.CheckBox
    Friend WithEvents StatusBarPanel1 As System.Windows.Forms.StatusBarPanel
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCSAnalyserDetail))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdNextErr = New System.Windows.Forms.Button
        Me.cmdPreviousErr = New System.Windows.Forms.Button
        Me.cmdClose = New System.Windows.Forms.Button
        Me.TDBGrid = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
        Me.StatusBar = New System.Windows.Forms.StatusBar
        Me.StatusBarPanel1 = New System.Windows.Forms.StatusBarPanel
        Me.cmdRefresh = New System.Windows.Forms.Button
        Me.chkCheckInventory = New System.Windows.Forms.CheckBox
        CType(Me.TDBGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdNextErr
        '
        Me.cmdNextErr.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdNextErr.BackColor = System.Drawing.SystemColors.Control
        Me.cmdNextErr.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdNextErr.Enabled = False
        Me.cmdNextErr.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdNextErr.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdNextErr.Location = New System.Drawing.Point(524, 396)
        Me.cmdNextErr.Name = "cmdNextErr"
        Me.cmdNextErr.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdNextErr.Size = New System.Drawing.Size(94, 27)
        Me.cmdNextErr.TabIndex = 3
        Me.cmdNextErr.Text = "Suivante >"
        Me.cmdNextErr.UseVisualStyleBackColor = True
        '
        'cmdPreviousErr
        '
        Me.cmdPreviousErr.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdPreviousErr.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPreviousErr.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdPreviousErr.Enabled = False
        Me.cmdPreviousErr.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdPreviousErr.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdPreviousErr.Location = New System.Drawing.Point(424, 396)
        Me.cmdPreviousErr.Name = "cmdPreviousErr"
        Me.cmdPreviousErr.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdPreviousErr.Size = New System.Drawing.Size(94, 27)
        Me.cmdPreviousErr.TabIndex = 2
        Me.cmdPreviousErr.Text = "<"
        Me.cmdPreviousErr.UseVisualStyleBackColor = True
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
        Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdClose.Location = New System.Drawing.Point(727, 396)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClose.Size = New System.Drawing.Size(81, 27)
        Me.cmdClose.TabIndex = 5
        Me.cmdClose.Text = "cmdClose"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'TDBGrid
        '
        Me.TDBGrid.AllowColMove = False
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
        Me.TDBGrid.Location = New System.Drawing.Point(10, 8)
        Me.TDBGrid.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.NoMarquee
        Me.TDBGrid.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.Simple
        Me.TDBGrid.Name = "TDBGrid"
        Me.TDBGrid.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.TDBGrid.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.TDBGrid.PreviewInfo.ZoomFactor = 75
        Me.TDBGrid.PrintInfo.PageSettings = CType(resources.GetObject("TDBGrid.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.TDBGrid.RowHeight = 15
        Me.TDBGrid.Size = New System.Drawing.Size(797, 372)
        Me.TDBGrid.TabIndex = 0
        Me.TDBGrid.PropBag = resources.GetString("TDBGrid.PropBag")
        '
        'StatusBar
        '
        Me.StatusBar.Location = New System.Drawing.Point(0, 441)
        Me.StatusBar.Name = "StatusBar"
        Me.StatusBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.StatusBarPanel1})
        Me.StatusBar.ShowPanels = True
        Me.StatusBar.Size = New System.Drawing.Size(823, 19)
        Me.StatusBar.TabIndex = 5
        Me.StatusBar.Text = "StatusBar"
        '
        'StatusBarPanel1
        '
        Me.StatusBarPanel1.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.StatusBarPanel1.Icon = CType(resources.GetObject("StatusBarPanel1.Icon"), System.Drawing.Icon)
        Me.StatusBarPanel1.MinWidth = 0
        Me.StatusBarPanel1.Name = "StatusBarPanel1"
        Me.StatusBarPanel1.Width = 807
        '
        'cmdRefresh
        '
        Me.cmdRefresh.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdRefresh.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRefresh.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdRefresh.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRefresh.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRefresh.Location = New System.Drawing.Point(624, 396)
        Me.cmdRefresh.Name = "cmdRefresh"
        Me.cmdRefresh.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdRefresh.Size = New System.Drawing.Size(97, 27)
        Me.cmdRefresh.TabIndex = 4
        Me.cmdRefresh.Text = "cmdRefresh"
        Me.cmdRefresh.UseVisualStyleBackColor = True
        '
        'chkCheckInventory
        '
        Me.chkCheckInventory.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkCheckInventory.AutoSize = True
        Me.chkCheckInventory.Checked = True
        Me.chkCheckInventory.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCheckInventory.Location = New System.Drawing.Point(13, 401)
        Me.chkCheckInventory.Name = "chkCheckInventory"
        Me.chkCheckInventory.Size = New System.Drawing.Size(133, 20)
        Me.chkCheckInventory.TabIndex = 1
        Me.chkCheckInventory.Text = "chkCheckInventory"
        Me.chkCheckInventory.UseVisualStyleBackColor = True
        '
        'frmCSAnalyserDetail
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 16)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(823, 460)
        Me.Controls.Add(Me.chkCheckInventory)
        Me.Controls.Add(Me.cmdRefresh)
        Me.Controls.Add(Me.StatusBar)
        Me.Controls.Add(Me.cmdNextErr)
        Me.Controls.Add(Me.cmdPreviousErr)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.TDBGrid)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(831, 487)
        Me.Name = "frmCSAnalyserDetail"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmCSAnalyserDetail"
        CType(Me.TDBGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
