' A modal dialog that collects a SQL Server name, a database name and a script path. In create
' mode it builds the database from the script; in ask-param mode it only checks that the named
' database exists. ShowMe keeps the caller's holder objects in fields, fills the controls and
' blocks in ShowDialog. The Closed handler writes the final server and database texts into those
' holders, and cmdCreate_Click clears the Canceled flag only after success. UpdateContext runs
' after every edit to set which controls are enabled, and a connection is attempted only when
' JobType is E_JOB_CLIENT.
Imports GBasicCS.GBasic
Imports GUI.GUIGlobal

Friend Class frmDBCreate
    Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Message indices within the CMDBCreate group, numbered 1 to 6 in declaration order: the
	''' enabled title is 1, the three labels are 2 to 4, the disabled title is 5 and the "already
	''' exists" notice is 6.
	''' </summary>
	Private Enum EfrmSQLServer
		ETitleCreationEnabled = 1
        ElblScriptPath
        ElblDatabaseName
        ElblDBSQLServerName
		ETitleCreationDisabled
		EmsgDatabaseExist
	End Enum
	
	
    ''' <summary>
    ''' The reference holders passed to ShowMe are kept here so the Closed handler can set their
    ''' Value, and they are set to Nothing after that.
    ''' </summary>
    Private CompanyCode As GBString
	
	Private AllowParam As Boolean
	
    Private Canceled As GBBoolean

    Private SQLServerName As GBString
    Private DatabaseName As GBString
	
	Private Mode As GDeclaration.EDBCreateMode
	
    Private JobType As GBasic.GDeclaration.EDBJob
	
	
	Public Sub ShowMe(ByRef pCompanyCode As GBASic.GBString, ByRef pAllowParam As Boolean, ByRef ScriptName As String, ByRef pDatabaseName As GBString, ByRef pSQLServerName As GBString, ByRef pMode As GDeclaration.EDBCreateMode, ByVal Job As gbasic.gdeclaration.EDBJob, ByRef pcanceled As GBBoolean)
		
		Me.CompanyCode = pCompanyCode
        Me.Canceled = pcanceled
        Me.SQLServerName = pSQLServerName
        Me.DatabaseName = pDatabaseName
		Me.Mode = pMode
		Me.JobType = Job
		
		LoadMessage()
		
		' Canceled is set before the dialog opens, so any close other than a successful create
		' leaves it True.
		Canceled.Value = True
		AllowParam = pAllowParam
		' An empty script name leaves the box blank instead of resolving a path for it.
		txtScriptPath.Text = IIf(ScriptName = "", "", GBasic.GSQLServer.GetScriptPath(ScriptName))

        txtDatabaseName.Text = DatabaseName.Value
        cmbDBSQLServerName.Text = SQLServerName.Value

		' Runs before ShowDialog so the initial enabled state matches the prefilled values.
		UpdateContext()
		ShowDialog()
	End Sub
	
	Public Sub LoadMessage()
		' Picks title index 5 in ask-param mode and index 1 in every other mode.
		Text = GGlobal.MMessage.FindMessage(GBasic.EMessage_ID.EMessagesID.CMDBCreate, IIf(Me.Mode = GDeclaration.EDBCreateMode.EDBCAskParam, EfrmSQLServer.ETitleCreationDisabled, EfrmSQLServer.ETitleCreationEnabled))
		
		cmdCancel.Text = GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.GUIDMCancel)
		cmdCreate.Text = GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.GUIDMOK)
		lblScriptPath.Text = GGlobal.MMessage.FindMessage(GBasic.EMessage_ID.EMessagesID.CMDBCreate, EfrmSQLServer.ElblScriptPath)
		lblDatabaseName.Text = GGlobal.MMessage.FindMessage(GBasic.EMessage_ID.EMessagesID.CMDBCreate, EfrmSQLServer.ElblDatabaseName)
		lblDBSQLServerName.Text = GGlobal.MMessage.FindMessage(GBasic.EMessage_ID.EMessagesID.CMDBCreate, EfrmSQLServer.ElblDBSQLServerName)
	End Sub
	
    ''' <summary>
    ''' The server list is built on the first drop-down only. The flag is never reset, so later
    ''' drop-downs reuse that list.
    ''' </summary>
    Private _cmbDBSQLServerNameLoaded As Boolean = False
	Private Sub cmbDBSQLServerName_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDBSQLServerName.DropDown
		
		If Not _cmbDBSQLServerNameLoaded Then
			Me.Cursor = Cursors.WaitCursor
			LoadcmbDBSQLServerName()
			Me.Cursor = Cursors.Default
			_cmbDBSQLServerNameLoaded = True
		End If
		
	End Sub
	
	Private Sub cmbDBSQLServerName_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbDBSQLServerName.TextChanged
		Dim Text As String
		
		Text = cmbDBSQLServerName.Text
		' A leading "." becomes the computer name, so ".\INST" turns into the machine name
		' followed by "\INST". Setting Text puts the caret at the start, so it is moved back to
		' the end. The nested TextChanged no longer sees a leading "." and does not rewrite the
		' text again.
		If Text.StartsWith(".") Then
			cmbDBSQLServerName.Text = GBasic.GBGlobal.GB.FSystem.GetComputerName & Text.Substring(1)
			cmbDBSQLServerName.SelectionStart = cmbDBSQLServerName.Text.Length
			cmbDBSQLServerName.SelectionLength = 0
		End If
		
		UpdateContext()
	End Sub
	
	Private Sub cmbDBSQLServerName_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbDBSQLServerName.SelectedIndexChanged
		UpdateContext()
	End Sub
	
	Private Sub txtDatabaseName_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtDatabaseName.TextChanged
		UpdateContext()
	End Sub
	
	Private Sub txtScriptPath_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtScriptPath.TextChanged
		UpdateContext()
	End Sub
	
	''' <summary>
	''' Lists the databases on the typed server and copies the chosen name into the database box.
	''' For job types other than E_JOB_CLIENT, Connected stays False and only the error is shown.
	''' </summary>
	Private Sub cmdDatabaseName_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDatabaseName.Click
		Dim Retour() As Object
		Dim SQLServer As New GBasic.GSQLServer
        Dim DatabaseNames As GBString
		Dim Connected As Boolean
		Dim Title As String
		Dim MessageText As String
        DatabaseNames = Nothing

		Cursor = Cursors.WaitCursor
		
        Select Case Me.JobType
            Case GBasic.GDeclaration.EDBJob.E_JOB_CLIENT
                Connected = SQLServer.Connect(cmbDBSQLServerName.Text, GB.UserName, GB.Password)
        End Select
		
		If Connected Then
			Title = GGlobal.MMessage.FindMessage(12, 3)
			MessageText = GGlobal.MMessage.FindMessage(12, 4)
			MessageText = GB.ReplaceAllSubString(MessageText, "%server", (cmbDBSQLServerName.Text)) & " :"
			
			' Single selection, so only the first returned item is used. An empty result leaves
			' the database box unchanged.
			Retour = GU.AskItems(SQLServer.GetDatabaseNames, Nothing, Title, MessageText, System.Windows.Forms.SelectionMode.One, False, True, Me.Icon)
			If Retour.Length > 0 Then
				txtDatabaseName.Text = Retour(0).ToString
			End If
			SQLServer.Disconnect()
			
		End If
		
		Cursor = Cursors.Default
		
		If Not Connected Then
			GUI.GErrorMessage.Display(GB.Error, True, "")
		End If
		
	End Sub
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		Me.Close()
	End Sub
	
	Private Sub cmdScriptPath_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdScriptPath.Click
		Dim CMD As New System.Windows.Forms.OpenFileDialog
		
		With CMD
			.InitialDirectory = GBasic.GSQLServer.GetScriptPath("")
			.Filter = "Script (*.jpa)|*.jpa"
			.ShowReadOnly = False
			.CheckFileExists = True
			.CheckPathExists = True
			If .ShowDialog = System.Windows.Forms.DialogResult.OK Then
				txtScriptPath.Text = .FileName
			Else
				' Cancelling the file dialog keeps the previous path and skips UpdateContext.
				CMD = Nothing
				Exit Sub
			End If
		End With
		
		CMD = Nothing
		UpdateContext()
	End Sub
	
	Private Sub cmdCreate_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCreate.Click
        Dim SQLServer As New GBasic.GSQLServer
		Dim Result As Boolean
		
		' Result starts True, so a Mode that matches neither case closes the dialog as a success.
		Result = True
		
		Me.Refresh()
		Me.Cursor = Cursors.WaitCursor
		
		LogFile.LogSection("SQL database creation: Start")
		
		Select Case Mode
			Case GDeclaration.EDBCreateMode.EDBCCreate
				Result = CreateDB
			Case GDeclaration.EDBCreateMode.EDBCAskParam
                Select Case Me.JobType
                    Case GBasic.GDeclaration.EDBJob.E_JOB_CLIENT
                        Result = SQLServer.Connect(cmbDBSQLServerName.Text, GB.UserName, GB.Password)
                End Select

                LogFile.LogStatus(GBasicCS.TraceLevel.NL_LEVEL_INFO, String.Format("Connect to server [{0}]", cmbDBSQLServerName.Text), Result)
				' In ask-param mode, a missing database becomes error 12/2 with the database name,
				' which the Display call below shows.
				If Result Then
					Result = SQLServer.IsExistDatabase(txtDatabaseName.Text)
					SQLServer.Disconnect()
					If Not Result Then
                        GB.Error.Init(GGlobal.MMessage, 12, 2, GBasic.GDeclaration.EErrorLevel.ERRORLEVELSTOP, "", "", txtDatabaseName.Text, "", 0, "")
					End If
				End If
		End Select
		
		Me.Cursor = Cursors.Default
		
		LogFile.LogSection("SQL database creation: End")
		
		If Result = False Then
			GUI.GErrorMessage.Display(GB.Error, True, "")
			Exit Sub
		End If
		
		' Only this path clears Canceled. On failure the method returns earlier and the dialog
		' stays open.
		Canceled.Value = False
		Close()
		
		' The confirmation appears after Close and uses the form title as its caption. It is shown
		' in create mode only.
		If Me.Mode = GDeclaration.EDBCreateMode.EDBCCreate Then
			MsgBox(GGlobal.MMessage.FindMessage(12, 1), MsgBoxStyle.Information, Text)
		End If
	End Sub
	
	''' <summary>
	''' Connects, then returns True without running the script if the database already exists.
	''' Otherwise it runs CreateDatabase with the script path. Disconnect is called even when the
	''' connection failed.
	''' </summary>
	Private Function CreateDB() As Boolean
		Dim Errors As GUI.GErrorMessage
		Dim SQLServer As New GBasic.GSQLServer
		Dim Result As Boolean
		
		Errors = New GUI.GErrorMessage
		
		LogFile.LogChapter("Create SQL database")
		
        Select Case Me.JobType
            Case GBasic.GDeclaration.EDBJob.E_JOB_CLIENT
                Result = SQLServer.Connect(cmbDBSQLServerName.Text, GB.UserName, GB.Password)
        End Select

        LogFile.LogStatus(GBasicCS.TraceLevel.NL_LEVEL_INFO, String.Format("Connect to server [{0}]", cmbDBSQLServerName.Text), Result)
		
		If Result AndAlso SQLServer.IsExistDatabase(txtDatabaseName.Text) Then
            MsgBox(GGlobal.MMessage.FindMessage(GBasic.EMessage_ID.EMessagesID.CMDBCreate, EfrmSQLServer.EmsgDatabaseExist), MsgBoxStyle.Information, Text)
			SQLServer.Disconnect()
			CreateDB = True
			Exit Function
		End If
		
		If Result Then
			Result = SQLServer.CreateDatabase((txtDatabaseName.Text), (txtScriptPath.Text))
            LogFile.LogStatus(GBasicCS.TraceLevel.NL_LEVEL_INFO, String.Format("Database creation finished [{0}]", txtDatabaseName.Text), Result)
		End If
		SQLServer.Disconnect()
		
		CreateDB = Result
	End Function
	
	''' <summary>
	''' Writes the final control texts back to the holders, then drops the references.
	''' </summary>
	Private Sub frmDBCreate_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Closed
        Me.SQLServerName.Value = (cmbDBSQLServerName.Text)
        Me.DatabaseName.Value = (txtDatabaseName.Text)
		
        Me.Canceled = Nothing
        Me.CompanyCode = Nothing
        Me.SQLServerName = Nothing
        Me.DatabaseName = Nothing
	End Sub
	
	''' <summary>
	''' The list is cleared first so a reload does not add duplicates. Each returned item is read
	''' into a String variable.
	''' </summary>
	Private Sub LoadcmbDBSQLServerName()
        Dim SQLServerNames As IList
        Dim serverItem As String

		cmbDBSQLServerName.Items.Clear()
        SQLServerNames = GBasic.GSQLServer.GetAvailableServerNames()
        For Each serverItem In SQLServerNames
            cmbDBSQLServerName.Items.Add(serverItem)
        Next
		
	End Sub
	
	''' <summary>
	''' Edit access to the database, path and browse controls follows AllowParam. Database browsing
	''' also needs a non-blank server name.
	''' </summary>
	Private Sub UpdateContext()
		Dim Result As Boolean
		
		GUI.GUIGlobal.GU.SetEnabled(Me.txtDatabaseName, AllowParam)
		GUI.GUIGlobal.GU.SetEnabled(Me.txtScriptPath, AllowParam)
		cmdScriptPath.Enabled = AllowParam
		cmdDatabaseName.Enabled = AllowParam And Trim(cmbDBSQLServerName.Text) <> ""
		
		Result = True
		' Plain And, not AndAlso, so IsFieldValid is called for every field even after an earlier
		' one fails.
		Result = Result And GU.IsFieldValid((Trim(cmbDBSQLServerName.Text) <> ""), Me.lblDBSQLServerName)
        Result = Result And GU.IsFieldValid((Trim(txtDatabaseName.Text) <> ""), Me.lblDatabaseName)
		' The script path is required only outside ask-param mode and when AllowParam is False.
		' For example, in create mode with AllowParam True, an empty path still allows Create.
		If Mode <> GDeclaration.EDBCreateMode.EDBCAskParam And Not AllowParam Then
			Result = Result And GU.IsFieldValid((Trim(txtScriptPath.Text) <> ""), Me.lblScriptPath)
		End If
		cmdCreate.Enabled = Result
	End Sub
	
	Private Sub frmDBCreate_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' The designed size becomes the minimum, so the form cannot be shrunk below its layout.
		Me.MinimumSize = Me.Size
	End Sub
End Class
