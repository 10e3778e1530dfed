' Runs a dialog that copies table data from an Access .mdb file into a SQL Server database, one
' table at a time, following the table list in the COPY_DATA section of a .G7 script. ShowMe fills
' and locks the parameter fields and opens the dialog modally, and every field edit re-runs
' UpdateContext, which enables the transfer button only when all four parameters are non-empty.
' The transfer button calls TransfertDataWithScript. It checks the script and the database,
' registers a temporary "_TMP" DSN held in TmpDSN, can empty the target tables first, and then
' calls CopyDataBetweenTables for each listed table. That method reads rows through DAO and writes
' them as literal INSERT statements. Each step runs only if the one before it succeeded, failures
' are recorded in the shared GB.Error object and the tool's trace log, and the temporary DSN is
' removed when the form closes.
Imports DAO

Friend Class frmDBTransfert
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Message numbers inside the EGMFrmDBTransfert message group. LoadMessage and the Error.Init
    ''' calls pass them to FindMessage, so each value must match an entry in that group.
    ''' </summary>
    Private Enum EfrmDBTransfert
        ETitle = 0
        ECopyDataBetweenTablesFailed = 1
        ECopyDataNotSameNumberOfFields = 2
        ECopyDataTableNotEmpty = 3
        ECopyDataNotValidTableName = 4
        ElblDatabaseName = 5
        ElblScriptPath = 6
        ElblDBSQLServerName = 7
        ElblDBAccessPath = 8
        EcmdShowLog = 9
        EChkDelete = 10
    End Enum
    ''' <summary>
    ''' Copied from ShowMe. When False, the database name, script path and server fields are
    ''' read-only, and the Access path stays editable only if it arrived empty.
    ''' </summary>
    Private AllowParam As Boolean
    ''' <summary>
    ''' Temporary ODBC entry named "_TMP" that points at the chosen server and database.
    ''' TransfertDataWithScript registers it and opens the destination through it, and
    ''' frmDBTransfert_Closed deletes it.
    ''' </summary>
    Private TmpDSN As New GBasic.GDsn
    ''' <summary>
    ''' Entry point: labels and the server list are loaded before the fields are filled, so the
    ''' typed server name survives the combo being cleared. The dialog is modal, so this call
    ''' returns only after the form closes.
    ''' </summary>
    Public Sub ShowMe(ByRef pAllowParam As Boolean, ByRef ScriptName As String, ByRef SQLServerName As String, ByRef DatabaseName As String, ByRef DBAccessPath As String)
        ' Localize all Labels.
        LoadMessage()

        ' Load all Combo.
        LoadcmbDBSQLServerName()

        ' Save params.
        AllowParam = pAllowParam
        ' IIf evaluates both branches, so GetScriptPath runs even for an empty name; only its
        ' result is discarded. A non-empty ScriptName is turned into a full script path.
        txtScriptPath.Text = IIf(ScriptName = "", "", GBasic.GSQLServer.GetScriptPath(ScriptName))
        txtDBAccessPath.Text = DBAccessPath
        txtDatabaseName.Text = DatabaseName
        cmbDBSQLServerName.Text = SQLServerName

        ' Set parameters state.
        UpgradeSupport.GUIGUIGlobal_definst.GU.SetEnabled((Me.txtDBAccessPath), (AllowParam Or Trim(txtDBAccessPath.Text) = ""))
        UpgradeSupport.GUIGUIGlobal_definst.GU.SetEnabled((Me.txtDatabaseName), (AllowParam))
        UpgradeSupport.GUIGUIGlobal_definst.GU.SetEnabled((Me.txtScriptPath), (AllowParam))

        cmdDBAccessPath.Enabled = (AllowParam Or Trim(txtDBAccessPath.Text) = "")
        cmdScriptPath.Enabled = (AllowParam)
        cmbDBSQLServerName.Enabled = (AllowParam)

        ' Sets the initial state of the Show Log, Database and Transfer buttons before the form is
        ' shown. Setting the Text properties above also fires the TextChanged handlers.
        UpdateContext()

        ' Load Context
        ShowDialog()
    End Sub

    ' Set form caption, labels.
    Private Sub LoadMessage()
        ' Clears the progress labels and the frame caption so no designer text shows before a
        ' transfer starts.
        lblTable.Text = ""
        lblStep.Text = ""
        fraParam.Text = ""
        ' Localize form.
        Text = GGlobal.MMessage.FindMessage(GGlobal.EDBMessages.EGMFrmDBTransfert, EfrmDBTransfert.ETitle)
        fraProgress.Text = UpgradeSupport.GUIGUIGlobal_definst.GU.Translator.GetCleanMessage(UpgradeSupport.GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EProgress))
        lblScriptPath.Text = GGlobal.MMessage.FindMessage(GGlobal.EDBMessages.EGMFrmDBTransfert, EfrmDBTransfert.ElblScriptPath)
        lblDBAccessPath.Text = GGlobal.MMessage.FindMessage(GGlobal.EDBMessages.EGMFrmDBTransfert, EfrmDBTransfert.ElblDBAccessPath)
        lblDBSQLServerName.Text = GGlobal.MMessage.FindMessage(GGlobal.EDBMessages.EGMFrmDBTransfert, EfrmDBTransfert.ElblDBSQLServerName)
        lblDatabaseName.Text = GGlobal.MMessage.FindMessage(GGlobal.EDBMessages.EGMFrmDBTransfert, EfrmDBTransfert.ElblDatabaseName)
        cmdCancel.Text = UpgradeSupport.GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.ECancel)
        cmdTransfert.Text = UpgradeSupport.GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.ETransfert)
        cmdShowLog.Text = GGlobal.MMessage.FindMessage(GGlobal.EDBMessages.EGMFrmDBTransfert, EfrmDBTransfert.EcmdShowLog)
        chkDelete.Text = GGlobal.MMessage.FindMessage(GGlobal.EDBMessages.EGMFrmDBTransfert, EfrmDBTransfert.EChkDelete)
    End Sub
    ''' <summary>
    ''' Only closes the form; frmDBTransfert_Closed then removes the temporary DSN.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Close()
    End Sub
    ''' <summary>
    ''' Lets the user pick the destination database from those on the selected server, using the
    ''' shared GB user name and password.
    ''' </summary>
    Private Sub cmdDatabaseName_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDatabaseName.Click
        Dim MSQLServer As New GBasic.GSQLServer
        Dim list As GBasic.GBString = Nothing
        Dim Title As String
        Dim Message As String
        Dim Res As Boolean

        Me.Cursor = Cursors.WaitCursor

        ' If the connection fails, GB.Error holds the reason, which is displayed after the cursor
        ' is restored.
        Res = MSQLServer.Connect(cmbDBSQLServerName.Text, UpgradeSupport.GBasicGBGlobal_definst.GB.UserName, UpgradeSupport.GBasicGBGlobal_definst.GB.Password)
        If Res Then
            Title = GGlobal.MMessage.FindMessage(GGlobal.EDBMessages.EGMApplicationMessages, 3)
            Message = GGlobal.MMessage.FindMessage(GGlobal.EDBMessages.EGMApplicationMessages, 4)
            ' The "%server" placeholder in the prompt is replaced with the server name, and " :"
            ' is appended.
            Message = UpgradeSupport.GBasicGBGlobal_definst.GB.ReplaceAllSubString(Message, "%server", (cmbDBSQLServerName.Text)) & " :"

            ' Single-selection list. An empty result (for example on cancel) leaves the database
            ' name as it was.
            Dim vResult As Object() = UpgradeSupport.GUIGUIGlobal_definst.GU.AskItems(MSQLServer.GetDatabaseNames(), Nothing, Title, Message, SelectionMode.One, False, True, Icon)
            If vResult.Length > 0 Then txtDatabaseName.Text = vResult(0).ToString()
            MSQLServer.Disconnect()
        End If
        Me.Cursor = Cursors.Default

        If Res = False Then GUI.GErrorMessage.Display(UpgradeSupport.GBasicGBGlobal_definst.GB.Error, True, "")
    End Sub
    ''' <summary>
    ''' Lets the user browse for the source .mdb file, starting in the application's DB folder.
    ''' Cancelling returns before the field or the button state is touched.
    ''' </summary>
    Private Sub cmdDBAccessPath_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDBAccessPath.Click
        Dim CommonDialog1Open As New OpenFileDialog()

        With CommonDialog1Open
            .InitialDirectory = UpgradeSupport.GBasicGBGlobal_definst.GB.GPath + "\DB"
            .Filter = "Microsoft Access (*.mdb)|*.mdb"
            .ShowReadOnly = False
            .CheckFileExists = True
            .CheckPathExists = True
            If .ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Sub

            txtDBAccessPath.Text = .FileName
        End With

        UpdateContext()
    End Sub
    ''' <summary>
    ''' Lets the user browse for a .G7 script, starting in the default script folder given by
    ''' GetScriptPath("").
    ''' </summary>
    Private Sub cmdScriptPath_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdScriptPath.Click
        Dim cdlOpen As New OpenFileDialog()

        With cdlOpen
            .InitialDirectory = GBasic.GSQLServer.GetScriptPath("")
            .Filter = "Script (*.G7)|*.G7"
            .ShowReadOnly = False
            .CheckFileExists = True
            .CheckPathExists = True
            If .ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Sub

            txtScriptPath.Text = .FileName
        End With

        ' The OK button state is refreshed here after a file is picked.
        UpdateContext()
    End Sub
    ''' <summary>
    ''' Opens the tool's trace file in Notepad. UpdateContext enables this button only while that
    ''' file is accessible.
    ''' </summary>
    Private Sub cmdShowLog_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdShowLog.Click

        Shell("Notepad " & New GBasicCS.GTrace(GBasicCS.TraceSourceEnum.Tool).TraceFilename)

    End Sub
    ''' <summary>
    ''' Runs the whole transfer synchronously on the UI thread and then reports success or the
    ''' GB.Error contents.
    ''' </summary>
    Private Sub cmdTransfert_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdTransfert.Click
        Dim MSQLServer As New GBasic.GSQLServer
        Dim Res As Boolean
        Dim StartTime As DateTime

        ' The form is repainted and then disabled. DisplayStep and DisplayTableName call DoEvents
        ' during the copy, and a disabled form keeps those pumped clicks from starting a second
        ' transfer or editing the parameters.
        Me.Refresh()
        Me.Enabled = False
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

        StartTime = Now

        ' Opens a log section with the four parameters, so each run can be found in the trace file
        ' that Show Log opens.
        LogFile.LogSection("Data transfert: Start")

        LogFile.Log(GBasicCS.TraceLevel.High, String.Format("Script: {0}", txtScriptPath.Text))
        LogFile.Log(GBasicCS.TraceLevel.High, String.Format("DB file: {0}", txtDBAccessPath.Text))
        LogFile.Log(GBasicCS.TraceLevel.High, String.Format("Server: {0}", cmbDBSQLServerName.Text))
        LogFile.Log(GBasicCS.TraceLevel.High, String.Format("Database: {0}", txtDatabaseName.Text))

        Res = TransfertDataWithScript((txtScriptPath.Text), (cmbDBSQLServerName.Text), UpgradeSupport.GBasicGBGlobal_definst.GB.UserName, UpgradeSupport.GBasicGBGlobal_definst.GB.Password)

        ' Logs an empty message along with the start time taken before the transfer.
        LogFile.Log(GBasicCS.TraceLevel.High, "", StartTime)

        LogFile.LogSection("Data transfert: End")

        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Enabled = True

        If Res = False Then
            GUI.GErrorMessage.Display(UpgradeSupport.GBasicGBGlobal_definst.GB.Error, True, "")
        Else
            MsgBox(GGlobal.MMessage.FindMessage(GGlobal.EDBMessages.EGMApplicationMessages, 1), MsgBoxStyle.Information, Me.Text)
        End If

        ' Re-evaluated after the run because the trace file may now exist, which enables Show Log.
        UpdateContext()
    End Sub
    ''' <summary>
    ''' Runs the copy steps in order. Each step runs only while Res is still True, so the first
    ''' failure skips everything after it except the cleanup at the end. Success requires a readable
    ''' script, a reachable server, an existing database, a readable COPY_DATA section, a registered
    ''' DSN, opened source and destination handles, and every table copying correctly.
    ''' </summary>
    Private Function TransfertDataWithScript(ByRef ScriptPath As String, ByRef Server As String, ByRef User As String, ByRef Password As String) As Boolean
        Dim MDBDAO As New GBasic.GMDBDAO
        Dim ConfigTables As List(Of String) = Nothing
        Dim SourceTableName As String
        Dim sql As String
        Dim lNbrTables As Integer
        Dim Res As Boolean

        Dim MDB As New GBasic.GMDB
        Dim MSSQLServer As New GBasic.GSQLServer
        Res = True

        ' The script file must be accessible before anything connects to the server.
        If Res Then Res = UpgradeSupport.GBasicGBGlobal_definst.GB.FileIsAccessible(ScriptPath, False)
        ' This connection is used only to check that the database exists and is closed right
        ' after. The data itself is written through MDB over the temporary DSN.
        If Res Then Res = MSSQLServer.Connect(Server, User, Password)

        ' Connect Destination SQL database.
        If Res Then
            Res = MSSQLServer.IsExistDatabase(txtDatabaseName.Text)
            MSSQLServer.Disconnect()

            If Res = False Then
                ' IsExistDatabase returning False sets no error itself here, so a critical
                ' application error naming the database is set for the caller to display.
                UpgradeSupport.GBasicGBGlobal_definst.GB.Error.Init(GGlobal.MMessage, GGlobal.EDBMessages.EGMApplicationMessages, 2, GBasic.GDeclaration.EErrorLevel.ECritical, "", "", txtDatabaseName.Text, "", 0, "")
            End If
        End If

        ' Get Copy tables params.
        If Res Then Res = ReadConfig(ScriptPath, ConfigTables)

        ' Init Temp Ddbc.
        If Res Then
            ' The DSN is re-initialised for the current server and database on every run, then
            ' registered.
            TmpDSN.InitSQLServer("_TMP", Server, txtDatabaseName.Text)
            Res = TmpDSN.AddNew(False)
        End If

        ' Open Dao.
        If Res Then Res = MDBDAO.Init((txtDBAccessPath.Text))

        ' Init destination MDB.
        If Res Then Res = MDB.Init(TmpDSN.Name())

        ' Delete dest tables data.
        If Res AndAlso chkDelete.Checked Then
            For lNbrTables = ConfigTables.Count - 1 To 0 Step -1
                SourceTableName = ConfigTables(lNbrTables)
                ' Any "]" in a table name is doubled so the bracketed identifier stays intact; for
                ' example a]b becomes [a]]b].
                sql = "DELETE FROM [" & Replace(SourceTableName, "]", "]]") & "]"
                Res = MDB.ExecuteQuery(sql)
                TraceMessage("Delete " & SourceTableName)
                If Res = False Then Exit For
            Next
        End If

        ' For each tables parsed in the script.
        If Res Then
            ' One step per table, plus a starting step. With 3 tables, Maximum is 4 and the value
            ' moves 1 → 2 → 3 → 4.
            progressTables.Maximum = ConfigTables.Count + 1
            progressTables.Value = 1

            For Each SourceTableName In ConfigTables
                DisplayTableName(SourceTableName)
                progressTables.Value = progressTables.Value + 1

                ' Resolves to the three-argument overload, because MDB is a GMDB. The source table
                ' and the destination table share the same name.
                Res = CopyDataBetweenTables(MDBDAO, MDB, SourceTableName)
                If Res = False Then
                    Exit For
                End If
            Next
        End If

        ' Cleanup runs whether or not the transfer succeeded: the handles are released, the labels
        ' are cleared and the progress bars are reset to zero.
        MDB.Dispose()
        MDBDAO.Dispose()

        DisplayTableName("")
        DisplayStep("")

        progressData.Value = 0
        progressTables.Value = 0

        Return Res
    End Function
    ''' <summary>
    ''' Copies between two tables that are both looked up in the one DAO database MDB. When both
    ''' table definitions are local (an empty SourceTableName, meaning not linked), it uses a single
    ''' INSERT ... SELECT inside a transaction. Otherwise it copies row by row with literal INSERTs.
    ''' </summary>
    Private Function CopyDataBetweenTables(ByRef MDB As GBasic.GMDBDAO, ByRef sourceTableName As String, ByRef targetTableName As String) As Boolean
        Dim SourceTableDef As TableDef = Nothing
        Dim TargetTableDef As TableDef = Nothing
        Dim frs As Recordset = Nothing
        Dim i As Integer
        Dim NumRows As Integer
        Dim RowCount As Integer
        Dim SourcNbrRows As Integer
        Dim TargetNbrRows As Integer
        Dim Res As Boolean
        Dim ResDelete As Boolean
        Dim Ch As String
        Dim TextField As GBasic.GBString
        Dim DblField As GBasic.GBDouble
        Dim DateField As GBasic.GBDate
        Dim BoolField As GBasic.GBBoolean
        Dim sFields As String
        Dim sql As String

        ' Both names must be non-empty before any lookup is tried.
        Res = ((sourceTableName <> "") And (targetTableName <> ""))

        ' Find source Table.
        If Res Then
            SourceTableDef = Nothing
            ' Errors raised while enumerating TableDefs are ignored. A table that cannot be
            ' reached is handled as not found, through SourceTableDef staying Nothing.
            On Error Resume Next
            For Each TmpTableDef As TableDef In MDB.Base.TableDefs
                If TmpTableDef.Name = sourceTableName Then
                    SourceTableDef = TmpTableDef
                    Exit For
                End If
            Next
            On Error GoTo 0
            Res = (SourceTableDef IsNot Nothing)
        End If

        ' Find target Table.
        If Res Then
            TargetTableDef = Nothing
            On Error Resume Next
            For Each TmpTableDef As TableDef In MDB.Base.TableDefs
                If TmpTableDef.Name = sourceTableName Then
                    TargetTableDef = TmpTableDef
                    Exit For
                End If
            Next
            On Error GoTo 0
            Res = (TargetTableDef IsNot Nothing)
        End If

        If Res = False Then
            UpgradeSupport.GBasicGBGlobal_definst.GB.Error.Init(GGlobal.MMessage, GGlobal.EDBMessages.EGMFrmDBTransfert, EfrmDBTransfert.ECopyDataBetweenTablesFailed, GBasic.GDeclaration.EErrorLevel.EError, , "CopyDataBetweenTables", "(" & sourceTableName & ") --> (" & targetTableName & ")")
            TraceError()
        End If

        If Res Then
            ' The row count reported by the table definition sizes the per-row progress bar. Its
            ' value starts at 1, so Maximum is RecordCount + 1.
            TraceMessage(sourceTableName & "(" & SourceTableDef.RecordCount & ")")
            progressData.Maximum = SourceTableDef.RecordCount + 1
            progressData.Value = 1
            RowCount = 1
        End If

        ' Continue only if two tables have same number of fields.
        If Res Then
            ' Only the number of columns is compared, not their names or types.
            Res = (SourceTableDef.Fields.Count = TargetTableDef.Fields.Count)
            If Res = False Then
                UpgradeSupport.GBasicGBGlobal_definst.GB.Error.Init(GGlobal.MMessage, GGlobal.EDBMessages.EGMFrmDBTransfert, EfrmDBTransfert.ECopyDataNotSameNumberOfFields, GBasic.GDeclaration.EErrorLevel.EError, , "CopyDataBetweenTables", sourceTableName & " (" & SourceTableDef.Fields.Count & ") ; " & targetTableName & " (" & TargetTableDef.Fields.Count & ")")
                TraceError()
            End If
        End If

        ' If target table must be empty.
        If Res Then
            ' With the delete option checked, the target must be empty before copying. The
            ' COUNT(*) query has to return exactly one row, and that row's value must be 0.
            If chkDelete.Checked Then
                sql = "SELECT COUNT(*) AS Num FROM [" & targetTableName & "]"
                Res = MDB.ExecuteQueryWithResult(sql, frs, TargetNbrRows)
                Res = Res And (TargetNbrRows = 1)
                If Res Then
                    TargetNbrRows = frs.Fields(0).Value
                    Res = (TargetNbrRows = 0)
                    If Res = False Then
                        UpgradeSupport.GBasicGBGlobal_definst.GB.Error.Init(GGlobal.MMessage, GGlobal.EDBMessages.EGMFrmDBTransfert, EfrmDBTransfert.ECopyDataTableNotEmpty, GBasic.GDeclaration.EErrorLevel.EError, , "CopyDataBetweenTables", targetTableName & " (" & TargetNbrRows & ")")
                        TraceError()
                    End If
                End If
            End If
        End If

        If Res Then
            ' Builds a comma-separated column list from the source definition; for example, fields
            ' A, B, C give "A, B, C".
            sFields = ""
            For i = 0 To SourceTableDef.Fields.Count - 1
                sFields = sFields & SourceTableDef.Fields(i).Name
                If i <> SourceTableDef.Fields.Count - 1 Then
                    sFields = sFields & ", "
                End If
            Next

            ' TableDef.SourceTableName is empty only for local tables, so the set-based path is
            ' used when neither table is linked. Otherwise Res is False here and the row-by-row
            ' branch below sets it again.
            Res = (SourceTableDef.SourceTableName = "") And (TargetTableDef.SourceTableName = "")
            If Res Then
                sql = "INSERT INTO targetTableName (" & sFields & ") SELECT " & sFields & " FROM sourceTableName"
                Res = MDB.BeginTransaction()
                If Res Then
                    On Error Resume Next
                    Res = MDB.ExecuteQuery(sql)
                    On Error GoTo 0
                    ' The outcome of the insert is passed to EndTransaction, which returns the
                    ' final result.
                    Res = MDB.EndTransaction(Res)

                    ' When the target started empty, the source and target row counts must match
                    ' after the copy.
                    If chkDelete.Checked Then
                        sql = "SELECT COUNT(*) AS Num FROM " & sourceTableName
                        Res = MDB.ExecuteQueryWithResult(sql, frs, SourcNbrRows)
                        Res = Res And (SourcNbrRows = 1)
                        If Res Then
                            SourcNbrRows = frs.Fields(0).Value

                            sql = "SELECT COUNT(*) AS Num FROM " & targetTableName
                            Res = MDB.ExecuteQueryWithResult(sql, frs, TargetNbrRows)
                            Res = Res And (TargetNbrRows = 1)
                            If Res Then
                                TargetNbrRows = frs.Fields(0).Value
                            End If
                        End If

                        Res = Res And (SourcNbrRows = TargetNbrRows)
                        If Res = False Then
                            UpgradeSupport.GBasicGBGlobal_definst.GB.Error.Init(GGlobal.MMessage, GGlobal.EDBMessages.EGMFrmDBTransfert, EfrmDBTransfert.ECopyDataNotSameNumberOfFields, GBasic.GDeclaration.EErrorLevel.EError, , "CopyDataBetweenTables", sourceTableName & " (" & SourceTableDef.Fields.Count & ") ; " & targetTableName & " (" & TargetTableDef.Fields.Count & ")")
                            TraceError()
                        End If
                    End If
                End If
            Else
                ' The row-by-row path reads every source row through DAO and sends one INSERT per
                ' row.
                sql = "SELECT " & sFields & " FROM [" & sourceTableName & "]"
                Res = MDB.ExecuteQueryWithResult(sql, frs, NumRows)
                If Res And (NumRows > 0) Then
                    frs.MoveFirst()
                    While frs.EOF = False
                        RowCount = RowCount + 1
                        If progressData.Value + 1 <= progressData.Maximum Then progressData.Value = progressData.Value + 1
                        ' The percentage is refreshed every 10 rows. Format with "%" multiplies by
                        ' 100, so with 99 records (Maximum 100), RowCount 10 shows "10.00 %".
                        If RowCount Mod 10 = 0 Then DisplayStep(Format(RowCount / progressData.Maximum, "00.00 %"))

                        sql = "INSERT INTO [" & targetTableName & "] (" & sFields & ") VALUES("

                        ' For each column.
                        For i = 0 To frs.Fields.Count - 1
                            If IsDBNull(frs.Fields(i).Value) Then
                                sql = sql & "NULL"
                            Else
                                Select Case frs.Fields(i).Type
                                    Case DAO.DataTypeEnum.dbChar, DAO.DataTypeEnum.dbMemo, DAO.DataTypeEnum.dbText
                                        TextField = New GBasic.GBString
                                        TextField.SQLToVB(frs.Fields(i))
                                        sql = sql & TextField.VBtoSQL
                                    Case DAO.DataTypeEnum.dbBigInt, DAO.DataTypeEnum.dbByte, DAO.DataTypeEnum.dbCurrency, DAO.DataTypeEnum.dbInteger, DAO.DataTypeEnum.dbNumeric,
                                        DAO.DataTypeEnum.dbSingle, DAO.DataTypeEnum.dbDecimal, DAO.DataTypeEnum.dbLong
                                        sql = sql & frs.Fields(i).Value
                                    Case DAO.DataTypeEnum.dbDouble
                                        DblField = New GBasic.GBDouble
                                        DblField.SQLToVB(frs.Fields(i))
                                        sql = sql & DblField.VBtoSQL
                                    Case DAO.DataTypeEnum.dbBoolean
                                        BoolField = New GBasic.GBBoolean
                                        BoolField.SQLToVB(frs.Fields(i).Value)
                                        sql = sql & BoolField.VBtoSQL(GBasic.GDeclaration.EDBDriverType.EMDB)
                                    Case DAO.DataTypeEnum.dbTimeStamp, DAO.DataTypeEnum.dbDate, DAO.DataTypeEnum.dbTime
                                        DateField = New GBasic.GBDate
                                        DateField.SQLToVB(frs.Fields(i))
                                        If DateField.TimeIsNull Then
                                            sql = sql & DateField.DateVBtoSQL(GBasic.GDeclaration.EDBDriverType.EMDB)
                                        Else
                                            sql = sql & DateField.DateTimeVBtoSQL((GBasic.GDeclaration.EDBDriverType.EMDB))
                                        End If
                                    Case DAO.DataTypeEnum.dbGUID
                                        sql = sql & "NULL"
                                    Case DAO.DataTypeEnum.dbBinary, DAO.DataTypeEnum.dbLongBinary, DAO.DataTypeEnum.dbVarBinary
                                    Case Else
                                        Ch = ""
                                        System.Diagnostics.Debugger.Break()
                                End Select
                            End If
                            If i <> frs.Fields.Count - 1 Then
                                sql = sql & ", "
                            End If
                        Next
                        sql = sql & ")"

                        Res = MDB.ExecuteQuery(sql)

                        ' On the first failing INSERT, the statement is shown to the user, the
                        ' error is traced and the loop stops.
                        If Not Res Then
                            MsgBox(sql)
                            TraceError()
                            Exit While
                        End If

                        frs.MoveNext()
                    End While
                    frs.Close()

                    ' Same count check as above. On a mismatch the whole target is emptied again,
                    ' which is safe because the delete option guaranteed the target was empty
                    ' before the copy.
                    If chkDelete.Checked Then
                        sql = "SELECT COUNT(*) AS Num FROM " & sourceTableName
                        Res = MDB.ExecuteQueryWithResult(sql, frs, SourcNbrRows)
                        Res = Res And (SourcNbrRows = 1)
                        If Res Then
                            SourcNbrRows = frs.Fields(0).Value

                            frs.Close()

                            sql = "SELECT COUNT(*) AS Num FROM " & targetTableName
                            Res = MDB.ExecuteQueryWithResult(sql, frs, TargetNbrRows)
                            Res = Res And (TargetNbrRows = 1)
                            If Res Then
                                TargetNbrRows = frs.Fields(0).Value

                                frs.Close()

                            End If
                        End If

                        Res = Res And (SourcNbrRows = TargetNbrRows)
                        If Not Res Then
                            ' Delete Datas.
                            sql = "DELETE FROM [" & targetTableName & "]"
                            ResDelete = MDB.ExecuteQuery(sql)
                        End If
                    End If
                End If
                If Res = False Then
                    ' "Transfert Failed between (%here%)."
                    UpgradeSupport.GBasicGBGlobal_definst.GB.Error.Init(GGlobal.MMessage, GGlobal.EDBMessages.EGMFrmDBTransfert, EfrmDBTransfert.ECopyDataBetweenTablesFailed, GBasic.GDeclaration.EErrorLevel.EError, , "CopyDataBetweenTables", sourceTableName & " (" & SourceTableDef.Fields.Count & ") ; " & targetTableName & " (" & TargetTableDef.Fields.Count & ") " & TargetNbrRows & "/" & SourcNbrRows)
                    TraceError()
                End If

                frs = Nothing
            End If

        End If

        SourceTableDef = Nothing
        TargetTableDef = Nothing

        Return Res
    End Function
    ''' <summary>
    ''' Copies one table from the DAO source database into the same-named table in the destination
    ''' reached through DestMDB. It checks the column counts and, with the delete option checked,
    ''' that the target is empty. Then it reads all rows through DAO and executes one literal INSERT
    ''' per row on the destination, and finally compares the row counts on both sides. Returns False
    ''' on any failure, with the reason in GB.Error when a check fails.
    ''' </summary>
    Private Function CopyDataBetweenTables(ByVal MDB As GBasic.GMDBDAO, ByVal DestMDB As GBasic.GMDB, ByVal sourceTableName As String) As Boolean
        Dim SourceTableDef As TableDef = Nothing
        Dim frs As Recordset = Nothing
        Dim rdoTable As GBasic.GMDBResultSet
        Dim rdoTarget As GBasic.GMDBResultSet

        Dim Ch As String
        Dim sql As String

        Dim i As Integer
        Dim NumRows As Integer
        Dim RowCount As Integer
        Dim SourcNbrRows As Integer
        Dim TargetNbrRows As Integer
        Dim NbrColumns As Integer
        Dim Res As Boolean
        Dim ResDelete As Boolean
        Dim TextField As GBasic.GBString
        Dim DblField As GBasic.GBDouble
        Dim DateField As GBasic.GBDate
        Dim BoolField As GBasic.GBBoolean
        Dim sFields As String


        ' Needs a table name and both database handles; otherwise nothing runs and False is
        ' returned.
        Res = ((sourceTableName <> "") And (Not MDB Is Nothing) And (Not DestMDB Is Nothing))

        ' Find source Table.
        If Res Then
            SourceTableDef = Nothing
            ' Errors while enumerating TableDefs are ignored, so a table that cannot be reached
            ' counts as missing and Res becomes False.
            On Error Resume Next
            For Each TmpTableDef As TableDef In MDB.Base.TableDefs
                If TmpTableDef.Name = sourceTableName Then
                    SourceTableDef = TmpTableDef
                    Exit For
                End If
            Next
            On Error GoTo 0
            Res = (SourceTableDef IsNot Nothing)
        End If

        If Res Then
            TraceMessage(sourceTableName & "(" & SourceTableDef.RecordCount & ")")
            progressData.Maximum = SourceTableDef.RecordCount + 1
            progressData.Value = 1
            RowCount = 1

            rdoTable = Nothing
            ' Reads one destination row only to learn its column count. For example, 5 source
            ' fields against 6 destination columns fails with "(5) ; (6)" in the error details.
            Res = DestMDB.ExecuteQueryWithResultNoNbr("SELECT TOP 1 * FROM [" & sourceTableName & "]", rdoTable)
            If Res Then
                Res = (SourceTableDef.Fields.Count = rdoTable.FieldCount())
            End If
            If Res = False Then
                NbrColumns = 0
                ' NbrColumns stays 0 when the destination query produced no result set, so the
                ' error text still shows a count.
                If rdoTable IsNot Nothing Then NbrColumns = rdoTable.FieldCount()
                UpgradeSupport.GBasicGBGlobal_definst.GB.Error.Init(GGlobal.MMessage, GGlobal.EDBMessages.EGMFrmDBTransfert, EfrmDBTransfert.ECopyDataNotSameNumberOfFields, GBasic.GDeclaration.EErrorLevel.EError, , "CopyDataBetweenTables", sourceTableName & " (" & SourceTableDef.Fields.Count & ") ; " & sourceTableName & " (" & NbrColumns & ")")
                TraceError()
            End If
            If rdoTable IsNot Nothing Then rdoTable.Close()
        End If

        ' If target table must be empty.
        If Res Then
            ' With the delete option checked, the destination table must hold no rows. That should
            ' hold after the earlier DELETE pass, and it is checked again because that pass may
            ' not have covered this table's contents.
            If chkDelete.Checked Then
                rdoTarget = Nothing
                sql = "SELECT COUNT(*) AS Num FROM [" & sourceTableName & "]"
                Res = DestMDB.ExecuteQueryWithResult(sql, rdoTarget, TargetNbrRows)
                ' The third argument of ExecuteQueryWithResult receives the number of rows
                ' returned. A COUNT(*) must return exactly one row before its Num column is read.
                Res = Res And (TargetNbrRows = 1)
                If Res Then
                    TargetNbrRows = rdoTarget.rdoColumns("Num").Value
                    Res = (TargetNbrRows = 0)
                    If Res = False Then
                        UpgradeSupport.GBasicGBGlobal_definst.GB.Error.Init(GGlobal.MMessage, GGlobal.EDBMessages.EGMFrmDBTransfert, EfrmDBTransfert.ECopyDataTableNotEmpty, GBasic.GDeclaration.EErrorLevel.EError, , "CopyDataBetweenTables", sourceTableName & " (" & TargetNbrRows & ")")
                        TraceError()
                    End If
                End If
                If rdoTarget IsNot Nothing Then rdoTarget.Close()
            End If
        End If

        If Res Then
            sFields = ""
            For i = 0 To SourceTableDef.Fields.Count - 1
                ' Column names are bracketed so names with spaces or reserved words still work;
                ' for example, Id and Full Name give "[Id], [Full Name]". Columns are listed by
                ' name, so the destination's column order does not matter.
                sFields = sFields & "[" & SourceTableDef.Fields(i).Name & "]"
                If i <> SourceTableDef.Fields.Count - 1 Then
                    sFields = sFields & ", "
                End If
            Next

            sql = "SELECT " & sFields & " FROM [" & sourceTableName & "]"
            Res = MDB.ExecuteQueryWithResult(sql, frs, NumRows)
            If Res And (NumRows > 0) Then
                frs.MoveFirst()
                While frs.EOF = False
                    RowCount = RowCount + 1
                    If progressData.Value + 1 <= progressData.Maximum Then progressData.Value = progressData.Value + 1
                    ' The percentage label is refreshed every 10 rows. With 99 records, Maximum is
                    ' 100, and RowCount 10 gives 10/100, shown as "10.00 %" because the "%" format
                    ' multiplies by 100.
                    If RowCount Mod 10 = 0 Then DisplayStep(Format(RowCount / progressData.Maximum, "00.00 %"))

                    ' Each row becomes one INSERT whose values are SQL literals, in the same order
                    ' as sFields.
                    sql = "INSERT INTO [" & sourceTableName & "] (" & sFields & ") VALUES("

                    ' For each column.
                    For i = 0 To frs.Fields.Count - 1
                        If IsDBNull(frs.Fields(i).Value) Then
                            sql = sql & "NULL"
                        Else
                            ' The DAO field type selects how the value is written as a literal.
                            ' Boolean and date literals are formatted for the destination driver
                            ' through DestMDB.BaseType.
                            Select Case frs.Fields(i).Type
                                Case DAO.DataTypeEnum.dbChar, DAO.DataTypeEnum.dbMemo, DAO.DataTypeEnum.dbText
                                    TextField = New GBasic.GBString
                                    TextField.SQLToVB(frs.Fields(i))
                                    sql = sql & TextField.VBtoSQL
                                Case DAO.DataTypeEnum.dbBigInt, DAO.DataTypeEnum.dbByte, DAO.DataTypeEnum.dbCurrency, DAO.DataTypeEnum.dbInteger, DAO.DataTypeEnum.dbNumeric,
                                    DAO.DataTypeEnum.dbSingle, DAO.DataTypeEnum.dbDecimal, DAO.DataTypeEnum.dbLong

                                    If IsDBNull(frs.Fields(i).Value) Then
                                        sql = sql & "NULL"
                                    Else
                                        ' The invariant culture keeps "." as the decimal
                                        ' separator, so 3.5 is written as 3.5 and not 3,5, which
                                        ' would split the VALUES list.
                                        sql = sql & Convert.ToString(frs.Fields(i).Value, System.Globalization.CultureInfo.InvariantCulture)
                                    End If
                                Case DAO.DataTypeEnum.dbDouble
                                    DblField = New GBasic.GBDouble
                                    DblField.SQLToVB(frs.Fields(i))
                                    sql = sql & DblField.VBtoSQL
                                Case DAO.DataTypeEnum.dbBoolean
                                    BoolField = New GBasic.GBBoolean
                                    BoolField.SQLToVB(frs.Fields(i).Value)
                                    sql = sql & BoolField.VBtoSQL(DestMDB.BaseType)
                                Case DAO.DataTypeEnum.dbTimeStamp, DAO.DataTypeEnum.dbDate, DAO.DataTypeEnum.dbTime
                                    DateField = New GBasic.GBDate
                                    DateField.SQLToVB(frs.Fields(i))
                                    ' A value with no time part is written as a date-only literal,
                                    ' and any other value as a date-time literal.
                                    If DateField.TimeIsNull Then
                                        sql = sql & DateField.DateVBtoSQL(DestMDB.BaseType)
                                    Else
                                        sql = sql & DateField.DateTimeVBtoSQL(DestMDB.BaseType)
                                    End If
                                ' GUID values are never copied; the column always receives NULL.
                                Case DAO.DataTypeEnum.dbGUID
                                    sql = sql & "NULL"
                                Case DAO.DataTypeEnum.dbBinary, DAO.DataTypeEnum.dbLongBinary, DAO.DataTypeEnum.dbVarBinary
                                    ' Binary data is written as a hex literal: the bytes 1A 2B
                                    ' give "1A-2B" from BitConverter, and then 0x1A2B.
                                    sql = sql & "0x" & System.BitConverter.ToString(CType(frs.Fields(i).Value, Byte())).Replace("-", "")
                                Case Else
                                    Ch = ""
                                    sql = sql & "NULL"
                                    ' Unhandled types are written as NULL, so the row is still
                                    ' inserted. The debugger is entered only when one is attached.
                                    If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
                            End Select
                        End If
                        If i <> frs.Fields.Count - 1 Then
                            sql = sql & ", "
                        End If
                    Next
                    sql = sql & ")"

                    Res = DestMDB.ExecuteQuery(sql)

                    ' On the first failing INSERT, the statement is shown to the user, the error
                    ' is traced, and the rest of the table is skipped.
                    If Not Res Then
                        MsgBox(sql)
                        TraceError()
                        Exit While
                    End If

                    frs.MoveNext()
                End While
                frs.Close()

                ' The source and destination counts must be equal after the copy. For example, 120
                ' source rows and 118 destination rows fail, and the error shows "118/120". This
                ' runs only with the delete option checked, so the destination started empty.
                If chkDelete.Checked Then
                    sql = "SELECT COUNT(*) AS Num FROM [" & sourceTableName & "]"
                    Res = MDB.ExecuteQueryWithResult(sql, frs, SourcNbrRows)
                    Res = Res And (SourcNbrRows = 1)
                    If Res Then
                        SourcNbrRows = frs.Fields(0).Value

                        frs.Close()

                        rdoTarget = Nothing
                        sql = "SELECT COUNT(*) AS Num FROM [" & sourceTableName & "]"
                        Res = DestMDB.ExecuteQueryWithResult(sql, rdoTarget, TargetNbrRows)
                        Res = Res And (TargetNbrRows = 1)
                        If Res Then
                            TargetNbrRows = rdoTarget.rdoColumns("Num").Value

                            rdoTarget.Close()

                        End If
                    End If

                    Res = Res And (SourcNbrRows = TargetNbrRows)
                    ' On a mismatch the destination table is emptied to undo the partial copy. The
                    ' delete result is kept apart so that Res still reports the failure.
                    If Not Res Then
                        ' Delete Datas.
                        sql = "DELETE FROM [" & sourceTableName & "]"
                        ResDelete = DestMDB.ExecuteQuery(sql)
                    End If
                End If
            End If
            If Res = False Then
                ' "Transfert Failed between (%here%)."
                UpgradeSupport.GBasicGBGlobal_definst.GB.Error.Init(GGlobal.MMessage, GGlobal.EDBMessages.EGMFrmDBTransfert, EfrmDBTransfert.ECopyDataBetweenTablesFailed, GBasic.GDeclaration.EErrorLevel.EError, , "CopyDataBetweenTables", sourceTableName & " (" & SourceTableDef.Fields.Count & ") ; " & sourceTableName & " (" & TargetNbrRows & ") " & TargetNbrRows & "/" & SourcNbrRows)
                TraceError()
            End If

            frs = Nothing
        End If

        SourceTableDef = Nothing

        Return Res
    End Function
    ''' <summary>
    ''' Reads the COPY_DATA section of the script and returns its values, trimmed, in file order as
    ''' table names; the keys are ignored. An empty section gives an empty list, so the transfer
    ''' copies nothing and still reports success.
    ''' </summary>
    Private Function ReadConfig(ByRef path As String, ByRef CopyTables As List(Of String)) As Boolean
        Dim GCFGFile As New GBasic.GConfig
        Dim NbrParams As Short
        Dim i As Short
        Dim Res As Boolean
        Dim Keys() As String = Nothing
        Dim SectionValues() As String = Nothing

        ' Charge le fichier d'initialisation.
        GCFGFile.Init(path)

        Res = GCFGFile.ReadSection("COPY_DATA", NbrParams, Keys, SectionValues)
        If Res Then
            CopyTables = New List(Of String)
            For i = 0 To NbrParams - 1
                CopyTables.Add(Trim(SectionValues(i)))
            Next
        End If

        Return Res
    End Function

    ''' <summary>
    ''' Fills the server combo from the servers GSQLServer reports as available. The combo stays
    ''' editable, so a server that is not listed can still be typed.
    ''' </summary>
    Private Sub LoadcmbDBSQLServerName()
        cmbDBSQLServerName.Items.Clear()
        For Each TmpSQLServer As String In GBasic.GSQLServer.GetAvailableServerNames
            cmbDBSQLServerName.Items.Add(TmpSQLServer)
        Next
    End Sub
    ''' <summary>
    ''' DoEvents lets the label repaint during the synchronous copy, and the wait cursor is applied
    ''' again after each pump.
    ''' </summary>
    Private Sub DisplayStep(ByRef Step_Renamed As String)
        lblStep.Text = Step_Renamed
        System.Windows.Forms.Application.DoEvents()
        Me.Cursor = Cursors.WaitCursor
    End Sub
    Private Sub DisplayTableName(ByRef TableName As String)
        lblTable.Text = TableName
        System.Windows.Forms.Application.DoEvents()
        Me.Cursor = Cursors.WaitCursor
    End Sub
    Private Sub UpdateContext()
        ' Show Log is enabled only while the trace file the transfer writes (LogFile's, the tool's) is accessible.
        cmdShowLog.Enabled = UpgradeSupport.GBasicGBGlobal_definst.GB.FileIsAccessible((New GBasicCS.GTrace(GBasicCS.TraceSourceEnum.Tool)).TraceFilename, False)

        ' Picking a database from a list needs a server name and an editable database field.
        cmdDatabaseName.Enabled = (Trim(cmbDBSQLServerName.Text) <> "") And (txtDatabaseName.Enabled)

        ' Ok Button activation.
        Dim IsValid As Boolean
        IsValid = True
        ' And evaluates both operands, so IsFieldValid is called with its label for every field,
        ' even after an earlier field has already failed.
        IsValid = IsValid And UpgradeSupport.GUIGUIGlobal_definst.GU.IsFieldValid((Trim(txtDatabaseName.Text) <> ""), lblDatabaseName)
        IsValid = IsValid And UpgradeSupport.GUIGUIGlobal_definst.GU.IsFieldValid((Trim(cmbDBSQLServerName.Text) <> ""), lblDBSQLServerName)
        IsValid = IsValid And UpgradeSupport.GUIGUIGlobal_definst.GU.IsFieldValid((Trim(txtDBAccessPath.Text) <> ""), lblDBAccessPath)
        IsValid = IsValid And UpgradeSupport.GUIGUIGlobal_definst.GU.IsFieldValid((Trim(txtScriptPath.Text) <> ""), lblScriptPath)
        cmdTransfert.Enabled = IsValid
    End Sub
    ''' <summary>
    ''' Removes the temporary DSN whenever the form closes, whether or not a transfer ran.
    ''' </summary>
    Private Sub frmDBTransfert_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Closed

        TmpDSN.Delete(False)

    End Sub

    ''' <summary>
    ''' Every parameter edit re-runs UpdateContext, so the button states always follow the current
    ''' field contents.
    ''' </summary>
    Private Sub txtDatabaseName_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtDatabaseName.TextChanged
        UpdateContext()
    End Sub
    Private Sub txtDBAccessPath_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtDBAccessPath.TextChanged
        UpdateContext()
    End Sub
    Private Sub txtScriptPath_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtScriptPath.TextChanged
        UpdateContext()
    End Sub
    Private Sub cmbDBSQLServerName_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbDBSQLServerName.TextChanged
        UpdateContext()
    End Sub
    ''' <summary>
    ''' Choosing from the list is handled as well as typing, so both ways refresh the button states.
    ''' </summary>
    Private Sub cmbDBSQLServerName_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbDBSQLServerName.SelectedIndexChanged
        UpdateContext()
    End Sub

    ''' <summary>
    ''' Writes progress details at Info level to the same trace log used for the transfer.
    ''' </summary>
    Private Sub TraceMessage(ByRef Message As String)
        LogFile.Log(GBasicCS.TraceLevel.Info, Message)
    End Sub
    ''' <summary>
    ''' Logs the current GB.Error message and its info, so it has to be called after Error.Init has
    ''' set them.
    ''' </summary>
    Private Sub TraceError()
        LogFile.Log(GBasicCS.TraceLevel.Error, UpgradeSupport.GBasicGBGlobal_definst.GB.Error.message.Message & " " & UpgradeSupport.GBasicGBGlobal_definst.GB.Error.Info)
    End Sub
End Class
