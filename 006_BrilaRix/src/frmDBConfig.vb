' A modal dialog that shows and changes where one component's database lives for a company: the
' Access file folder or SQL Server connection, the client photo folder and a backup folder. ShowMe
' stores the caller's context and finds the local cash desk, then opens the dialog. The Load
' handler fills the controls from the component's DSN through LoadData, and UpdateContext then
' sets which buttons show and are enabled from the driver type, the cash desk type and the
' cashier. Choosing SQL Server in the type combo runs ConvertToSQLServer. Moving the Access file
' or the photo folder goes through ChangeAccessLocation and ChangePhotoPath, which confirm with
' the user and move files before the new location is stored.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility

Friend Class frmDBConfig
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Company whose DSN LoadData fetches through Component.GetDSN; its Value also keys the SQL
    ''' database name.
    ''' </summary>
    Dim CompanyCode As New GBasic.GBString
    ''' <summary>
    ''' Supplies the DSN, script names, job type and SQL database name; its concrete type decides
    ''' which module ConvertToSQLServer reinitialises.
    ''' </summary>
    Dim Component As GBasic.IDatabaseConfigurator
    Dim ShowPotoPath As Boolean
    Dim AllowChangeAccessLocation As Boolean
    Dim CreateMode As GDeclaration.EDBCreateMode
    ''' <summary>
    ''' LoadData replaces this with Component.GetDSN's result each time, so it can become Nothing;
    ''' the Load handler checks for that before reading its Type.
    ''' </summary>
    Dim DSN As New GBasic.GDsn
    ''' <summary>
    ''' Written from txtBackupLocation on every text change, so the chosen backup folder ends up in
    ''' the object the caller passed in.
    ''' </summary>
    Dim BackupLocation As GBasic.GBString
    ''' <summary>
    ''' Stays False while the Load handler fills the controls, so selecting the type or setting the
    ''' location text doesn't start a conversion or derive a photo path.
    ''' </summary>
    Dim formLoaded As Boolean
    Dim DBTitle As String
    ''' <summary>
    ''' Set by LoadData for an Access DSN and by ChangeAccessLocation after a successful move.
    ''' </summary>
    Dim Access_Db_File As New GBasic.GBasicFile
    ''' <summary>
    ''' Filled by ShowMe; an admin desk type is needed to see delete and transfer, and to be asked
    ''' before files are moved.
    ''' </summary>
    Dim CashDesk As New GData.GCashDesk

    'Labels index
    Private Enum ELabel
        ECaption = 0
        ElblBackupLocation = ECaption + 1
        ElblDBLocation = ElblBackupLocation + 1
        EConfirmMoveAccessDatabase = ElblDBLocation + 1
        EMoveAccessDatabase = EConfirmMoveAccessDatabase + 1
        ElblDBType = EMoveAccessDatabase + 1
        ElblDBPhotoPath = ElblDBType + 1
        EcmdTransfert = ElblDBPhotoPath + 1
        EExploreAccessPath = EcmdTransfert + 1
        EExplorePhotoPath = EExploreAccessPath + 1
        EConfirmChangePhotoPath = EExplorePhotoPath + 1
        EConfirmChangeDBLocation = EConfirmChangePhotoPath + 1
        EChooseNoToOverwrite = EConfirmChangeDBLocation + 1
    End Enum

#Region "Form Processing"


#End Region

    ''' <summary>
    ''' Callers open the form through this method so that every field is set before Load fires;
    ''' ShowDialog blocks until the dialog closes.
    ''' </summary>
    Public Sub ShowMe(ByVal id As GData.GDeclaration.EDatabaseDescriptor, ByVal CompanyCode As GBasic.GBString, ByVal Component As GBasic.IDatabaseConfigurator, ByVal CreateMode As GDeclaration.EDBCreateMode, ByVal AllowChangeAccessLocation As Boolean, ByVal DBTitle As String, ByRef BackupLocation As GBasic.GBString)
        _id = id
        Me.CompanyCode = CompanyCode
        Me.Component = Component
        Me.DBTitle = DBTitle
        ShowPotoPath = Component.HasPhotoPath
        Me.BackupLocation = BackupLocation
        Me.AllowChangeAccessLocation = AllowChangeAccessLocation
        Me.CreateMode = CreateMode
        ' Must run before ShowDialog, because UpdateContext, called during Load, reads the cash
        ' desk type.
        GDataGDGlobal_definst.GD.FindMyLocalCashDesk(CompanyCode, CashDesk)
        Me.ShowDialog()
    End Sub
    Private Sub chkReCreateDatabase_Click()
        ' The handlers from here to cmbDBSQLServerName_Scroll only re-evaluate control state.
        UpdateContext()
    End Sub
    Private Sub chkReImportData_Click()
        UpdateContext()
    End Sub
    Private Sub cmbDBSQLServerName_Change()
        UpdateContext()
    End Sub
    Private Sub cmbDBSQLServerName_Click()
        UpdateContext()
    End Sub
    Private Sub cmbDBSQLServerName_Scroll()
        UpdateContext()
    End Sub
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        ' Closing applies whatever is in the photo path box. ChangePhotoPath does nothing when it
        ' matches the stored path, and on an admin desk it asks before moving the folder.
        If ShowPotoPath Then
            ChangePhotoPath(txtDBPhotoPath.Text)
        End If
        Me.Close()

    End Sub
    Private Sub cmdDBLocation_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDBLocation.Click
        Dim frm As New frmDBCreate
        Dim cancel As New GBasic.GBBoolean
        Dim OldPass As New GBasic.GBString
        Dim DBName As String
        Dim DBSQLServerName As New GBasic.GBString
        Dim ReturnValue As Boolean = True

        ' Access picks a new folder and moves the file; SQL Server reopens frmDBCreate in
        ' ask-parameters mode seeded with the current server and database.
        Select Case GetcmbDBType()
            Case GBasic.GDeclaration.EDBDriverType.EDBAccess
                DBName = GUI.GGUI.ShowFolders(GGlobal.MMessage.FindMessage(GGlobal.EMlocalForm.EMDB, ELabel.EExploreAccessPath))
                ' An empty folder result skips the move, leaving ReturnValue True so no error
                ' appears.
                If DBName <> "" Then
                    ReturnValue = ChangeAccessLocation(DBName)
                    UpdateContext()
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                End If
            Case GBasic.GDeclaration.EDBDriverType.EDBSQLServer
                ' OldPass starts as the component's SQL database name for the company and active
                ' season. frmDBCreate may change it and DBSQLServerName, and both are then written
                ' into the DSN.
                OldPass.Value = Component.SQLServerDBName(CompanyCode.Value, GBasicGBGlobal_definst.GB.ActiveSeasonCode)
                DBSQLServerName.Value = DSN.SQLServer
                Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                frm.ShowMe(CompanyCode, False, Component.ScriptName, OldPass, DBSQLServerName, GDeclaration.EDBCreateMode.EDBCAskParam, Component.JobType, cancel)
                frm.Dispose() ' disposed at once: left to the finalizer, an owned dialog lays out its owner there (Mono)
                Me.Cursor = System.Windows.Forms.Cursors.Default
                If cancel.Value = False Then
                    DSN.InitSQLServer(DSN.Name, DBSQLServerName.Value, OldPass.Value)
                    ReturnValue = DSN.Update(False)
                    ' LoadData rereads the DSN from the component so the location text shows the
                    ' new server and database.
                    LoadData()
                    UpdateContext()
                End If
        End Select
        ' ReturnValue only turns False on a failed move or DSN update, so cancelling either picker
        ' shows no error.
        If Not ReturnValue Then
            GUI.GErrorMessage.Display(GBasicGBGlobal_definst.GB.Error, True)
        End If
    End Sub
    Private Sub cmdDBPhotoPath_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDBPhotoPath.Click
        Dim sTempo As String
        Dim txt As String

        txt = txtDBPhotoPath.Text
        sTempo = GUI.GGUI.ShowFolders(GGlobal.MMessage.FindMessage(GGlobal.EMlocalForm.EMDB, ELabel.EExplorePhotoPath))
        If sTempo <> "" Then
            ChangePhotoPath(sTempo)
            UpdateContext()
        End If
    End Sub

    ''' <summary>
    ''' Returns the ItemData of the selected entry, which the Load handler set to 1 and 2 for the
    ''' two entries; returns 0 when the list is empty or nothing is selected.
    ''' </summary>
    Private Function GetcmbDBType() As GBasic.GDeclaration.EDBDriverType
        If cmbDBType.Items.Count > 0 And cmbDBType.SelectedIndex > -1 Then
            Return VB6.GetItemData(cmbDBType, cmbDBType.SelectedIndex)
        Else
            Return (0)
        End If
    End Function
    ''' <summary>
    ''' Selects the first entry whose ItemData equals Item. If none matches, the selection is left
    ''' unchanged; a changed selection raises SelectedIndexChanged.
    ''' </summary>
    Private Sub SelectDBType(ByRef Item As Short)
        Dim i As Integer

        For i = 0 To cmbDBType.Items.Count - 1
            If VB6.GetItemData(cmbDBType, i) = Item Then
                cmbDBType.SelectedIndex = i
                Exit For
            End If
        Next i

    End Sub
    ''' <summary>
    ''' Deleting a SQL database needs a Yes to the confirmation plus the logged-in user's password
    ''' typed again. It connects with those same credentials.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
        Dim db As GBasic.GSQLServer
        Dim RetOp As Boolean
        Dim pass As GUI.GPassword

        pass = New GUI.GPassword
        db = New GBasic.GSQLServer
        RetOp = True

        Select Case GUI.GMessageBox.Display() 'EMDConfirmDeleteDB
            Case MsgBoxResult.Yes
                pass.Login = GBasicGBGlobal_definst.GB.UserName

                pass.AskWithLogin()
                ' Cancelling or a wrong password leaves RetOp True, so nothing is deleted and no
                ' error message is shown.
                If Not pass.canceled And pass.Password = GBasicGBGlobal_definst.GB.Password Then
                    LogFile.LogSection("SQL database deletion: Start")
                    RetOp = db.Connect(DSN.SQLServer, GBasicGBGlobal_definst.GB.UserName, GBasicGBGlobal_definst.GB.Password)
                    LogFile.LogStatus(GBasicCS.TraceLevel.LInfo, String.Format("Connect to server [{0}]", DSN.SQLServer), RetOp)
                    If RetOp Then
                        ' The application's connections are closed around the delete and reopened
                        ' afterwards whether or not it succeeded.
                        BrilaRixGlobal_definst.GADM.DisconnectAll()
                        RetOp = db.DeleteDatabase(DSN.SQLDatabase)
                        BrilaRixGlobal_definst.GADM.ConnectAll()
                        LogFile.LogStatus(GBasicCS.TraceLevel.LInfo, String.Format("Delete SQL database [{0}] on server [{1}]", DSN.SQLDatabase, DSN.SQLServer), RetOp)
                        If RetOp Then
                            MsgBox(GGlobal.MMessage.FindMessage(GGlobal.EMlocalForm.EMTransfer, GGlobal.ETransferFileMessage.EDeletionDone), MsgBoxStyle.Information, Me.Text)
                        End If
                    End If
                    LogFile.LogSection("SQL database deletion: End")
                End If
                ' Reached for a failed connect or delete; GB.Error is expected to describe the
                ' failure.
                If Not RetOp Then 'Default error message
                    GUI.GErrorMessage.Display(GBasicGBGlobal_definst.GB.Error, True)
                End If
            Case MsgBoxResult.No
        End Select
    End Sub
    ''' <summary>
    ''' The transfer copies data into the SQL database named from the component, company and active
    ''' season on the DSN's server.
    ''' </summary>
    Private Sub cmdTransfert_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdTransfert.Click
        Dim frm As New frmDBTransfert

        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

        ' Access_Db_File keeps the path loaded while the DSN was Access (or the file's new path
        ' after a move); LoadData does not clear it for SQL Server, and that path is the transfer
        ' source.
        frm.ShowMe(False, Component.DataTransfertScriptName, DSN.SQLServer, _
                Component.SQLServerDBName(CompanyCode.Value, GBasicGBGlobal_definst.GB.ActiveSeasonCode), _
                Access_Db_File.Path)
        frm.Dispose() ' disposed at once: left to the finalizer, an owned dialog lays out its owner there (Mono)

        Me.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    Private Sub frmDBConfig_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ' Maps combo position 0 to driver type 1 and position 1 to 2. This must run before
        ' LoadData, since SelectDBType and GetcmbDBType read these values.
        Call VB6.SetItemData(cmbDBType, 0, 1)
        Call VB6.SetItemData(cmbDBType, 1, 2)
        txtDBLocation.Text = ""
        txtDBPhotoPath.Text = ""

        formLoaded = False

        LoadData()

        fraDBPotoPath.BackColor = System.Drawing.SystemColors.Control
        fraDBName.BackColor = System.Drawing.SystemColors.Control
        fraBackupLocation.BackColor = System.Drawing.SystemColors.Control
        Panel2.BackColor = System.Drawing.SystemColors.Control
        fraDBPotoPath.Visible = ShowPotoPath
        ' And binds tighter than AndAlso, so a Nothing DSN short-circuits before its Type is read.
        ' The frame shows only for a SQL Server DSN of a user-job component.
        fraBackupLocation.Visible = Not DSN Is Nothing AndAlso DSN.Type = GBasic.GDeclaration.EDBDriverType.EDBSQLServer And Component.JobType = GBasic.GDeclaration.EDBJob.EDBJUser

        LoadMessage()

        UpdateContext()
        ' Set only after the initial UpdateContext, so later events see a fully loaded form.
        formLoaded = True

        ' For these four descriptors, a site profile on the current cash desk locks the type,
        ' location and photo controls. This runs after UpdateContext so the initial enable pass
        ' doesn't undo it.
        Select Case _id
            Case GData.GDeclaration.EDatabaseDescriptor.EDADatabase, _
                GData.GDeclaration.EDatabaseDescriptor.EDBPrintGlob, _
                  GData.GDeclaration.EDatabaseDescriptor.EDIBuyer, _
                 GData.GDeclaration.EDatabaseDescriptor.EDIGlobal
                If GData.GSiteProfile.FindProfileOfCurrentCashDesk IsNot Nothing Then
                    cmbDBType.Enabled = False
                    cmdDBLocation.Enabled = False
                    cmdDBPhotoPath.Enabled = False
                    txtDBPhotoPath.Enabled = False
                    txtDBLocation.Enabled = False
                End If
        End Select

    End Sub
    ''' <summary>
    ''' Fills the controls from the component's DSN. If GetDSN returns Nothing, it exits and leaves
    ''' the controls and labels as they were.
    ''' </summary>
    Private Sub LoadData()

        DSN = Component.GetDSN(CompanyCode.Value)

        If DSN Is Nothing Then Exit Sub

        Select Case DSN.Type
            Case GBasic.GDeclaration.EDBDriverType.EDBAccess
                SelectDBType(GBasic.GDeclaration.EDBDriverType.EDBAccess)
                ' Access keeps the combo enabled so the user can switch to SQL Server; SQL Server
                ' disables it, so there is no switching back.
                GUIGUIGlobal_definst.GU.SetEnabled(cmbDBType, True)
                Access_Db_File.Path = DSN.AccessDBQ
                txtDBLocation.Text = GBasicGBGlobal_definst.GB.ConcatDirectoryFile(Access_Db_File.GetDirPath, Access_Db_File.GetName)
                txtDBPhotoPath.Text = GGCLientGGCGlobal_definst.GGC.GClientPhotoPath
                lblDBPhotoPath.Enabled = False
                txtDBPhotoPath.Enabled = False
                cmdDBPhotoPath.Enabled = False
            Case GBasic.GDeclaration.EDBDriverType.EDBSQLServer
                Call SelectDBType(GBasic.GDeclaration.EDBDriverType.EDBSQLServer)
                GUIGUIGlobal_definst.GU.SetEnabled(cmbDBType, False)
                txtDBPhotoPath.Text = GGCLientGGCGlobal_definst.GGC.GClientPhotoPath
                ' The server and database are shown with five spaces between them, e.g. server
                ' SRV01 and database Sales give "SRV01     (Sales)".
                txtDBLocation.Text = DSN.SQLServer & Space(5) & "(" & DSN.SQLDatabase & ")"
        End Select
        txtBackupLocation.Text = BackupLocation.Value

        ' GetDSN is called a second time here just for the DSN's name.
        lblDSNName.Text = Component.GetDSN(CompanyCode.Value).Name
    End Sub
    Private Sub LoadMessage()

        cmdCancel.Text = GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EGUICancel)
        cmdDelete.Text = GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EGUIDeleteButtonText)

        ' Caption is the localized title followed by " - " and the DBTitle passed to ShowMe.
        Me.Text = GGlobal.MMessage.FindMessage(GGlobal.EMlocalForm.EMDB, ELabel.ECaption) & " - " & DBTitle
        lblDSN.Text = "DSN :"
        lblDBPhotoPath.Text = GGlobal.MMessage.FindMessage(GGlobal.EMlocalForm.EMDB, ELabel.ElblDBPhotoPath)
        lblDBLocation.Text = GGlobal.MMessage.FindMessage(GGlobal.EMlocalForm.EMDB, ELabel.ElblDBLocation)
        lblDBType.Text = GGlobal.MMessage.FindMessage(GGlobal.EMlocalForm.EMDB, ELabel.ElblDBType)
        cmdTransfert.Text = GGlobal.MMessage.FindMessage(GGlobal.EMlocalForm.EMDB, ELabel.EcmdTransfert)

        lblBackupLocation.Text = GGlobal.MMessage.FindMessage(GGlobal.EMlocalForm.EMDB, ELabel.ElblBackupLocation)
    End Sub
    Dim _id As GData.GDeclaration.EDatabaseDescriptor
    ''' <summary>
    ''' Recomputes control state. Delete needs an admin desk, an admin cashier and SQL Server.
    ''' Transfer shows for an admin desk with a user-job component and is enabled only for SQL
    ''' Server. The photo path controls work only for SQL Server. The location is editable with SQL
    ''' Server or when the caller allowed changing the Access location.
    ''' </summary>
    Private Sub UpdateContext()
        cmdDelete.Visible = CashDesk.TypeCodeIs(GData.GDeclaration.ECashDeskType.EAdmin) And GGlobal.GADMI.Cashier.IsAdmin() And GetcmbDBType() = GBasic.GDeclaration.EDBDriverType.EDBSQLServer
        cmdTransfert.Visible = CashDesk.TypeCodeIs(GData.GDeclaration.ECashDeskType.EAdmin) And Not Component Is Nothing AndAlso Component.JobType = GBasic.GDeclaration.EDBJob.EDBJUser
        GUIGUIGlobal_definst.GU.SetEnabled(txtDBPhotoPath, GetcmbDBType() = GBasic.GDeclaration.EDBDriverType.EDBSQLServer)
        cmdDBPhotoPath.Enabled = GetcmbDBType() = GBasic.GDeclaration.EDBDriverType.EDBSQLServer
        cmdTransfert.Enabled = GetcmbDBType() = GBasic.GDeclaration.EDBDriverType.EDBSQLServer
        GUIGUIGlobal_definst.GU.SetEnabled(txtDBLocation, AllowChangeAccessLocation Or GetcmbDBType() = GBasic.GDeclaration.EDBDriverType.EDBSQLServer)
        cmdDBLocation.Enabled = AllowChangeAccessLocation Or GetcmbDBType() = GBasic.GDeclaration.EDBDriverType.EDBSQLServer
    End Sub
    Private Sub cmbDBType_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbDBType.SelectedIndexChanged


        ' Selecting Access does nothing extra. Selecting SQL Server locks the combo at once and,
        ' after load, starts the conversion; Refresh repaints the form before frmDBCreate opens.
        Select Case GetcmbDBType()
            Case GBasic.GDeclaration.EDBDriverType.EDBAccess
            Case GBasic.GDeclaration.EDBDriverType.EDBSQLServer
                GUIGUIGlobal_definst.GU.SetEnabled(cmbDBType, False)
                If formLoaded Then
                    Me.Refresh()
                    ConvertToSQLServer()
                End If
        End Select


        UpdateContext()
    End Sub
    ''' <summary>
    ''' Replaces an Access DSN with a SQL Server one under the same DSN name. It is called only from
    ''' the type combo once the form is loaded.
    ''' </summary>
    Private Sub ConvertToSQLServer()
        Dim cancel As New GBasic.GBBoolean
        Dim DBSQLServerName As New GBasic.GBString
        Dim OldPass As New GBasic.GBString
        Dim frm As New frmDBCreate

        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

        DBSQLServerName.Value = ""
        OldPass.Value = Component.SQLServerDBName(CompanyCode.Value, GBasicGBGlobal_definst.GB.ActiveSeasonCode)

        ' Unlike the location button, this passes the caller's CreateMode, so the create dialog
        ' may build the database rather than only ask for parameters.
        frm.ShowMe(CompanyCode, False, Component.ScriptName, OldPass, DBSQLServerName, CreateMode, Component.JobType, cancel)
        frm.Dispose() ' disposed at once: left to the finalizer, an owned dialog lays out its owner there (Mono)
        Me.Refresh()

        If Not cancel.Value Then
            ' The old DSN entry is deleted before the SQL Server settings are added under the same
            ' name.
            DSN.Delete()
            DSN.InitSQLServer(DSN.Name, DBSQLServerName.Value, OldPass.Value)
            DSN.AddNew()
            ' Only GGAccount and GGInvoicing components get the driver type written to their
            ' config and are reinitialised; other components only have their DSN changed.
            If TypeOf Component Is GAccount.GGAccount Then
                GAccountGAGlobal_definst.GA.WriteDriverTypeInConfig(GBasic.GDeclaration.EDBDriverType.EDBSQLServer, DBSQLServerName.Value)
                GAccountGAGlobal_definst.GA.Init(CompanyCode)
            ElseIf TypeOf Component Is GInvoicing.GGInvoicing Then
                GInvoicingGIGlobal_definst.GI.WriteDriverTypeInConfig(GBasic.GDeclaration.EDBDriverType.EDBSQLServer, DBSQLServerName.Value)
                GInvoicingGIGlobal_definst.GI.Init(CompanyCode)
            End If
        End If
        ' Also runs after a cancel. The DSN is then still Access, so LoadData reselects Access and
        ' re-enables the combo, undoing the user's switch.
        LoadData()
        Me.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    ''' <summary>
    ''' While an Access file is selected after load, derives the client photo folder from the file's
    ''' folder. A trailing "\db" or "\db\" (any case) is dropped, or else a lone trailing backslash.
    ''' For example, C:\App\DB gives C:\App\Photo\Client, and D:\Data\ gives D:\Data\Photo\Client.
    ''' </summary>
    Private Sub txtDBLocation_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtDBLocation.TextChanged
        Dim fileDB As New GBasic.GBasicFile
        Dim dbPhotoPath As String

        If GetcmbDBType() = GBasic.GDeclaration.EDBDriverType.EDBAccess And _
            txtDBLocation.Text <> "" And formLoaded Then

            fileDB.Path = txtDBLocation.Text
            dbPhotoPath = fileDB.GetDirPath

            If LCase(Microsoft.VisualBasic.Right(dbPhotoPath, 3)) = "\db" Then
                dbPhotoPath = Microsoft.VisualBasic.Left(dbPhotoPath, Len(dbPhotoPath) - 3)
            ElseIf LCase(Microsoft.VisualBasic.Right(dbPhotoPath, 4)) = "\db\" Then
                dbPhotoPath = Microsoft.VisualBasic.Left(dbPhotoPath, Len(dbPhotoPath) - 4)
            ElseIf Microsoft.VisualBasic.Right(dbPhotoPath, 1) = "\" Then
                dbPhotoPath = Microsoft.VisualBasic.Left(dbPhotoPath, Len(dbPhotoPath) - 1)
            End If
            ' An empty folder gives an empty photo path instead of a bare "\Photo\Client".
            txtDBPhotoPath.Text = IIf(dbPhotoPath = "", "", dbPhotoPath & "\Photo\Client").ToString
            ' The derived path is stored directly, with no confirmation and no files moved, unlike
            ' ChangePhotoPath.
            GGCLientGGCGlobal_definst.GGC.GClientPhotoPath = txtDBPhotoPath.Text
            UpdateContext()
        End If
    End Sub
    Private Sub txtDBPhotoPath_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtDBPhotoPath.TextChanged
        UpdateContext()
    End Sub
    Private Sub txtDBSQLPassword_Change()
        UpdateContext()
    End Sub
    Private Sub txtDBSQLUser_Change()
        UpdateContext()
    End Sub
    Private Sub txtReSQLDataBaseName_Change()
        UpdateContext()
    End Sub

    ''' <summary>
    ''' Does nothing when newpath equals the stored photo path. On an admin desk it asks, then moves
    ''' the current folder to newpath, and stores the path only if the move succeeded. On other
    ''' desks it stores the path without moving anything.
    ''' </summary>
    Private Sub ChangePhotoPath(ByRef newpath As String)
        Dim file As New GBasic.GFiles
        Dim ret As Boolean
        Dim answer As MsgBoxResult
        Dim LabelText As String


        If GGCLientGGCGlobal_definst.GGC.GClientPhotoPath = newpath Then Exit Sub

        If CashDesk.TypeCodeIs(GData.GDeclaration.ECashDeskType.EAdmin) Then
            answer = MsgBox(GGlobal.MMessage.FindMessage(GGlobal.EMlocalForm.EMDB, ELabel.EConfirmChangePhotoPath), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, GUIGUIGlobal_definst.GU.Translator.GetCleanMessage(lblDBPhotoPath.Text))
            If answer <> VB.MsgBoxResult.Yes Then Exit Sub

            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            LabelText = GGCLientGGCGlobal_definst.GGC.GClientPhotoPath

            ret = file.Move(LabelText, newpath)
            Me.Cursor = System.Windows.Forms.Cursors.Default

        Else
            ret = True
        End If

        If ret Then
            txtDBPhotoPath.Text = newpath
            GGCLientGGCGlobal_definst.GGC.GClientPhotoPath = newpath
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the folder is unchanged or the user backs out, and False only when
    ''' creating the folder, moving or copying the file, deleting the original or updating the DSN
    ''' fails.
    ''' </summary>
    Private Function ChangeAccessLocation(ByRef newpath As String) As Boolean
        Dim newAccess As GBasic.GBasicFile
        Dim OldAccess As GBasic.GBasicFile
        Dim fichier As New GBasic.GFiles
        Dim oldPath As String
        Dim oldFileName As String
        Dim AccessMoved As Boolean
        Dim MessageText As String
        Dim answer As MsgBoxResult
        Dim KeepOldFileInAccessDB As Boolean
        Dim ret As Boolean


        KeepOldFileInAccessDB = True
        ret = True
        newAccess = New GBasic.GBasicFile
        OldAccess = New GBasic.GBasicFile

        OldAccess.Path = DSN.AccessDBQ
        oldPath = OldAccess.GetDirPath
        oldFileName = OldAccess.GetName
        newAccess.Path = GBasicGBGlobal_definst.GB.ConcatDirectoryFile(newpath, oldFileName)

        ' Both folders go through ConcatDirectoryFile and compare case-insensitively, so a path
        ' differing only in letter case counts as the same folder.
        If StrComp(GBasicGBGlobal_definst.GB.ConcatDirectoryFile(newpath), GBasicGBGlobal_definst.GB.ConcatDirectoryFile(oldPath), CompareMethod.Text) = 0 Then
            ChangeAccessLocation = True
        Else

            ' Connections are closed before the file is touched, and every exit path after this
            ' reconnects.
            BrilaRixGlobal_definst.GADM.DisconnectAll()

            ' A non-admin desk skips every confirmation and file step; ret stays True, so only the
            ' DSN is repointed to the new folder.
            If CashDesk.TypeCodeIs(GData.GDeclaration.ECashDeskType.EAdmin) Then
                ' A file with the same name already exists in the target folder. Yes skips the
                ' move, so the DSN points at that existing file. No renames the existing file with
                ' a timestamped .SAV suffix, then moves the old file in. Cancel aborts.
                If newAccess.IsAccessible Then
                    MessageText = GGlobal.MMessage.FindMessage(GGlobal.EMlocalForm.EMDB, ELabel.EMoveAccessDatabase)
                    MessageText = GBasicGBGlobal_definst.GB.ReplaceAllSubString(MessageText, "'%f'.", "'%f'." & vbCrLf)
                    MessageText = GBasicGBGlobal_definst.GB.ReplaceAllSubString(MessageText, "%f", oldFileName)
                    MessageText = MessageText & vbCrLf & vbCrLf & GGlobal.MMessage.FindMessage(GGlobal.EMlocalForm.EMDB, ELabel.EChooseNoToOverwrite)
                    Select Case GUI.GMessageBox.QuestionWithCancel(MessageText, GGlobal.MMessage.FindMessage(GGlobal.EMlocalForm.EMDB, ELabel.EConfirmMoveAccessDatabase))
                        Case MsgBoxResult.Yes
                            KeepOldFileInAccessDB = False
                        Case MsgBoxResult.No
                            KeepOldFileInAccessDB = True
                            AccessMoved = newAccess.Rename(oldFileName & "." & VB6.Format(VB.Now, "yyyyMMddhhmm") & ".SAV")
                        Case MsgBoxResult.Cancel
                            ChangeAccessLocation = True
                            BrilaRixGlobal_definst.GADM.ConnectAll()
                            Exit Function
                    End Select

                End If

                If KeepOldFileInAccessDB Then


                    MessageText = GGlobal.MMessage.FindMessage(GGlobal.EMlocalForm.EMDB, ELabel.EConfirmChangeDBLocation)
                    answer = MsgBox(MessageText, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, GGlobal.MMessage.FindMessage(GGlobal.EMlocalForm.EMDB, ELabel.EConfirmMoveAccessDatabase))
                    If answer <> MsgBoxResult.Yes Then
                        ChangeAccessLocation = True
                        BrilaRixGlobal_definst.GADM.ConnectAll()
                        Exit Function
                    End If

                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                    Me.Refresh()
                    ret = GBasicGBGlobal_definst.GB.MakeDirectory(newpath)

                    If ret Then

                        ' A plain move is tried first. If it fails, the file is copied with
                        ' overwrite and the original deleted, and a failed delete still reports
                        ' failure even though the copy exists.
                        AccessMoved = OldAccess.Move(newAccess.Path)
                        ret = AccessMoved

                        If Not ret Then
                            ret = OldAccess.Copy(newAccess.Path, True)
                            If ret Then
                                ret = OldAccess.Delete()
                            End If
                        End If
                    End If

                    Me.Cursor = System.Windows.Forms.Cursors.Default
                End If

            End If

            If ret Then
                ' The DSN is updated only after the file step succeeded and before reconnecting,
                ' so the new connections use the new path.
                DSN.InitAccess(DSN.Name, newAccess.Path)
                ret = DSN.Update
            End If

            BrilaRixGlobal_definst.GADM.ConnectAll()

            If ret Then
                ' Setting the location text raises txtDBLocation_TextChanged, which derives and
                ' stores a new photo path from the new folder.
                txtDBLocation.Text = newAccess.Path
                Access_Db_File.Path = newAccess.Path
            End If
            ChangeAccessLocation = ret
        End If
    End Function
    Private Sub chkIsSaved_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        UpdateContext()
    End Sub
    ''' <summary>
    ''' Picks a backup folder; setting the text box raises txtBackupLocation_TextChanged, which
    ''' copies it into BackupLocation.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBackupLocation.Click
        Dim sTempo As String
        Dim txt As String

        txt = BackupLocation.Value
        sTempo = GUI.GGUI.ShowFolders(GGlobal.MMessage.FindMessage(GGlobal.EMlocalForm.EMDB, ELabel.EExplorePhotoPath))
        If sTempo <> "" Then
            txtBackupLocation.Text = sTempo
            UpdateContext()
        End If
    End Sub
    Private Sub txtBackupLocation_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBackupLocation.TextChanged

        ' Keeps BackupLocation in step with the text box for typed edits, the picker and
        ' LoadData's initial fill.
        BackupLocation.Value = txtBackupLocation.Text
    End Sub
End Class
