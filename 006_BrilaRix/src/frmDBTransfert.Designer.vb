<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmDBTransfert
#Region "Windows Form Designer generated code"
	Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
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
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents cmdShowLog As System.Windows.Forms.Button
    Public WithEvents lblStep As System.Windows.Forms.Label
    Public WithEvents lblTable As System.Windows.Forms.Label
    Public WithEvents fraProgress As System.Windows.Forms.GroupBox
    Public WithEvents cmdDatabaseName As System.Windows.Forms.Button
    Public WithEvents cmdScriptPath As System.Windows.Forms.Button
    Public WithEvents txtScriptPath As System.Windows.Forms.TextBox
    Public WithEvents cmdDBAccessPath As System.Windows.Forms.Button
    Public WithEvents cmbDBSQLServerName As System.Windows.Forms.ComboBox
    Public WithEvents txtDatabaseName As System.Windows.Forms.TextBox
    Public WithEvents txtDBAccessPath As System.Windows.Forms.TextBox
    Public WithEvents picMain As System.Windows.Forms.PictureBox
    Public WithEvents lblScriptPath As System.Windows.Forms.Label
    Public WithEvents lblDBSQLServerName As System.Windows.Forms.Label
    Public WithEvents lblDatabaseName As System.Windows.Forms.Label
    Public WithEvents lblDBAccessPath As System.Windows.Forms.Label
    Public WithEvents fraParam As System.Windows.Forms.GroupBox
    Public WithEvents cmdTransfert As System.Windows.Forms.Button
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents progressTables As System.Windows.Forms.ProgressBar
    Friend WithEvents progressData As System.Windows.Forms.ProgressBar
    Friend WithEvents ChkDelete As System.Windows.Forms.CheckBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDBTransfert))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdShowLog = New System.Windows.Forms.Button()
        Me.fraProgress = New System.Windows.Forms.GroupBox()
        Me.progressTables = New System.Windows.Forms.ProgressBar()
        Me.lblStep = New System.Windows.Forms.Label()
        Me.lblTable = New System.Windows.Forms.Label()
        Me.progressData = New System.Windows.Forms.ProgressBar()
        Me.fraParam = New System.Windows.Forms.GroupBox()
        Me.ChkDelete = New System.Windows.Forms.CheckBox()
        Me.cmdDatabaseName = New System.Windows.Forms.Button()
        Me.cmdScriptPath = New System.Windows.Forms.Button()
        Me.txtScriptPath = New System.Windows.Forms.TextBox()
        Me.cmdDBAccessPath = New System.Windows.Forms.Button()
        Me.cmbDBSQLServerName = New System.Windows.Forms.ComboBox()
        Me.txtDatabaseName = New System.Windows.Forms.TextBox()
        Me.txtDBAccessPath = New System.Windows.Forms.TextBox()
        Me.picMain = New System.Windows.Forms.PictureBox()
        Me.lblScriptPath = New System.Windows.Forms.Label()
        Me.lblDBSQLServerName = New System.Windows.Forms.Label()
        Me.lblDatabaseName = New System.Windows.Forms.Label()
        Me.lblDBAccessPath = New System.Windows.Forms.Label()
        Me.cmdTransfert = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.fraProgress.SuspendLayout()
        Me.fraParam.SuspendLayout()
        CType(Me.picMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdShowLog
        '
        Me.cmdShowLog.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdShowLog.BackColor = System.Drawing.SystemColors.Control
        Me.cmdShowLog.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdShowLog.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdShowLog.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdShowLog.Location = New System.Drawing.Point(301, 254)
        Me.cmdShowLog.Name = "cmdShowLog"
        Me.cmdShowLog.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdShowLog.Size = New System.Drawing.Size(111, 27)
        Me.cmdShowLog.TabIndex = 15
        Me.cmdShowLog.Text = "cmdShowLog"
        Me.cmdShowLog.UseVisualStyleBackColor = True
        '
        'fraProgress
        '
        Me.fraProgress.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraProgress.BackColor = System.Drawing.SystemColors.Control
        Me.fraProgress.Controls.Add(Me.progressTables)
        Me.fraProgress.Controls.Add(Me.lblStep)
        Me.fraProgress.Controls.Add(Me.lblTable)
        Me.fraProgress.Controls.Add(Me.progressData)
        Me.fraProgress.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraProgress.Location = New System.Drawing.Point(12, 188)
        Me.fraProgress.Name = "fraProgress"
        Me.fraProgress.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraProgress.Size = New System.Drawing.Size(517, 58)
        Me.fraProgress.TabIndex = 13
        Me.fraProgress.TabStop = False
        Me.fraProgress.UseCompatibleTextRendering = True
        '
        'progressTables
        '
        Me.progressTables.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.progressTables.Location = New System.Drawing.Point(161, 16)
        Me.progressTables.Name = "progressTables"
        Me.progressTables.Size = New System.Drawing.Size(253, 15)
        Me.progressTables.TabIndex = 21
        '
        'lblStep
        '
        Me.lblStep.BackColor = System.Drawing.SystemColors.Control
        Me.lblStep.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblStep.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStep.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblStep.Location = New System.Drawing.Point(12, 34)
        Me.lblStep.Name = "lblStep"
        Me.lblStep.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblStep.Size = New System.Drawing.Size(148, 16)
        Me.lblStep.TabIndex = 20
        Me.lblStep.Text = "lblStep"
        '
        'lblTable
        '
        Me.lblTable.BackColor = System.Drawing.SystemColors.Control
        Me.lblTable.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTable.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTable.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTable.Location = New System.Drawing.Point(13, 15)
        Me.lblTable.Name = "lblTable"
        Me.lblTable.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTable.Size = New System.Drawing.Size(148, 16)
        Me.lblTable.TabIndex = 19
        Me.lblTable.Text = "lblTable"
        '
        'progressData
        '
        Me.progressData.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.progressData.Location = New System.Drawing.Point(161, 34)
        Me.progressData.Name = "progressData"
        Me.progressData.Size = New System.Drawing.Size(253, 15)
        Me.progressData.TabIndex = 21
        '
        'fraParam
        '
        Me.fraParam.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraParam.BackColor = System.Drawing.SystemColors.Control
        Me.fraParam.Controls.Add(Me.ChkDelete)
        Me.fraParam.Controls.Add(Me.cmdDatabaseName)
        Me.fraParam.Controls.Add(Me.cmdScriptPath)
        Me.fraParam.Controls.Add(Me.txtScriptPath)
        Me.fraParam.Controls.Add(Me.cmdDBAccessPath)
        Me.fraParam.Controls.Add(Me.cmbDBSQLServerName)
        Me.fraParam.Controls.Add(Me.txtDatabaseName)
        Me.fraParam.Controls.Add(Me.txtDBAccessPath)
        Me.fraParam.Controls.Add(Me.picMain)
        Me.fraParam.Controls.Add(Me.lblScriptPath)
        Me.fraParam.Controls.Add(Me.lblDBSQLServerName)
        Me.fraParam.Controls.Add(Me.lblDatabaseName)
        Me.fraParam.Controls.Add(Me.lblDBAccessPath)
        Me.fraParam.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraParam.Location = New System.Drawing.Point(12, 3)
        Me.fraParam.Name = "fraParam"
        Me.fraParam.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraParam.Size = New System.Drawing.Size(517, 181)
        Me.fraParam.TabIndex = 0
        Me.fraParam.TabStop = False
        Me.fraParam.Text = "fraParam"
        Me.fraParam.UseCompatibleTextRendering = True
        '
        'ChkDelete
        '
        Me.ChkDelete.Location = New System.Drawing.Point(13, 147)
        Me.ChkDelete.Name = "ChkDelete"
        Me.ChkDelete.Size = New System.Drawing.Size(429, 26)
        Me.ChkDelete.TabIndex = 13
        Me.ChkDelete.Text = "ChkDelete"
        '
        'cmdDatabaseName
        '
        Me.cmdDatabaseName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDatabaseName.BackColor = System.Drawing.SystemColors.Control
        Me.cmdDatabaseName.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdDatabaseName.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDatabaseName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdDatabaseName.Location = New System.Drawing.Point(421, 114)
        Me.cmdDatabaseName.Name = "cmdDatabaseName"
        Me.cmdDatabaseName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdDatabaseName.Size = New System.Drawing.Size(33, 23)
        Me.cmdDatabaseName.TabIndex = 12
        Me.cmdDatabaseName.Text = "..."
        Me.cmdDatabaseName.UseVisualStyleBackColor = True
        '
        'cmdScriptPath
        '
        Me.cmdScriptPath.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdScriptPath.BackColor = System.Drawing.SystemColors.Control
        Me.cmdScriptPath.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdScriptPath.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdScriptPath.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdScriptPath.Location = New System.Drawing.Point(421, 18)
        Me.cmdScriptPath.Name = "cmdScriptPath"
        Me.cmdScriptPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdScriptPath.Size = New System.Drawing.Size(33, 23)
        Me.cmdScriptPath.TabIndex = 3
        Me.cmdScriptPath.Text = "..."
        Me.cmdScriptPath.UseVisualStyleBackColor = True
        '
        'txtScriptPath
        '
        Me.txtScriptPath.AcceptsReturn = True
        Me.txtScriptPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtScriptPath.BackColor = System.Drawing.SystemColors.Window
        Me.txtScriptPath.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtScriptPath.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtScriptPath.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtScriptPath.Location = New System.Drawing.Point(155, 18)
        Me.txtScriptPath.MaxLength = 0
        Me.txtScriptPath.Name = "txtScriptPath"
        Me.txtScriptPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtScriptPath.Size = New System.Drawing.Size(257, 23)
        Me.txtScriptPath.TabIndex = 2
        Me.txtScriptPath.Text = "txtScriptPath"
        '
        'cmdDBAccessPath
        '
        Me.cmdDBAccessPath.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDBAccessPath.BackColor = System.Drawing.SystemColors.Control
        Me.cmdDBAccessPath.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdDBAccessPath.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDBAccessPath.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdDBAccessPath.Location = New System.Drawing.Point(421, 48)
        Me.cmdDBAccessPath.Name = "cmdDBAccessPath"
        Me.cmdDBAccessPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdDBAccessPath.Size = New System.Drawing.Size(33, 23)
        Me.cmdDBAccessPath.TabIndex = 7
        Me.cmdDBAccessPath.Text = "..."
        Me.cmdDBAccessPath.UseVisualStyleBackColor = True
        '
        'cmbDBSQLServerName
        '
        Me.cmbDBSQLServerName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbDBSQLServerName.BackColor = System.Drawing.SystemColors.Window
        Me.cmbDBSQLServerName.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbDBSQLServerName.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbDBSQLServerName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbDBSQLServerName.Location = New System.Drawing.Point(155, 84)
        Me.cmbDBSQLServerName.Name = "cmbDBSQLServerName"
        Me.cmbDBSQLServerName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbDBSQLServerName.Size = New System.Drawing.Size(257, 24)
        Me.cmbDBSQLServerName.TabIndex = 9
        Me.cmbDBSQLServerName.Text = "cmbDBSQLServerName"
        '
        'txtDatabaseName
        '
        Me.txtDatabaseName.AcceptsReturn = True
        Me.txtDatabaseName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDatabaseName.BackColor = System.Drawing.SystemColors.Window
        Me.txtDatabaseName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtDatabaseName.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDatabaseName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDatabaseName.Location = New System.Drawing.Point(155, 114)
        Me.txtDatabaseName.MaxLength = 0
        Me.txtDatabaseName.Name = "txtDatabaseName"
        Me.txtDatabaseName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtDatabaseName.Size = New System.Drawing.Size(257, 23)
        Me.txtDatabaseName.TabIndex = 11
        '
        'txtDBAccessPath
        '
        Me.txtDBAccessPath.AcceptsReturn = True
        Me.txtDBAccessPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDBAccessPath.BackColor = System.Drawing.SystemColors.Window
        Me.txtDBAccessPath.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtDBAccessPath.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDBAccessPath.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDBAccessPath.Location = New System.Drawing.Point(155, 48)
        Me.txtDBAccessPath.MaxLength = 0
        Me.txtDBAccessPath.Name = "txtDBAccessPath"
        Me.txtDBAccessPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtDBAccessPath.Size = New System.Drawing.Size(257, 23)
        Me.txtDBAccessPath.TabIndex = 6
        Me.txtDBAccessPath.Text = "txtDBAccessPath"
        '
        'picMain
        '
        Me.picMain.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picMain.BackColor = System.Drawing.SystemColors.Control
        Me.picMain.Cursor = System.Windows.Forms.Cursors.Default
        Me.picMain.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.picMain.ForeColor = System.Drawing.SystemColors.WindowText
        Me.picMain.Image = CType(resources.GetObject("picMain.Image"), System.Drawing.Image)
        Me.picMain.Location = New System.Drawing.Point(476, 19)
        Me.picMain.Name = "picMain"
        Me.picMain.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picMain.Size = New System.Drawing.Size(32, 32)
        Me.picMain.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picMain.TabIndex = 4
        Me.picMain.TabStop = False
        '
        'lblScriptPath
        '
        Me.lblScriptPath.BackColor = System.Drawing.SystemColors.Control
        Me.lblScriptPath.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblScriptPath.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblScriptPath.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblScriptPath.Location = New System.Drawing.Point(10, 20)
        Me.lblScriptPath.Name = "lblScriptPath"
        Me.lblScriptPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblScriptPath.Size = New System.Drawing.Size(135, 19)
        Me.lblScriptPath.TabIndex = 1
        Me.lblScriptPath.Text = "lblScriptPath :"
        '
        'lblDBSQLServerName
        '
        Me.lblDBSQLServerName.BackColor = System.Drawing.SystemColors.Control
        Me.lblDBSQLServerName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDBSQLServerName.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDBSQLServerName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDBSQLServerName.Location = New System.Drawing.Point(10, 87)
        Me.lblDBSQLServerName.Name = "lblDBSQLServerName"
        Me.lblDBSQLServerName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDBSQLServerName.Size = New System.Drawing.Size(135, 25)
        Me.lblDBSQLServerName.TabIndex = 8
        Me.lblDBSQLServerName.Text = "lblDBSQLServerName"
        '
        'lblDatabaseName
        '
        Me.lblDatabaseName.BackColor = System.Drawing.SystemColors.Control
        Me.lblDatabaseName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDatabaseName.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDatabaseName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDatabaseName.Location = New System.Drawing.Point(10, 116)
        Me.lblDatabaseName.Name = "lblDatabaseName"
        Me.lblDatabaseName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDatabaseName.Size = New System.Drawing.Size(135, 19)
        Me.lblDatabaseName.TabIndex = 10
        Me.lblDatabaseName.Text = "lblDatabaseName :"
        '
        'lblDBAccessPath
        '
        Me.lblDBAccessPath.BackColor = System.Drawing.SystemColors.Control
        Me.lblDBAccessPath.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDBAccessPath.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDBAccessPath.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDBAccessPath.Location = New System.Drawing.Point(10, 50)
        Me.lblDBAccessPath.Name = "lblDBAccessPath"
        Me.lblDBAccessPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDBAccessPath.Size = New System.Drawing.Size(135, 19)
        Me.lblDBAccessPath.TabIndex = 5
        Me.lblDBAccessPath.Text = "lblDBAccessPath :"
        '
        'cmdTransfert
        '
        Me.cmdTransfert.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdTransfert.BackColor = System.Drawing.SystemColors.Control
        Me.cmdTransfert.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdTransfert.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdTransfert.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdTransfert.Location = New System.Drawing.Point(184, 254)
        Me.cmdTransfert.Name = "cmdTransfert"
        Me.cmdTransfert.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdTransfert.Size = New System.Drawing.Size(111, 27)
        Me.cmdTransfert.TabIndex = 14
        Me.cmdTransfert.Text = "cmdTransfert"
        Me.cmdTransfert.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(418, 254)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(111, 27)
        Me.cmdCancel.TabIndex = 16
        Me.cmdCancel.Text = "cmdCancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'frmDBTransfert
        '
        Me.AcceptButton = Me.cmdTransfert
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 16)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(543, 294)
        Me.Controls.Add(Me.cmdShowLog)
        Me.Controls.Add(Me.fraProgress)
        Me.Controls.Add(Me.fraParam)
        Me.Controls.Add(Me.cmdTransfert)
        Me.Controls.Add(Me.cmdCancel)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(551, 321)
        Me.Name = "frmDBTransfert"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmDBTransfert"
        Me.fraProgress.ResumeLayout(False)
        Me.fraParam.ResumeLayout(False)
        Me.fraParam.PerformLayout()
        CType(Me.picMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
#End Region
End Class
