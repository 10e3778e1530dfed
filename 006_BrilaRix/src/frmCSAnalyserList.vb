' Lists a company's cash-state .mdb files, checks each one and shows the results in TDBGrid, with
' error rows in red and the file count, total turnover and error count in the status strip. When
' the first ("current") entry of lstDates is selected, files are read from the company folder
' itself. When a dated entry is selected, files are read from every eight-digit subfolder within
' the start/end period, and further checks apply, including a lookup in the GAccount CashState
' table on a central installation. Selecting in lstDates, Refresh, the period dialog and Delete
' all lead to LoadAllFiles. LoadAllFiles resets X, nbLine, nbErr and TurnOver, then calls
' LoadDateFiles once per folder, and LoadDateFiles reports problems through AddError.
' UpdateContext recomputes which buttons are enabled from the current grid row and tab, and every
' file action works on the path returned by getCurrentFile. CompanyCode must be set before the
' form loads, because GetCompanyPath reads it during Load.
Imports GBasic
Imports GUI
Imports GBasic.GDeclaration
Imports GData.GDeclaration
Imports GUI.GDeclaration
Friend Class frmCSAnalyserList
   Inherits System.Windows.Forms.Form

   ''' <summary>
   ''' Each value is a message identifier passed to GGlobal.MMessage.FindMessage(3, ...) for the
   ''' form title, captions, column headers and status texts.
   ''' </summary>
   Private Enum EfrmCSAnalyserList
      ETitle = 0
      EcmdZipAs = 1
      EcmdSaveAs = 2
      EcmdAnalyse = 3
      ECSNumber = 4
      ETotalTurnOver = 5
      EErrFound = 6
      Eloaded = 7
      EUnloaded = 8
      ERequired = 9
      ECCOMMENT = 10
      ECADATE = 11
      ECSTATUS = 12
      ECFILE = 13
      ECCDATE = 14
      ECTURNOVER = 15
      ECACCOUNT = 16
      ECurrent = 17
      EZipFile = 18
      ECashStateFile = 19
      ElblStartDate = 20
      ElblEndDate = 21
      EcmdRefresh = 22
      ETabList = 23
      ETabFile = 24
      ElblFilePath = 25
   End Enum

   ' Error flag to Analyse data file
   Private Enum EState
      ''' <summary>
      ''' The numeric value is stored in the hidden CSTATE column and is also passed to
      ''' FindMessage(4, ...) by AddError to fetch the row comment; any value other than EErrNone
      ''' turns the row red in TDBGrid_FetchCellStyle.
      ''' </summary>
      EErrNone = 0
      EErrAccountingDate = 1
      EErrPositionNumber = 2
      EErrMissingInGAccount = 3
      EErrInGAccount = 4
      EErrInitFailed = 5
      EErrQueryFailed = 6
      EErrInvalidStatus = 7
      EErrUserCode = 8
      EErrCashDeskCode = 9
      EErrCashDeskModelCode = 10
   End Enum

   ''' <summary>
   ''' Used as the file name prefix searched in LoadDateFiles and as the folder name under GPath\DB
   ''' in GetCompanyPath, so a caller must assign it before Load runs.
   ''' </summary>
   Public CompanyCode As GBString ' Current company

   ''' <summary>
   ''' Rebuilt by LoadAllFiles with one row per listed file and columns CPATH to CCOMMENT, then
   ''' bound to TDBGrid, so a grid row index is also a row index here.
   ''' </summary>
   Private X As GXArray ' Grid array
   ''' <summary>
   ''' Count of rows filled so far, which is also the index of the next row LoadDateFiles writes;
   ''' zero disables Delete, Save As and Analyse on the list tab.
   ''' </summary>
   Private nbLine As Integer

   ''' <summary>
   ''' Column indexes shared by X and TDBGrid; CPATH and CSTATE are hidden in the grid but still
   ''' hold each row's full path and error state.
   ''' </summary>
   Const CPATH As Short = 0
   Const CSTATE As Short = 1
   Const CFILE As Short = 2
   Const CADATE As Short = 3
   Const CSTATUS As Short = 4
   Const CCDATE As Short = 5
   Const CTURNOVER As Short = 6
   Const CACCOUNT As Short = 7
   Const CCOMMENT As Short = 8
   Const NBCOL As Short = 9

   ''' <summary>
   ''' Tab page indexes compared with SSTab.SelectedIndex to decide whether actions use the grid row
   ''' or txtFilePath.
   ''' </summary>
   Const TABLIST As Short = 0
   Const TABFILE As Short = 1

   Const PANELNBCS As Short = 0
   Const PANELTURNOVER As Short = 1
   Const PANELERROR As Short = 2

   ''' <summary>
   ''' Incremented on every AddError call since the last LoadAllFiles, so a file with three
   ''' mismatches adds three to the count shown in the status strip.
   ''' </summary>
   Private nbErr As Short

   'Registry.ms access path
   Private MSAccessPath As String

   ''' <summary>
   ''' True when any entry other than the first of lstDates is selected; it switches LoadAllFiles to
   ''' dated-folder mode, enables the extra checks in LoadDateFiles and makes the date fields
   ''' editable.
   ''' </summary>
   Private CSStopped As Boolean
   ''' <summary>
   ''' Running sum of the TurnOver field of each loaded file, reset in LoadAllFiles and shown
   ''' formatted in the status strip.
   ''' </summary>
   Private TurnOver As Double

   '*****************************************************************************
   ' Press cmdAnalyse button
   '*****************************************************************************
   Private Sub cmdAnalyse_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAnalyse.Click

      ' Opens the selected file through GSL.GetSCashStateFromFile and shows frmCSAnalyserDetail
      ' modally; DisconnectSCashState is called only when the open succeeded and the dialog has
      ' closed.
      Dim GBasicFile As GBasicFile
      ' This local shadows the form's CompanyCode field, so the company parsed from the file name
      ' does not change which folder the list reads.
      Dim CompanyCode As GBString
      Dim CurrentState As New frmCSAnalyserDetail
      Dim CDC_name As String = "" ' cash desk model and cash desk currently analysed
      Dim opResult As Boolean
      Dim CCD_name As String = ""

      GBasicFile = New GBasicFile
      CompanyCode = New GBString

      Cursor = Cursors.WaitCursor

      opResult = True

      GBasicFile.Path = getCurrentFile()

      opResult = GBasicFile.IsAccessible(False)
      If opResult Then
         CompanyCode.Value = GBasicFile.GetName()
         ' Company code is the first field in the file name
         CompanyCode.Separate("-", CDC_name, CCD_name, CompareMethod.Binary)
         CompanyCode.Value = CDC_name
         opResult = GSaleGSLGlobal_definst.GSL.GetSCashStateFromFile(GBasicFile.Path)
      Else
         ' The cursor is restored here because Exit Sub skips the reset at the end of the method.
         Call GErrorMessage.Display(GBasicGBGlobal_definst.GB.Error, True, "")
         Cursor = Cursors.Default
         Exit Sub
      End If
      If opResult Then
         CurrentState.CompanyCode = CompanyCode
         CurrentState.ShowDialog()
         CurrentState.Dispose()
         GSaleGSLGlobal_definst.GSL.DisconnectSCashState()
      Else
         Call GErrorMessage.Display(GSaleGSLGlobal_definst.GSL.Error, True, "")
      End If

      Cursor = Cursors.Default

   End Sub

   '*****************************************************************************
   ' Returns the current data file being analysed.
   '*****************************************************************************
   Private Function getCurrentFile() As String
      ' Every file action calls this, so the target is the hidden CPATH cell of the current grid
      ' row on the list tab, or the typed path on the file tab.
      If SSTab.SelectedIndex = TABLIST Then
         getCurrentFile = Trim(TDBGrid.Columns.Item(CPATH).Text)
      Else
         getCurrentFile = txtFilePath.Text
      End If
   End Function

   '*****************************************************************************
   ' Press Close button
   '*****************************************************************************
   Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
      Me.Close()
   End Sub

   '*****************************************************************************
   ' Load list of files corresponding to a date
   '*****************************************************************************
   Private Sub LoadDateFiles(ByRef path As String)

      ' Appends one row to X for each file matching "<CompanyCode>-*.mdb" in path, starting at
      ' nbLine, so repeated calls from LoadAllFiles add to the same grid.
      Dim filename, Marg, MessOld As String
      Dim state As GBString
      Dim companyStr As New GBString
      Dim cashDeskModelCode As New GBString
      Dim cashDeskCode As New GBString

      Dim pos As Short
      Dim FullUserCode As New GBString
      Dim rs As DAO.Recordset = Nothing
      Dim rs1 As GMDBResultSet = Nothing
      Dim db As GMDBDAO
      Dim ab As Boolean
      Dim nbrec As Integer
      Dim query As String
      Dim DirName As String
      Dim StatusCompletedInt As Integer

      filename = ""
      DirName = ""

      state = New GBString

      ' DirName is compared further down with the accounting date formatted yyyymmdd, which in
      ' dated mode ties each file to the folder it sits in.
      GBasicGBGlobal_definst.GB.AnalyzePath(path, filename, DirName)

      ' These two texts fill the CACCOUNT column: Marg when GAccount has no matching CashState
      ' row, MessOld when it has one.
      MessOld = GGlobal.MMessage.FindMessage(3, EfrmCSAnalyserList.Eloaded)
      Marg = GGlobal.MMessage.FindMessage(3, EfrmCSAnalyserList.EUnloaded)
      ' The array keeps its current row count here and grows by one row per file inside the loop
      ' before that row is written.
      X.Redim(0, nbLine - 1, CPATH, CCOMMENT)
      ' With CompanyCode "ABC" the pattern is "ABC-*.mdb"; the argument-less Dir() at the end of
      ' the loop continues this same search, so no other Dir call may run inside the loop.
      filename = Dir(path & "\" & CompanyCode.Value & "-" & "*.mdb")
      Do While filename <> ""
         MyToolStripProgressBar.PerformStep()
         X.Redim(0, nbLine, CPATH, CCOMMENT)
         X.Value(nbLine, CPATH) = path & "\" & filename
         ' Drops the four-character ".mdb" extension, so "ABC-1-2-3.mdb" is shown as "ABC-1-2-3".
         X.Value(nbLine, CFILE) = Microsoft.VisualBasic.Left(filename, Len(filename) - 4)
         ' The row starts error-free so that the first AddError call for it writes its comment.
         X.Value(nbLine, CSTATE) = EState.EErrNone
         db = New GMDBDAO
         ab = db.Init(path & "\" & filename)
         If ab Then
            ' Joins each cash state with its operations of the listed types and sums
            ' Amount+Difference as TurnOver; only the first record of the result is used below.
            query = "SELECT SCS.CashDeskCode, SCS.CashDeskModelCode, SCS.UserCode, SCS.InternalRef, Status, AccountingDate, CreationDate"
            query = query & ", SCS.PositionNumber, Sum(SO.Amount+SO.Difference) as TurnOver"
            query = query & " FROM SCashState as SCS, SOperation as SO"
            query = query & " WHERE SCS.CompanyCode= SO.CompanyCode"
            query = query & " AND SCS.InternalRef=SO.SCashState_InternalRef"
            query = query & " AND SO.OperationType IN (0,4,7,10,13)"
            query = query & " GROUP BY SCS.CashDeskCode, SCS.CashDeskModelCode, SCS.UserCode,SCS.InternalRef, SCS.PositionNumber, Status, AccountingDate, CreationDate"
            ab = db.ExecuteQueryWithResult(query, rs, nbrec)

            ' When no qualifying operations exist, SCashState is read alone with TurnOver 0, so
            ' the file is still listed; if that also returns no rows, the file is marked
            ' EErrQueryFailed.
            If nbrec = 0 Then
               query = "SELECT CashDeskCode, CashDeskModelCode, UserCode,InternalRef, Status, AccountingDate, CreationDate, PositionNumber, 0 as TurnOver"
               query = query & " FROM SCashState"
               ab = db.ExecuteQueryWithResult(query, rs, nbrec)
               If nbrec = 0 Then
                  ab = False
               End If
            End If

            If ab Then
               ' Splits the file name into company, user code (returned in state), cash desk
               ' model, cash desk and position; each part is then compared with the record.
               Call UnCodeFileName(filename, CompanyCode, state, cashDeskModelCode, cashDeskCode, pos)
               ' On a mismatch the comment gets a suffix from GetRequired, with the record value
               ' first and the value from the file name second.
               If state.Value <> Trim(rs.Fields("UserCode").Value) Then
                  AddError(EState.EErrUserCode, nbLine, GetRequired(rs.Fields("UserCode").Value, state.Value))
               End If

               If cashDeskCode.Value <> Trim(rs.Fields("CashDeskCode").Value) Then
                  AddError(EState.EErrCashDeskCode, nbLine, GetRequired(rs.Fields("CashDeskCode").Value, cashDeskCode.Value))
               End If

               If cashDeskModelCode.Value <> Trim(rs.Fields("CashDeskModelCode").Value) Then
                  AddError(EState.EErrCashDeskModelCode, nbLine, GetRequired(rs.Fields("CashDeskModelCode").Value, cashDeskModelCode.Value))
               End If

               X.Value(nbLine, CADATE) = Trim(rs.Fields("AccountingDate").Value)
               X.Value(nbLine, CSTATUS) = CStr(rs.Fields("Status").Value)
               X.Value(nbLine, CCDATE) = CStr(rs.Fields("CreationDate").Value)
               X.Value(nbLine, CTURNOVER) = GDataGDGlobal_definst.GD.MainCurrency.FormatCurrWithoutCodeAlpha(rs.Fields("TurnOver").Value)
               ' The raw field value is added here, while the cell above shows the
               ' currency-formatted text.
               TurnOver = TurnOver + rs.Fields("TurnOver").Value

               ' Status is read as an integer so that its bits can be tested below.
               StatusCompletedInt = CInt(CStr(rs.Fields("Status").Value))

               ' In current mode only a status of exactly 1 is accepted; dated mode instead checks
               ' the position, bit 2, the accounting date against the folder, and the GAccount
               ' presence.
               If Not CSStopped Then
                  If StatusCompletedInt <> 1 Then
                     AddError(EState.EErrInvalidStatus, nbLine)
                  End If
               Else
                  If pos <> CShort(rs.Fields("PositionNumber").Value) Then
                     AddError(EState.EErrPositionNumber, nbLine, GetRequired(CStr(rs.Fields("PositionNumber").Value), CStr(pos)))
                  End If

                  ' For example, status 3 passes (3 And 2 = 2), while status 1 or 8 is flagged.
                  If (StatusCompletedInt And 2) <> 2 Then
                     AddError(EState.EErrInvalidStatus, nbLine)
                  End If

                  ' A date that differs from the folder name is flagged only when the status is
                  ' not exactly 1.
                  If Compatibility.VB6.Format(Trim(rs.Fields("AccountingDate").Value), "yyyymmdd") <> DirName And StatusCompletedInt <> 1 Then
                     AddError(EState.EErrAccountingDate, nbLine)
                  End If

                  ' verify if the file has already been loaded in the GAccount
                  If GGlobal.GADMI.IsCentral Then
                     ' Quotes in InternalRef are doubled to keep the SQL literal intact, so A'B is
                     ' sent as 'A''B'.
                     query = " SELECT *"
                     query = query & " FROM CashState as CS"
                     query = query & " WHERE InternalRef='" & Replace(Trim(rs.Fields("InternalRef").Value), "'", "''") & "'"

                     ab = GAccountGAGlobal_definst.GA.ExecuteQueryWithResult(query, rs1, nbrec)

                     If ab Then
                        X.Value(nbLine, CACCOUNT) = IIf(nbrec = 0, Marg, MessOld)

                        ' Status bit 8 must agree with GAccount: bit 8 set but no CashState row,
                        ' or bit 8 clear but a row found, is reported as an error.
                        If nbrec = 0 And (StatusCompletedInt And 8) = 8 Then
                           AddError(EState.EErrMissingInGAccount, nbLine)
                        End If

                        If nbrec > 0 And (StatusCompletedInt And 8) <> 8 Then
                           AddError(EState.EErrInGAccount, nbLine)
                        End If
                     End If
                  End If
               End If
            Else
               ' Covers both a failed query and a file whose SCashState table is empty.
               AddError(EState.EErrQueryFailed, nbLine)
            End If
         Else
            AddError(EState.EErrInitFailed, nbLine)
         End If
         ' nbLine is advanced for every matched file, including those that failed to open or
         ' query, so each file keeps its own row.
         nbLine = nbLine + 1
         filename = Dir()
         ' The database is disposed only after Dir() has moved to the next file name.
         db.Dispose()
      Loop

   End Sub

   '*****************************************************************************
   ' Format Info
   '*****************************************************************************
   Private Function formatInfo(ByRef File As String, ByRef Status As String, ByRef AccountingDate As String) As String
      ' Pads or truncates File to 25 characters and Status to 3, each followed by a space, so
      ' "AB", "1", "D" gives "AB" plus 23 spaces, a space, "1  ", a space and "D".
      formatInfo = Microsoft.VisualBasic.Left(File & Space(25), 25) & " " & Microsoft.VisualBasic.Left(Status & Space(3), 3) & " " & AccountingDate
   End Function

   '*****************************************************************************
   ' Uncodes filename
   '*****************************************************************************
   Private Sub UnCodeFileName(ByRef FileName As String, ByRef Company As GBString, ByRef UserCode As GBString, ByRef CashDeskModelCode As GBString, _
                              ByRef CashDeskCode As GBString, ByRef pos As Short)

      Dim GBasicFile As GBasicFile = New GBasicFile

      ' A name with exactly three hyphens, such as "A-B-C-D.mdb", is rewritten as its prefix plus
      ' "-0" and its extension before decoding; a name with four, such as "A-B-C-D-E.mdb", is
      ' decoded as it stands.
      If CountSubstring(FileName, "-") = 3 Then
         ' GAccount Analyser
         GBasicFile.Path = GetCompanyPath() & "\" & FileName
         GSaleGSLGlobal_definst.GSL.UnCodeFileName(GBasicFile.GetPrefix & "-0" & "." & GBasicFile.GetExtension(), Company, UserCode, CashDeskModelCode, CashDeskCode, pos)
      Else
         ' Cash station Analyser 
         GSaleGSLGlobal_definst.GSL.UnCodeFileName(FileName, Company, UserCode, CashDeskModelCode, CashDeskCode, pos)
      End If

   End Sub

   '*****************************************************************************
   ' Press cmdDelete button
   '*****************************************************************************
   Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click

      Dim GBasicFile As GBasicFile
      Dim OpResult As Boolean
      Dim MessageType As GUI.GDeclaration.ETypeMessageBox

      GBasicFile = New GBasicFile

      ' Acts only when the user confirms with Yes; nothing happens on any other answer.
      If GMessageBox.Display(MessageType) = MsgBoxResult.Yes Then

         Cursor = Cursors.WaitCursor

         GBasicFile.Path = getCurrentFile()
         OpResult = GBasicFile.Delete()

         ' The list is reloaded even if the delete failed, so the grid always matches the disk
         ' before the error is shown.
         LoadAllFiles()

         Cursor = Cursors.[Default]

         If Not OpResult Then
            Call GErrorMessage.Display(GBasicGBGlobal_definst.GB.Error, True, "")
         End If

      End If
   End Sub

   '*****************************************************************************
   ' Press cmdOpen button
   '*****************************************************************************
   Private Sub cmdOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOpen.Click
      ' Any failure to start Access is ignored; MSAccessPath comes from the registry in Load,
      ' which enables cmdOpen only when that read succeeded, and the file path is quoted so that
      ' spaces survive.
      On Error Resume Next
      Shell(MSAccessPath & " """ & getCurrentFile() & """", AppWinStyle.NormalFocus, False, -1)
   End Sub

   '*****************************************************************************
   ' Press cmdRefresh button
   '*****************************************************************************
   Private Sub cmdRefresh_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRefresh.Click
      Cursor = Cursors.WaitCursor
      LoadAllFiles()
      Cursor = Cursors.[Default]
   End Sub

   Private Sub cmdSearch_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSearch.Click

      Dim OpenFileDialog As OpenFileDialog = New OpenFileDialog

      ' The dialog accepts only an existing file, and UpdateContext then enables Analyse on the
      ' file tab because txtFilePath is no longer empty.
      With OpenFileDialog
         .FileName = txtFilePath.Text
         .Filter = "*.mdb|*.mdb"
         .ShowReadOnly = False
         .CheckFileExists = True
         .CheckPathExists = True
         If .ShowDialog <> DialogResult.OK Then Exit Sub

         txtFilePath.Text = .FileName

      End With

      UpdateContext()

   End Sub

   '*****************************************************************************
   ' DoubleClick on lstDates
   '*****************************************************************************
   Private Sub lstDates_DoubleClick(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles lstDates.DoubleClick
      ' Acts like Refresh only while the period fields are valid, which is when cmdRefresh is
      ' enabled.
      If cmdRefresh.Enabled Then
         cmdRefresh_Click(cmdRefresh, New EventArgs())
      End If
   End Sub

   '*****************************************************************************
   ' Press cmdSaveAs button
   '*****************************************************************************
   Private Sub cmdSaveAs_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSaveAs.Click

      Dim basicFile As New GBasicFile
      basicFile.Path = getCurrentFile()
      Dim SaveFileDialog As New SaveFileDialog

      With SaveFileDialog
         .FileName = basicFile.GetName()
         .Filter = GGlobal.MMessage.FindMessage(3, EfrmCSAnalyserList.ECashStateFile) & " (*.mdb)|*.mdb"
         .CheckPathExists = True
         .OverwritePrompt = True
         If .ShowDialog = DialogResult.OK Then
            ' Saving onto the source path, compared case-insensitively, is skipped so that a file
            ' is never copied onto itself.
            If .FileName.Equals(basicFile.Path, StringComparison.OrdinalIgnoreCase) Then
               Exit Sub
            End If
            If Not basicFile.Copy(.FileName, False) Then
               Call GErrorMessage.Display(GBasicGBGlobal_definst.GB.Error, True, "")
            End If
         End If
      End With

   End Sub

   '*****************************************************************************
   ' Press cmdZipAs button
   '*****************************************************************************
   Private Sub cmdZipAs_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdZipAs.Click

      Dim opResult As Boolean
      Dim ZipFile As GCollectionString
      Dim File As String

      File = getCurrentFile()


      Dim SaveFileDialog As New SaveFileDialog
      With SaveFileDialog
         ' The suggested archive name is the file's base name with ".zip", and the same-path test
         ' below keeps the source from being overwritten.
         .FileName = System.IO.Path.GetFileNameWithoutExtension(File) & ".zip"
         .Filter = GGlobal.MMessage.FindMessage(3, EfrmCSAnalyserList.EZipFile) & " (*.zip)|*.zip"
         .FilterIndex = 1
         .OverwritePrompt = True
         .CheckPathExists = True
         If .ShowDialog <> DialogResult.OK Then
            Exit Sub
         End If
      End With

      If File.Equals(SaveFileDialog.FileName, StringComparison.OrdinalIgnoreCase) Then
         Exit Sub
      End If

      Cursor = Cursors.WaitCursor

      ZipFile = New GCollectionString
      ' The archive holds only the single current file.
      ZipFile.Add(File, Nothing, Nothing, Nothing)

      opResult = GBasicGBGlobal_definst.GB.ZIPFiles("", ZipFile, SaveFileDialog.FileName, False, True, False, "", "", EZipFactor.EZipNormal, False)

      Cursor = Cursors.Default

      If Not opResult Then
         Call GErrorMessage.Display(GBasicGBGlobal_definst.GB.Error, True, "")
      End If

   End Sub

   '*****************************************************************************
   ' Form activation
   '*****************************************************************************
   Private Sub frmCSAnalyserList_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

      Dim ab As Boolean
      Dim GRegistry As GRegistry = New GRegistry
      Dim GBString As GBString = New GBString

      ' Both date fields start empty, matching the current mode that LoadDates selects.
      mskEndDate.Text = GUIGUIGlobal_definst.GU.NODATE
      mskStartDate.Text = GUIGUIGlobal_definst.GU.NODATE

      nbErr = 0

      InitTDBGrid()

      LoadMessage()
      ' Selecting the first entry inside LoadDates raises lstDates.SelectedIndexChanged, which
      ' loads the grid for the first time.
      LoadDates()

      TDBGrid.Splits(0).DisplayColumns(CSTATE).Visible = False
      TDBGrid.Splits(0).DisplayColumns(CTURNOVER).Style.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Far
      TDBGrid.Splits(0).DisplayColumns(CSTATUS).Style.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Far
      TDBGrid.Splits(0).DisplayColumns(CCOMMENT).AllowSizing = False

      ' Looks for the accesible path.
      ' This registry is created with MS Access program.
      With GRegistry
         ' Reads the default value of the registered MSACCESS.EXE open command.
         .Hkey = HKEY_REGISTRY.HKEY_LOCAL_MACHINE
         .Path = "SOFTWARE\Classes\Applications\MSACCESS.EXE\shell\open\command"
         ab = .ReadString("", MSAccessPath)
      End With

      If ab Then
         cmdOpen.Enabled = True
         GBString.Value = MSAccessPath
         ' Cuts the command after the last "MSAccess.exe", compared case-insensitively, so
         ' "C:\Prog\MSACCESS.EXE /x %1" becomes "C:\Prog\MSAccess.exe".
         MSAccessPath = Microsoft.VisualBasic.Left(GBString.Value, GBString.LastPosition("MSAccess.exe", CompareMethod.Text) - 1) & "MSAccess.exe"
      End If

      ' Open, Delete and Save As are visible only to admins, and non-admins also lose
      ' _SSTab_TabPage1.
      cmdOpen.Visible = GGlobal.GADMI.Cashier.IsAdmin()
      cmdDelete.Visible = GGlobal.GADMI.Cashier.IsAdmin()
      cmdSaveAs.Visible = GGlobal.GADMI.Cashier.IsAdmin()

      ' Tab Navigation is possible only for admin
      If Not GGlobal.GADMI.Cashier.IsAdmin() Then
         SSTab.TabPages.Remove(_SSTab_TabPage1)
      End If

   End Sub

   '*****************************************************************************
   ' Form unloading
   '*****************************************************************************
   Private Sub frmCSAnalyserList_Closed(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles Me.Closed
      ' Drops the references held by the form once it has closed.
      CompanyCode = Nothing
      X = Nothing
   End Sub

   Private Sub mskEndDate_Change(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mskEndDate.Change
      UpdateContext()
   End Sub

   Private Sub mskStartDate_Change(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mskStartDate.Change
      UpdateContext()
   End Sub

   '*****************************************************************************
   ' Tab changed
   '*****************************************************************************
   Private Sub SSTab_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SSTab.SelectedIndexChanged

      Static PrevIndex As Short = SSTab.SelectedIndex

      ' Switching to the file tab blanks every status strip text, since those counts and totals
      ' describe the list.
      If SSTab.SelectedIndex = TABFILE Then
         ' reset status line
         Dim item As ToolStripItem
         For Each item In MyStatusStrip.Items
            item.Text = ""
         Next
      End If

      PrevIndex = SSTab.SelectedIndex

      UpdateContext()

   End Sub

   '*****************************************************************************
   ' Double Click on TrueDBGrid
   '*****************************************************************************
   Private Sub TDBGrid_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles TDBGrid.DoubleClick
      ' Analyse is triggered only when UpdateContext has enabled it, so double-clicking a row that
      ' failed to open does nothing.
      If cmdAnalyse.Enabled Then
         cmdAnalyse_Click(cmdAnalyse, New EventArgs())
      End If
   End Sub

   '*****************************************************************************
   ' Fetch CellStyle event on TrueDBGrid
   '*****************************************************************************
   Private Sub TDBGrid_FetchCellStyle(ByVal eventSender As System.Object, ByVal eventArgs As C1.Win.C1TrueDBGrid.FetchCellStyleEventArgs) Handles TDBGrid.FetchCellStyle
      Dim row As Short

      ' The grid row index is used directly as the row of X, which holds because LoadAllFiles
      ' binds X to the grid.
      row = eventArgs.Row
      If X.Value(row, CSTATE) <> EState.EErrNone Then
         eventArgs.CellStyle.ForeColor = Color.Red
      End If

   End Sub


   '*****************************************************************************
   ' Row changed
   '*****************************************************************************
   Private Sub TDBGrid_RowColChange(ByVal eventSender As System.Object, ByVal eventArgs As C1.Win.C1TrueDBGrid.RowColChangeEventArgs) Handles TDBGrid.RowColChange
      UpdateContext()
   End Sub

   '*****************************************************************************
   ' List Box selection change
   '*****************************************************************************
   Private Sub lstDates_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstDates.SelectedIndexChanged

      Dim StartDate As New GBDate
      Dim Datetmp As String
      ' Index 0 is the "current" entry; any dated entry sets CSStopped.
      CSStopped = Not lstDates.GetSelected(0)

      If CSStopped Then
         ' Dated entries read "yyyy mm dd", so the year is characters 1 to 4, the month 6 to 7 and
         ' the day 9 to 10.
         Datetmp = Trim(Compatibility.VB6.GetItemString(lstDates, lstDates.SelectedIndex))
         Datetmp = DateSerial(CInt(Microsoft.VisualBasic.Left(Datetmp, 4)), CInt(Mid(Datetmp, 6, 2)), CInt(Microsoft.VisualBasic.Right(Datetmp, 2)))
         StartDate.Value = CDate(Datetmp)
         ' Start and end are set to the same day, so only that day's folder is loaded.
         mskStartDate.Text = StartDate.DateFormatString
         mskEndDate.Text = StartDate.DateFormatString
      Else
         mskStartDate.Text = GUIGUIGlobal_definst.GU.NODATE
         mskEndDate.Text = GUIGUIGlobal_definst.GU.NODATE
      End If

      Cursor = Cursors.WaitCursor
      LoadAllFiles()
      Cursor = Cursors.Default

      UpdateContext()

   End Sub

   '*****************************************************************************
   ' Return company path
   '*****************************************************************************
   Private Function GetCompanyPath() As String
      ' With CompanyCode "ABC" this gives "<GPath>\DB\ABC".
      GetCompanyPath = GBasicGBGlobal_definst.GB.GPath & "\DB\" & CompanyCode.Value
   End Function

   '*****************************************************************************
   ' Load dates list
   '*****************************************************************************
   Private Sub LoadDates()

      Dim DateStr As String = ""
      Dim Directory As GDirectory = New GDirectory
      Dim Find As Boolean
      Dim i As Short

      lstDates.Items.Clear()
      lstSorted.Items.Clear()

      Directory.Root = GetCompanyPath()

      ' Only subfolders whose names are eight digits are kept, shown as "#### ## ##", so
      ' "12345678" becomes "1234 56 78".
      Find = Directory.FindFirstSubDirectoryWithoutPath(DateStr)

      Do While Find
         If Len(DateStr) = 8 And IsNumeric(DateStr) Then
            lstSorted.Items.Add(Compatibility.VB6.Format(DateStr, "#### ## ##"))
         End If
         Find = Directory.FindNextSubDirectoryWithoutPath(DateStr)
      Loop

      ' The "current" entry is always first; the folder entries follow, read back from last to
      ' first, so lstDates lists them in the reverse of lstSorted's order.
      lstDates.Items.Add(GGlobal.MMessage.FindMessage(3, EfrmCSAnalyserList.ECurrent))

      For i = lstSorted.Items.Count - 1 To 0 Step -1
         DateStr = Compatibility.VB6.GetItemString(lstSorted, i)
         lstDates.Items.Add(DateStr)
      Next

      ' The first entry is always present here, so the "current" entry is selected, which triggers
      ' a load.
      If lstDates.Items.Count > 0 Then
         lstDates.SetSelected(0, True)
      End If

   End Sub

   '*****************************************************************************
   ' Load messages
   '*****************************************************************************
   Private Sub LoadMessage()

      ' Fills every caption from the message catalogue, so the UI language follows
      ' GGlobal.MMessage and the GUI translator.
      Text = GGlobal.MMessage.FindMessage(3, EfrmCSAnalyserList.ETitle)

      cmdOpen.Text = GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(EGGUIDglobalMessages.gmOpen)
      cmdClose.Text = GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(EGGUIDglobalMessages.gmClose)
      cmdDelete.Text = GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(EGGUIDglobalMessages.gmDelete)
      cmdSaveAs.Text = GGlobal.MMessage.FindMessage(3, EfrmCSAnalyserList.EcmdSaveAs) & "..."
      cmdZipAs.Text = GGlobal.MMessage.FindMessage(3, EfrmCSAnalyserList.EcmdZipAs) & "..."
      cmdAnalyse.Text = GGlobal.MMessage.FindMessage(3, EfrmCSAnalyserList.EcmdAnalyse)
      lblStartDate.Text = GGlobal.MMessage.FindMessage(3, EfrmCSAnalyserList.ElblStartDate)
      lblEndDate.Text = GGlobal.MMessage.FindMessage(3, EfrmCSAnalyserList.ElblEndDate)
      cmdRefresh.Text = GGlobal.MMessage.FindMessage(3, EfrmCSAnalyserList.EcmdRefresh)
      TDBGrid.Columns(CCOMMENT).Caption = GGlobal.MMessage.FindMessage(3, EfrmCSAnalyserList.ECCOMMENT)
      TDBGrid.Columns(CADATE).Caption = GGlobal.MMessage.FindMessage(3, EfrmCSAnalyserList.ECADATE)
      TDBGrid.Columns(CSTATUS).Caption = GGlobal.MMessage.FindMessage(3, EfrmCSAnalyserList.ECSTATUS)
      TDBGrid.Columns(CFILE).Caption = GGlobal.MMessage.FindMessage(3, EfrmCSAnalyserList.ECFILE)
      TDBGrid.Columns(CCDATE).Caption = GGlobal.MMessage.FindMessage(3, EfrmCSAnalyserList.ECCDATE)
      TDBGrid.Columns(CTURNOVER).Caption = GGlobal.MMessage.FindMessage(3, EfrmCSAnalyserList.ECTURNOVER)
      TDBGrid.Columns(CACCOUNT).Caption = GGlobal.MMessage.FindMessage(3, EfrmCSAnalyserList.ECACCOUNT)

      SSTab.TabPages.Item(TABLIST).Text = GGlobal.MMessage.FindMessage(3, EfrmCSAnalyserList.ETabList)
      SSTab.TabPages.Item(TABFILE).Text = GGlobal.MMessage.FindMessage(3, EfrmCSAnalyserList.ETabFile)
      lblFilePath.Text = GGlobal.MMessage.FindMessage(3, EfrmCSAnalyserList.ElblFilePath)

   End Sub

   '*****************************************************************************
   ' Update context mode
   '*****************************************************************************
   Private Sub UpdateContext()

      Dim bFileArchived As Boolean
      Dim nb As Integer

      ' An empty status, or one without bit 8, counts as not archived; for example status 9 has
      ' bit 8 (9 And 8 = 8), which disables Delete.
      If TDBGrid.Columns(CSTATUS).Text = "" OrElse (CInt(TDBGrid.Columns(CSTATUS).Text) And 8) <> 8 Then
         nb = 0
      Else
         nb = 1
      End If

      bFileArchived = (nb <> 0)

      cmdDelete.Enabled = nbLine > 0 And Not bFileArchived
      cmdSaveAs.Enabled = nbLine > 0

      ' On the list tab, Analyse needs at least one row and a current row whose state text is not
      ' CStr(EErrInitFailed); on the file tab it needs a non-empty path.
      cmdAnalyse.Enabled = (SSTab.SelectedIndex = TABLIST And nbLine > 0 And TDBGrid.Columns(CSTATE).Text <> CStr(EState.EErrInitFailed)) Or _
                           (SSTab.SelectedIndex = TABFILE And txtFilePath.Text <> "")

      ' Refresh is allowed only when IsPeriodFieldValid accepts both date fields, which also
      ' recolours their labels.
      cmdRefresh.Enabled = IsPeriodFieldValid(mskStartDate.Text, mskEndDate.Text, lblStartDate, lblEndDate)

      ' The date fields and the period button are usable only in dated mode.
      mskStartDate.GEnabled = CSStopped
      mskEndDate.GEnabled = CSStopped
      cmdPeriod.Enabled = CSStopped

   End Sub

   '*****************************************************************************
   ' Add error to the grid
   '*****************************************************************************
   Private Sub AddError(ByRef State As EState, ByRef i As Integer, Optional ByRef Comment As String = "")
      ' Only the first error's comment is kept, but the state is overwritten each time; a
      ' user-code mismatch followed by a cash-desk mismatch leaves the user-code comment with
      ' state EErrCashDeskCode.
      If X.Value(i, CSTATE) = CStr(EState.EErrNone) Then
         X.Value(i, CCOMMENT) = GGlobal.MMessage.FindMessage(4, CShort(State)) & Comment
      End If
      X.Value(i, CSTATE) = State
      nbErr = nbErr + 1
   End Sub

   '*****************************************************************************
   ' Replace hard coded message
   '*****************************************************************************
   Private Function GetRequired(ByVal Value As String, ByVal RequiredValue As String) As String
      ' With Value " U2 " and RequiredValue "U1" this returns " (=U2 ; U1 " followed by the
      ' ERequired text and ")".
      GetRequired = " (=" & Trim(Value) & " ; " & RequiredValue & " " & GGlobal.MMessage.FindMessage(3, EfrmCSAnalyserList.ERequired) & ")"
   End Function

   '*****************************************************************************
   ' Count Files in Directory(ies)
   '*****************************************************************************
   Private Function GetFilesCount(ByVal path As String, ByVal startDate As GBDate, ByVal endDate As GBDate) As Integer

      ' Sets the progress bar maximum for dated mode by counting "*-*-*-*-*.mdb" files in every
      ' eight-digit subfolder whose date lies within the period, ends included.
      Dim iDate As New GBDate
      Dim DateStr As String
      Dim directoryInfo As IO.DirectoryInfo
      GetFilesCount = 0

      For Each directory As String In System.IO.Directory.GetDirectories(path)
         directoryInfo = New IO.DirectoryInfo(directory)

         DateStr = directoryInfo.Name
         If Len(DateStr) = 8 And IsNumeric(DateStr) Then
            iDate.Value = GetDateFromDir(DateStr)
            If iDate.IsSupOrEgalTo(startDate) And iDate.IsInfOrEgalTo(endDate) Then
               GetFilesCount = GetFilesCount + System.IO.Directory.GetFiles(directory, "*-*-*-*-*.mdb").Length
            End If
         End If
      Next directory
   End Function

   '*****************************************************************************
   ' Load all the files
   '*****************************************************************************
   Private Sub LoadAllFiles()

      Dim Directory As GDirectory = New GDirectory
      Dim DateStr As String
      Dim StartDate, EndDate As New GBDate
      Dim dbDate As GBDate
      Dim Find As Boolean

      dbDate = New GBDate

      DateStr = ""

      ' Resetting nbLine, nbErr, X and TurnOver before loading keeps earlier results out of the
      ' counts and totals.
      nbLine = 0
      nbErr = 0
      X = New GXArray
      ' An upper bound of -1 leaves X with zero rows until LoadDateFiles adds some.
      X.Redim(0, nbLine - 1, CPATH, CCOMMENT)

      TDBGrid.MoveFirst()
      TurnOver = 0
      MyToolStripProgressBar.Value = 0

      ' Dated mode converts the masked texts with CDate, which is valid only because UpdateContext
      ' enables Refresh after IsPeriodFieldValid accepts them.
      If CSStopped Then
         StartDate.Value = CDate(mskStartDate.Text)
         EndDate.Value = CDate(mskEndDate.Text)
         Directory.Root = GetCompanyPath()
         MyToolStripProgressBar.Maximum = GetFilesCount(Directory.Root, StartDate, EndDate)
         Find = Directory.FindFirstSubDirectoryWithoutPath(DateStr)
         ' Each eight-digit subfolder whose date lies within the period, ends included, is passed
         ' to LoadDateFiles, which adds to the same X.
         Do While Find
            If Len(DateStr) = 8 And IsNumeric(DateStr) Then
               dbDate.Value = GetDateFromDir(DateStr)
               If dbDate.IsSupOrEgalTo(StartDate) And dbDate.IsInfOrEgalTo(EndDate) Then
                  LoadDateFiles(Directory.Root & "\" & DateStr) ' Mode Simple
               End If
            End If
            Find = Directory.FindNextSubDirectoryWithoutPath(DateStr)
         Loop
      Else
         ' Mode CS
         MyToolStripProgressBar.Maximum = System.IO.Directory.GetFiles(GetCompanyPath(), "*-*-*-*.mdb").Length
         LoadDateFiles(GetCompanyPath())
      End If

      With ToolStripStatusLabelError
         ' The error label shows an icon and the count only when at least one AddError call
         ' happened during this load.
         If nbErr > 0 Then
            .Image = ImageList.Images(0)
            .Text = GGlobal.MMessage.FindMessage(3, EfrmCSAnalyserList.EErrFound) & " (" & nbErr & ")"
         Else
            .Image = Nothing
            .Text = ""
         End If
      End With

      ToolStripStatusLabelCS.Text = GGlobal.MMessage.FindMessage(3, EfrmCSAnalyserList.ECSNumber) & " : " & CStr(nbLine)
      ToolStripStatusLabelTurnOver.Text = GGlobal.MMessage.FindMessage(3, EfrmCSAnalyserList.ETotalTurnOver) & " : " & GDataGDGlobal_definst.GD.MainCurrency.FormatCurr(TurnOver)
      MyToolStripProgressBar.Value = 0

      ' Binding after all folders are read shows the complete set of rows at once.
      X.BindToGrid(TDBGrid)
      TDBGrid.Refresh()

   End Sub

   '*****************************************************************************
   ' Verify if the start and end period
   ' are valid field and change background color of label fields
   ' then return True if the two are valid, else return false
   ' Or Start Date = End Date = "__/__/____"
   ' In Detail mode, Start Date AND End Date CAN be "__/__/____"
   '*****************************************************************************
   Private Function IsPeriodFieldValid(ByRef StartField As String, ByRef EndField As String, ByRef lblStart As Object, ByRef lblEnd As Object) As Boolean

      Dim StartDate As New GBDate
      Dim EndDate As New GBDate
      Dim ab As Boolean = True
      ' A field is valid if it holds a valid date, or if it is empty (NODATE) while in current
      ' mode; IsFieldValid also recolours its label.
      ab = ab And GUIGUIGlobal_definst.GU.IsFieldValid((GUIGUIGlobal_definst.GU.IsDateFieldValid(StartField) Or ((StartField = GUIGUIGlobal_definst.GU.NODATE) And Not CSStopped)), lblStart)
      ab = ab And GUIGUIGlobal_definst.GU.IsFieldValid((GUIGUIGlobal_definst.GU.IsDateFieldValid(EndField) Or ((EndField = GUIGUIGlobal_definst.GU.NODATE) And Not CSStopped)), lblEnd)
      ' In dated mode with both dates filled, the start must not be after the end; otherwise both
      ' labels are recoloured and Refresh stays disabled.
      If ab And (StartField <> GUIGUIGlobal_definst.GU.NODATE And EndField <> GUIGUIGlobal_definst.GU.NODATE And CSStopped) Then
         StartDate.Value = CDate(StartField)
         EndDate.Value = CDate(EndField)
         ab = StartDate.IsInfOrEgalTo(EndDate)
         GUIGUIGlobal_definst.GU.IsFieldValid(ab, lblStart)
         GUIGUIGlobal_definst.GU.IsFieldValid(ab, lblEnd)
      End If
      IsPeriodFieldValid = ab

   End Function

   Private Function GetDateFromDir(ByRef Directory As String) As Date
      ' Reads "yyyymmdd" as year = characters 1 to 4, month = 5 to 6 and day = 7 to 8; DateSerial
      ' rolls an out-of-range month or day forward, so month 13 becomes January of the next year.
      GetDateFromDir = DateSerial(CInt(Microsoft.VisualBasic.Left(Directory, 4)), CInt(Mid(Directory, 5, 2)), CInt(Microsoft.VisualBasic.Right(Directory, 2)))
   End Function

   Private Sub cmdPeriod_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPeriod.Click

      Dim cancel As New GBBoolean
      Dim StartDate, EndDate As New GBDate

      ' ShowPeriod fills both dates and the cancel flag; the list is reloaded only if the dialog
      ' was not cancelled.
      GUIGeskiGUIGlobal_definst.GUG.ShowPeriod(StartDate, EndDate, cancel)

      If Not cancel.Value Then
         Refresh()
         mskStartDate.Text = StartDate.DateFormatString()
         mskEndDate.Text = EndDate.DateFormatString()
         Cursor = Cursors.WaitCursor
         LoadAllFiles()
         Cursor = Cursors.Default
      End If

   End Sub

   Private Sub InitTDBGrid()
      ' The path column is hidden, but getCurrentFile still reads it from the current row.
      TDBGrid.Splits(0).DisplayColumns(CPATH).Visible = False
   End Sub

   ''' <summary>
   ''' Counts non-overlapping matches, because each search restarts after the previous match, so
   ''' "A-B-C-D.mdb" with "-" gives 3 and "aaa" with "aa" gives 1; an empty Substring gives 0.
   ''' </summary>
   Function CountSubstring(ByRef Value As String, ByRef Substring As String, Optional ByRef Compare As Microsoft.VisualBasic.CompareMethod = CompareMethod.Binary) As Integer
      Dim r, OldR As Integer

      r = 0
      If Substring <> "" Then
         OldR = 1
         r = 0
         Do
            OldR = InStr(OldR, Value, Substring, Compare)
            If OldR = 0 Then Exit Do

            r = r + 1
            OldR = OldR + Len(Substring)
         Loop
         CountSubstring = r
      Else
         CountSubstring = r
      End If

   End Function

   Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
      ' Hides the total turnover label in the status strip.
      ToolStripStatusLabelTurnOver.Visible = False
   End Sub
End Class
