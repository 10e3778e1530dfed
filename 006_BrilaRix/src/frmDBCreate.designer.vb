<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmDBCreate
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(Disposing)
	End Sub
	Private components As System.ComponentModel.IContainer
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDBCreate))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.cmdDatabaseName = New System.Windows.Forms.Button
		Me.txtDatabaseName = New System.Windows.Forms.TextBox
		Me.cmbDBSQLServerName = New System.Windows.Forms.ComboBox
		Me.picMain = New System.Windows.Forms.PictureBox
		Me.cmdScriptPath = New System.Windows.Forms.Button
		Me.txtScriptPath = New System.Windows.Forms.TextBox
		Me.lblDatabaseName = New System.Windows.Forms.Label
		Me.lblDBSQLServerName = New System.Windows.Forms.Label
		Me.lblScriptPath = New System.Windows.Forms.Label
		Me.cmdCancel = New System.Windows.Forms.Button
		Me.cmdCreate = New System.Windows.Forms.Button
		CType(Me.picMain, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		Me.cmdDatabaseName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdDatabaseName.BackColor = System.Drawing.SystemColors.Control
		Me.cmdDatabaseName.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdDatabaseName.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdDatabaseName.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdDatabaseName.Location = New System.Drawing.Point(400, 71)
		Me.cmdDatabaseName.Name = "cmdDatabaseName"
		Me.cmdDatabaseName.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdDatabaseName.Size = New System.Drawing.Size(33, 23)
		Me.cmdDatabaseName.TabIndex = 7
		Me.cmdDatabaseName.Text = "..."
		Me.cmdDatabaseName.UseVisualStyleBackColor = True
		Me.txtDatabaseName.AcceptsReturn = True
		Me.txtDatabaseName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
			Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.txtDatabaseName.BackColor = System.Drawing.SystemColors.Window
		Me.txtDatabaseName.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtDatabaseName.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtDatabaseName.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtDatabaseName.Location = New System.Drawing.Point(167, 71)
		Me.txtDatabaseName.MaxLength = 0
		Me.txtDatabaseName.Name = "txtDatabaseName"
		Me.txtDatabaseName.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtDatabaseName.Size = New System.Drawing.Size(227, 23)
		Me.txtDatabaseName.TabIndex = 6
		Me.cmbDBSQLServerName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
			Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmbDBSQLServerName.BackColor = System.Drawing.SystemColors.Window
		Me.cmbDBSQLServerName.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmbDBSQLServerName.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmbDBSQLServerName.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cmbDBSQLServerName.Location = New System.Drawing.Point(167, 41)
		Me.cmbDBSQLServerName.Name = "cmbDBSQLServerName"
		Me.cmbDBSQLServerName.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmbDBSQLServerName.Size = New System.Drawing.Size(227, 24)
		Me.cmbDBSQLServerName.TabIndex = 4
		Me.cmbDBSQLServerName.Text = "cmbDBSQLServerName"
		Me.picMain.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.picMain.BackColor = System.Drawing.SystemColors.Control
		Me.picMain.Cursor = System.Windows.Forms.Cursors.Default
		Me.picMain.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.picMain.ForeColor = System.Drawing.SystemColors.WindowText
		Me.picMain.Image = CType(resources.GetObject("picMain.Image"), System.Drawing.Image)
		Me.picMain.Location = New System.Drawing.Point(400, 36)
		Me.picMain.Name = "picMain"
		Me.picMain.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.picMain.Size = New System.Drawing.Size(32, 32)
		Me.picMain.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.picMain.TabIndex = 4
		Me.picMain.TabStop = False
		Me.cmdScriptPath.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdScriptPath.BackColor = System.Drawing.SystemColors.Control
		Me.cmdScriptPath.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdScriptPath.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdScriptPath.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdScriptPath.Location = New System.Drawing.Point(400, 12)
		Me.cmdScriptPath.Name = "cmdScriptPath"
		Me.cmdScriptPath.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdScriptPath.Size = New System.Drawing.Size(33, 23)
		Me.cmdScriptPath.TabIndex = 2
		Me.cmdScriptPath.Text = "..."
		Me.cmdScriptPath.UseVisualStyleBackColor = True
		Me.txtScriptPath.AcceptsReturn = True
		Me.txtScriptPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
			Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.txtScriptPath.BackColor = System.Drawing.SystemColors.Window
		Me.txtScriptPath.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtScriptPath.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtScriptPath.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtScriptPath.Location = New System.Drawing.Point(167, 12)
		Me.txtScriptPath.MaxLength = 0
		Me.txtScriptPath.Name = "txtScriptPath"
		Me.txtScriptPath.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtScriptPath.Size = New System.Drawing.Size(227, 23)
		Me.txtScriptPath.TabIndex = 1
		Me.txtScriptPath.Text = "txtScriptPath"
		Me.lblDatabaseName.BackColor = System.Drawing.SystemColors.Control
		Me.lblDatabaseName.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblDatabaseName.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblDatabaseName.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblDatabaseName.Location = New System.Drawing.Point(11, 73)
		Me.lblDatabaseName.Name = "lblDatabaseName"
		Me.lblDatabaseName.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblDatabaseName.Size = New System.Drawing.Size(148, 19)
		Me.lblDatabaseName.TabIndex = 5
		Me.lblDatabaseName.Text = "lblDatabaseName :"
		Me.lblDBSQLServerName.BackColor = System.Drawing.SystemColors.Control
		Me.lblDBSQLServerName.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblDBSQLServerName.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblDBSQLServerName.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblDBSQLServerName.Location = New System.Drawing.Point(11, 43)
		Me.lblDBSQLServerName.Name = "lblDBSQLServerName"
		Me.lblDBSQLServerName.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblDBSQLServerName.Size = New System.Drawing.Size(148, 25)
		Me.lblDBSQLServerName.TabIndex = 3
		Me.lblDBSQLServerName.Text = "lblDBSQLServerName"
		Me.lblScriptPath.BackColor = System.Drawing.SystemColors.Control
		Me.lblScriptPath.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblScriptPath.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblScriptPath.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblScriptPath.Location = New System.Drawing.Point(11, 14)
		Me.lblScriptPath.Name = "lblScriptPath"
		Me.lblScriptPath.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblScriptPath.Size = New System.Drawing.Size(148, 19)
		Me.lblScriptPath.TabIndex = 0
		Me.lblScriptPath.Text = "lblScriptPath :"
		Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
		Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdCancel.Location = New System.Drawing.Point(334, 117)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdCancel.Size = New System.Drawing.Size(98, 27)
		Me.cmdCancel.TabIndex = 9
		Me.cmdCancel.Text = "cmdCancel"
		Me.cmdCancel.UseVisualStyleBackColor = True
		Me.cmdCreate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdCreate.BackColor = System.Drawing.SystemColors.Control
		Me.cmdCreate.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdCreate.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdCreate.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdCreate.Location = New System.Drawing.Point(227, 117)
		Me.cmdCreate.Name = "cmdCreate"
		Me.cmdCreate.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdCreate.Size = New System.Drawing.Size(101, 27)
		Me.cmdCreate.TabIndex = 8
		Me.cmdCreate.Text = "cmdCreate"
		Me.cmdCreate.UseVisualStyleBackColor = True
		Me.AcceptButton = Me.cmdCreate
		Me.AutoScaleBaseSize = New System.Drawing.Size(6, 16)
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.cmdCancel
		Me.ClientSize = New System.Drawing.Size(444, 156)
		Me.Controls.Add(cmdDatabaseName)
		Me.Controls.Add(txtDatabaseName)
		Me.Controls.Add(cmdCancel)
		Me.Controls.Add(cmbDBSQLServerName)
		Me.Controls.Add(cmdCreate)
		Me.Controls.Add(picMain)
		Me.Controls.Add(cmdScriptPath)
		Me.Controls.Add(txtScriptPath)
		Me.Controls.Add(lblScriptPath)
		Me.Controls.Add(lblDatabaseName)
		Me.Controls.Add(lblDBSQLServerName)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(3, 22)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmDBCreate"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "frmDBCreate"
		CType(Me.picMain, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()
	End Sub
	Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents cmdDatabaseName As System.Windows.Forms.Button
    Public WithEvents txtDatabaseName As System.Windows.Forms.TextBox
    Public WithEvents cmbDBSQLServerName As System.Windows.Forms.ComboBox
    Public WithEvents picMain As System.Windows.Forms.PictureBox
    Public WithEvents cmdScriptPath As System.Windows.Forms.Button
    Public WithEvents txtScriptPath As System.Windows.Forms.TextBox
    Public WithEvents lblDatabaseName As System.Windows.Forms.Label
    Public WithEvents lblDBSQLServerName As System.Windows.Forms.Label
    Public WithEvents lblScriptPath As System.Windows.Forms.Label
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdCreate As System.Windows.Forms.Button
#End Region 
End Class
