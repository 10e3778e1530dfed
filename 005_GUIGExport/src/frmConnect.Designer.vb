<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmConnect 
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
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
	Public WithEvents GcmbCompany As GXCombo.GCombo
	Public WithEvents mskUserCode As GXMask.GMask
	Public WithEvents mskPassword As GXMask.GMask
	Public WithEvents lblPassword As System.Windows.Forms.Label
	Public WithEvents lblUserCode As System.Windows.Forms.Label
	Public WithEvents fraUser As System.Windows.Forms.GroupBox
	Public WithEvents cmdOK As System.Windows.Forms.Button
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents lblCompany As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConnect))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.GcmbCompany = New GXCombo.GCombo
        Me.fraUser = New System.Windows.Forms.GroupBox
        Me.mskUserCode = New GXMask.GMask
        Me.mskPassword = New GXMask.GMask
        Me.lblPassword = New System.Windows.Forms.Label
        Me.lblUserCode = New System.Windows.Forms.Label
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.lblCompany = New System.Windows.Forms.Label
        CType(Me.GcmbCompany, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraUser.SuspendLayout()
        CType(Me.mskUserCode, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.mskPassword, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GcmbCompany
        '
        Me.GcmbCompany.BackColor = System.Drawing.SystemColors.Window
        Me.GcmbCompany.BoundColumn = Nothing
        Me.GcmbCompany.BoundText = ""
        Me.GcmbCompany.DSN = Nothing
        Me.GcmbCompany.FontSize = CType(10, Short)
        Me.GcmbCompany.GEnabled = True
        Me.GcmbCompany.ListField = Nothing
        Me.GcmbCompany.Location = New System.Drawing.Point(121, 12)
        Me.GcmbCompany.Mask = Nothing
        Me.GcmbCompany.MaxLength = CType(5, Short)
        Me.GcmbCompany.Name = "GcmbCompany"
        Me.GcmbCompany.SelectedIndex = -1
        Me.GcmbCompany.Size = New System.Drawing.Size(236, 28)
        Me.GcmbCompany.SQL = Nothing
        Me.GcmbCompany.TabIndex = 4
        Me.GcmbCompany.Tabul = True
        Me.GcmbCompany.TextProportion = 0.25
        Me.GcmbCompany.UpperLower = False
        Me.GcmbCompany.VisibleText = True
        '
        'fraUser
        '
        Me.fraUser.BackColor = System.Drawing.SystemColors.Control
        Me.fraUser.Controls.Add(Me.mskUserCode)
        Me.fraUser.Controls.Add(Me.mskPassword)
        Me.fraUser.Controls.Add(Me.lblPassword)
        Me.fraUser.Controls.Add(Me.lblUserCode)
        Me.fraUser.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraUser.Location = New System.Drawing.Point(7, 52)
        Me.fraUser.Name = "fraUser"
        Me.fraUser.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraUser.Size = New System.Drawing.Size(350, 112)
        Me.fraUser.TabIndex = 0
        Me.fraUser.TabStop = False
        Me.fraUser.Text = "fraUser"
        Me.fraUser.UseCompatibleTextRendering = True
        '
        'mskUserCode
        '
        Me.mskUserCode.BackColor = System.Drawing.SystemColors.Window
        Me.mskUserCode.BorderStyle = CType(1, Short)
        Me.mskUserCode.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mskUserCode.FontBold = False
        Me.mskUserCode.FontSize = CType(10, Short)
        Me.mskUserCode.GEnabled = True
        Me.mskUserCode.Location = New System.Drawing.Point(115, 25)
        Me.mskUserCode.Mask = Nothing
        Me.mskUserCode.MaxLength = CType(5, Short)
        Me.mskUserCode.Name = "mskUserCode"
        Me.mskUserCode.PasswordChar = ""
        Me.mskUserCode.PromptInclude = False
        Me.mskUserCode.Size = New System.Drawing.Size(61, 23)
        Me.mskUserCode.TabIndex = 1
        Me.mskUserCode.UpperLower = False
        '
        'mskPassword
        '
        Me.mskPassword.BackColor = System.Drawing.SystemColors.Window
        Me.mskPassword.BorderStyle = CType(1, Short)
        Me.mskPassword.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mskPassword.FontBold = False
        Me.mskPassword.FontSize = CType(10, Short)
        Me.mskPassword.GEnabled = True
        Me.mskPassword.Location = New System.Drawing.Point(115, 69)
        Me.mskPassword.Mask = Nothing
        Me.mskPassword.MaxLength = CType(10, Short)
        Me.mskPassword.Name = "mskPassword"
        Me.mskPassword.PasswordChar = "*"
        Me.mskPassword.PromptInclude = False
        Me.mskPassword.Size = New System.Drawing.Size(179, 23)
        Me.mskPassword.TabIndex = 3
        Me.mskPassword.UpperLower = True
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.BackColor = System.Drawing.SystemColors.Control
        Me.lblPassword.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPassword.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPassword.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPassword.Location = New System.Drawing.Point(12, 72)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPassword.Size = New System.Drawing.Size(85, 16)
        Me.lblPassword.TabIndex = 2
        Me.lblPassword.Text = "lblPassword :"
        '
        'lblUserCode
        '
        Me.lblUserCode.AutoSize = True
        Me.lblUserCode.BackColor = System.Drawing.SystemColors.Control
        Me.lblUserCode.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblUserCode.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUserCode.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblUserCode.Location = New System.Drawing.Point(12, 28)
        Me.lblUserCode.Name = "lblUserCode"
        Me.lblUserCode.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblUserCode.Size = New System.Drawing.Size(85, 16)
        Me.lblUserCode.TabIndex = 0
        Me.lblUserCode.Text = "lblUserCode :"
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(149, 179)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(101, 27)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "cmdOK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(256, 179)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(101, 27)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "cmdCancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'lblCompany
        '
        Me.lblCompany.BackColor = System.Drawing.SystemColors.Control
        Me.lblCompany.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCompany.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCompany.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCompany.Location = New System.Drawing.Point(13, 14)
        Me.lblCompany.Name = "lblCompany"
        Me.lblCompany.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCompany.Size = New System.Drawing.Size(110, 24)
        Me.lblCompany.TabIndex = 3
        Me.lblCompany.Text = "lblCompany  :"
        '
        'frmConnect
        '
        Me.AcceptButton = Me.cmdOK
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(364, 218)
        Me.Controls.Add(Me.GcmbCompany)
        Me.Controls.Add(Me.fraUser)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.lblCompany)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.SystemColors.MenuText
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(2, 27)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConnect"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmConnect"
        CType(Me.GcmbCompany, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraUser.ResumeLayout(False)
        Me.fraUser.PerformLayout()
        CType(Me.mskUserCode, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.mskPassword, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class
