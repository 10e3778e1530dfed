' Manages a season's data on disk: creating it from model templates or from another season, moving
' its INI, DB, Secteurs, History and Transmission\UserModel folders between the season's own
' folder and the current working path, and deleting it. After a move or activation, the GPath
' setting, the season DSNs and the shared-DB DSNs are repointed in that order, each step only if
' the one before it succeeded. Databases listed in the ProtectedDB section are saved to a temp
' folder before a move and copied back afterwards, so the clean-and-copy does not replace them.
' Invoicing data is copied either as per-subfolder GInvoicing.mdb files or, when invoicing uses
' SQL, by filling a template mdb through a temporary DSN.
Option Strict Off
Option Explicit On
Imports GBasic
Imports GData
Imports Microsoft.VisualBasic.FileIO
Imports GBasicCS
Public Class GMFileSeason
#Region "Enumerations"
    ''' <summary>
    ''' Message ids passed to FindMessage with group 1; each message id is followed by the id of its
    ''' title.
    ''' </summary>
    Private Enum ELabel
        EmsgSeasonNotDelete = 2
        EmsgSeasonNotDeleteTitle = 3

        EmsgSaveTmpAdmin = 4
        EmsgSaveTmpAdminTitle = 5
        
        EmsgSeasonNotSaved = 6
        EmsgSeasonNotSavedTitle = 7

    End Enum

#End Region

    '---------------------------------------------------------
    ' Delete the directory and all files inside
    '---------------------------------------------------------
    Public Function Delete(ByRef season As GSeason) As Boolean
        ' The result starts False and only becomes True through a successful directory delete or
        ' the user's answer below.
        Delete = False
        LogFile.Log(TraceLevel.Info, String.Format("Delete season data ({0})", season.Code.Value))

        ' Delete the data directory
        If (IsSeasonAccessible(season, False)) Then
            ' The season folder is path\Code; the accessibility test here skips the DB and INI
            ' subfolder check, so a partly built season can still be removed.
            Delete = GGlobal.DeleteAllDirectory(season.path.Value & "\" & season.Code.Value)
        End If

        ' Local INI and DB data under GLocalPath is removed only after the season folder itself
        ' was deleted.
        If Delete Then
            ' Delete local data
            GGlobal.DeleteAllDirectory(GB.GLocalPath & "\LocalINI\" & season.Code.Value)
            GGlobal.DeleteAllDirectory(GB.GLocalPath & "\LocalDB\" & season.Code.Value)
        Else
            ' an update may be running on the season
            Select Case MsgBox(GGlobal.MMessage.FindMessage(1, ELabel.EmsgSeasonNotDelete), MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.YesNo Or MsgBoxStyle.Question, GGlobal.MMessage.FindMessage(1, ELabel.EmsgSeasonNotDeleteTitle))
                ' No is the default button; it returns False and leaves both the season folder and
                ' the local data in place.
                Case MsgBoxResult.No
                    Exit Function
                ' Any other answer reports success although nothing on disk was deleted.
                Case Else
                    Delete = True
            End Select
        End If

    End Function

    ''' <summary>
    ''' Makes the season current by moving its data into GCurrentPath and deleting the old root,
    ''' then, for an active season, repointing GPath, the season DSNs and the shared DSNs at the
    ''' shared path.
    ''' </summary>
    Public Function SetCurrent(ByRef season As GSeason) As Boolean
        Dim path As String = season.GetDataPath
        SetCurrent = True

        ' Compared case-insensitively, so "C:\Data" and "c:\data" count as the same folder. If
        ' source and destination were equal, MoveSeason would clean the destination before copying
        ' and so remove the source.
        If UCase(path) <> UCase(GB.GCurrentPath) Then
            'Move to the new directory
            SetCurrent = MoveSeason(season, GB.GCurrentPath, True, False)
        End If

        ' An inactive season skips the path and DSN changes and returns only the move result.
        If season.isActive Then
            If SetCurrent Then
                SetCurrent = ChangeGPath(GB.GCurrentPath)
            End If
            If SetCurrent Then
                SetCurrent = ChangeDSN(season.Code.Value, GB.GCurrentPath)
            End If
            If SetCurrent Then
                SetCurrent = ChangeDSN_SharedDB(GData.GD.GSharedPath)
            End If
        End If


    End Function
    ''' <summary>
    ''' Reverse of SetCurrent: resets shared data, handles shift files, moves the data from the
    ''' current path back to the season folder and, for an active season, points GPath and all DSNs
    ''' at that folder.
    ''' </summary>
    Public Function CloseCurrent(ByRef season As GSeason, ByRef clearAllCS As Boolean) As Boolean
        Dim dst As String

        GSL.ConnectDB()
        ' The reset result is only logged; the return value is replaced by the move result further
        ' down.
        CloseCurrent = GSL.ResetSharedDB(True)
        GSL.DisconnectDB()
        LogFile.LogStatus(TraceLevel.Info, "Reset shared data", CloseCurrent)

        ' Delete Shift files
        ClearCashStates(clearAllCS)

        ' The destination is the season's own folder, path\Code.
        dst = season.path.Value & "\" & season.Code.Value
        ' The current path folder is kept (deleteRoot False) but its five data subfolders are
        ' removed (deleteRootContent True).
        CloseCurrent = MoveSeason(season, dst, False, True)

        If season.isActive Then
            If CloseCurrent Then
                CloseCurrent = ChangeGPath(season.path.Value & "\" & season.Code.Value)
            End If
            If CloseCurrent Then
                CloseCurrent = ChangeDSN(season.Code.Value, season.path.Value & "\" & season.Code.Value)
            End If
            If CloseCurrent Then
                ' Unlike SetCurrent, the shared DSNs follow the season folder rather than
                ' GData.GD.GSharedPath.
                CloseCurrent = ChangeDSN_SharedDB(season.path.Value & "\" & season.Code.Value)
            End If
        End If

    End Function

    ''' <summary>
    ''' Builds a new season folder from the ModelINI and ModelDB templates, writes the current
    ''' language, removes the copied BrilaRix and GUIAdmin files and writes the label and code into
    ''' GSeason.ini.
    ''' </summary>
    Public Function Create(ByRef season As GSeason) As Boolean
        LogFile.Log(TraceLevel.Info, "Create season data")
        ' If the folder cannot be created nothing else is done and False is returned.
        Create = GBasic.GB.MakeDirectory(season.path.Value & "\" & season.Code.Value)

        If Create Then
            ' Copy models
            GGlobal.CopyAllDirectory(GBasic.GB.G7Path & "\ModelINI", season.path.Value & "\" & season.Code.Value & "\INI")
            GGlobal.CopyFilesInDirectory(GBasic.GB.G7Path & "\ModelDB", season.path.Value & "\" & season.Code.Value & "\DB", "*.mdb")

            ' Update language
            LogFile.Log(TraceLevel.Verbose, String.Format("Update Language ({0})", GBasic.GB.Language))
            ' GB.Config is initialised on the new season's ini\GBasic.ini, so the language write
            ' lands in that file.
            GBasic.GB.Config.Init(GBasic.GB.ConcatDirectoryFile(season.path.Value & "\" & season.Code.Value, "ini\GBasic.ini"))
            GBasic.GB.Config.WriteString("Database", "Language", GBasic.GB.Language)
            ' The BrilaRix and GUIAdmin files copied from the models are removed from the new
            ' season.
            GGlobal.DeleteFile(season.path.Value & "\" & season.Code.Value & "\INI\BrilaRix.ini")
            GGlobal.DeleteFile(season.path.Value & "\" & season.Code.Value & "\INI\GUIAdmin.ini")
            GGlobal.DeleteFile(season.path.Value & "\" & season.Code.Value & "\DB\BrilaRix.mdb")

            ' This also sets GB.ActiveSeasonLabel to the new season's label when it is active.
            UpdateGSeasonINI(season, True)

        End If

    End Function

    ' Delete the current shift file
    Private Function ClearCashStates(ByRef clearAll As Boolean) As Boolean
        ' Walks the subdirectories of GCurrentPath\DB; each one is passed to DeleteDirInDirectory
        ' only when clearAll is set, otherwise the walk has no effect and True is returned.
        Dim tmp As New GDirectory
        Dim exist As Boolean
        Dim tmpString As String = ""

        ' Any runtime error jumps to the handler, which returns False and records the class and
        ' method in GADMI.Error.
        On Error GoTo ErrorHandler
        ' Clear shift files
        If clearAll Then
            LogFile.Log(TraceLevel.Info, "Clear shift files")
        End If
        tmp.Root = GB.GCurrentPath & "\DB"
        exist = tmp.FindFirstSubDirectory(tmpString)
        Do While exist
            If clearAll Then
                GGlobal.DeleteDirInDirectory(tmpString)
            End If
            exist = tmp.FindNextSubDirectory(tmpString)
        Loop

        ' Returning here keeps the success path from falling into the handler.
        Return True
ErrorHandler:
        ClearCashStates = False
        GGlobal.GADMI.Error.Class = "GMFileSeason"
        GGlobal.GADMI.Error.Method = "ClearCashStates"
        GGlobal.GADMI.Error.Info = ""

    End Function

    ''' <summary>
    ''' Copies the season's data folders from its current data path to dest, then removes the old
    ''' data; protected databases are saved first and restored last on both the success and the
    ''' failure path.
    ''' </summary>
    Public Function MoveSeason(ByRef season As GSeason, ByRef dest As String, ByRef deleteRoot As Boolean, ByVal deleteRootContent As Boolean) As Boolean

        Dim root As String = season.GetDataPath()
        Dim tmpDir As String = ""
        Dim protectedFiles As Generic.List(Of String)

        MoveSeason = True

        ' Test if season directory is accessible
        If (MoveSeason) Then
            ' The source must have its DB and INI subfolders.
            MoveSeason = IsSeasonAccessible(season, True)
        End If
        ' Test if the dest is in the same drive
        If (MoveSeason) Then
            ' Despite the comment above, this tests that the destination drive is reachable and
            ' writable, asking for the disk when needed; remote drives pass without a test.
            MoveSeason = IsDriveAccessible(dest, True, True)
        End If

        ' Create directory if not already done
        If MoveSeason Then
            MoveSeason = GB.MakeDirectory(dest)
        End If

        ' A failure up to here leaves both source and destination untouched.
        If Not MoveSeason Then
            Exit Function
        End If

        ' Nothing means an existing protected file could not be saved, so the move stops before
        ' anything is deleted.
        protectedFiles = CopyAllProtected(root, dest, tmpDir)
        If protectedFiles Is Nothing Then
            MoveSeason = False
            Exit Function
        End If

        LogFile.Log(TraceLevel.Info, String.Format("Clean destination path [{0}]", dest))
        ' Removes old data in the destination so the copy does not mix two seasons.
        DeleteData(dest)

        ' copy the season
        LogFile.Log(TraceLevel.Info, String.Format("Copy season data to [{0}]", dest))
        If MoveSeason Then
            ' The five folders are copied in order and the first failure skips the rest.
            MoveSeason = GGlobal.CopyAllDirectory(root, dest, "INI")
        End If
        If MoveSeason Then
            MoveSeason = GGlobal.CopyAllDirectory(root, dest, "DB")
        End If
        If MoveSeason Then
            MoveSeason = GGlobal.CopyAllDirectory(root, dest, "Secteurs")
        End If
        If MoveSeason Then
            MoveSeason = GGlobal.CopyAllDirectory(root, dest, "History")
        End If
        'Copier Model pour Xml
        If MoveSeason Then
            MoveSeason = GGlobal.CopyAllDirectory(root, dest, "Transmission\UserModel")
        End If

        ' Source data is removed only after every copy succeeded.
        If MoveSeason Then
            ' Delete the previous root data
            If deleteRoot Then
                LogFile.Log(TraceLevel.Info, String.Format("Delete root directory [{0}]", root))
                GGlobal.DeleteAllDirectory(root)
            ElseIf deleteRootContent Then
                LogFile.Log(TraceLevel.Info, String.Format("Delete root content in [{0}]", root))
                ' Only the data subfolders go; the root folder itself is kept.
                GGlobal.DeleteAllDirectory(root & "\DB")
                GGlobal.DeleteAllDirectory(root & "\INI")
                GGlobal.DeleteAllDirectory(root & "\Secteurs")
                GGlobal.DeleteAllDirectory(root & "\History")
                GGlobal.DeleteAllDirectory(root & "\Transmission\UserModel")
            End If
        Else
            ' we must restore the destination path
            LogFile.Log(TraceLevel.Info, String.Format("Undo copy to destination path [{0}]", dest))
            ' The partial copy is removed, so after a failed copy the destination has none of the
            ' five data subfolders.
            DeleteData(dest)
        End If

        ' Example: a protected DSN on dest\DB\X.mdb is saved before the clean, so dest keeps its
        ' own X.mdb instead of the one copied from root; one on root\DB\X.mdb removed with
        ' deleteRoot is written back, its folder recreated.
        RestoreAllProtected(tmpDir, protectedFiles)

    End Function

    Private Sub DeleteData(ByVal dest As String)
        ' Missing folders raise errors that are ignored, so the remaining deletions still run.
        On Error Resume Next
        System.IO.Directory.Delete(dest & "\INI", True)
        System.IO.Directory.Delete(dest & "\DB", True)
        System.IO.Directory.Delete(dest & "\Secteurs", True)
        System.IO.Directory.Delete(dest & "\History", True)
        System.IO.Directory.Delete(dest & "\Transmission\UserModel", True)
    End Sub

    ''' <summary>
    ''' Points GPath and the DSNs at the season's data, runs two external tools one after the other,
    ''' updates GSeason.ini on a central cash desk and clears the last ticket number in the
    ''' registry.
    ''' </summary>
    Public Function Activate(ByRef season As GSeason) As Boolean
        Dim SNew As GSeason
        Dim tmp As Boolean
        Dim dataPath As String = ""

        SNew = New GSeason
        ' Proceeds only when the season named as active in ADMConfig can be found.
        tmp = SNew.Find(GGlobal.GADMI.ADMConfig.ActiveSeason)
        If tmp Then
            tmp = IsSeasonAccessible(season)
            dataPath = season.GetDataPath()
        End If

        If tmp Then
            tmp = ChangeGPath(dataPath)
        End If
        If tmp Then
            tmp = ChangeDSN(season.Code.Value, dataPath)
        End If
        If tmp Then
            ' An open season uses the shared path for the shared DSNs; any other status points
            ' them at the season's own data folder.
            If season.Status.Value = ESeasonStatus.BrilaRixSeasonOpen Then
                tmp = ChangeDSN_SharedDB(GData.GD.GSharedPath)
            Else
                tmp = ChangeDSN_SharedDB(dataPath)
            End If
        End If
        If tmp Then
            Dim res As Integer
            ' Shell returns the process id, and the wait keeps the second tool from starting
            ' before the first has ended.
            res = Shell(GGBasic.GetExePath & "\G7Version.exe -admin", AppWinStyle.NormalFocus)
            GB.FSystem.WaitForEndOfProcess(res)
        End If
        If tmp Then
            Dim res As Integer
            res = Shell(GGBasic.GetExePath & "\GVersion.exe -admin", AppWinStyle.NormalFocus)
            GB.FSystem.WaitForEndOfProcess(res)
        End If

        ' The label is rewritten without the code (UpdateCode False), and that result does not
        ' change tmp.
        If tmp And GGlobal.GADMI.CashDesk.TypeCodeIs(GData.GCashDesk.ECashDeskType.ECentral) Then
            UpdateGSeasonINI(season, False)
        End If

        If tmp Then
            ' The registry cleanup runs last, only when every earlier step succeeded.
            tmp = GGlobal.CleanLastTicketNumberInRegistry
        End If

        Return tmp

    End Function


    ''' <summary>
    ''' Copies another season's INI, mdb, UserModel, local data and invoicing into a new folder,
    ''' then shifts periods by the day difference between the two start dates (for example 364 when
    ''' the new season starts 364 days later) and clears ticket numbers.
    ''' </summary>
    Public Function CreateFrom(ByRef SNew As GSeason, ByRef SModel As GSeason) As Boolean
        Dim tmp As Boolean
        Dim newPath As String
        Dim modelPath As String
        Dim invConfStr As String = ""

        LogFile.Log(TraceLevel.Info, String.Format("Create season data from {0}", SModel.Code.Value))
        ' test if the model is accessible
        If Not IsSeasonAccessible(SModel) Then
            CreateFrom = False
            Exit Function
        End If

        newPath = SNew.path.Value & "\" & SNew.Code.Value
        ' An active model's data lives at GPath, the working path; otherwise its own data path is
        ' used.
        modelPath = CStr(IIf(SModel.isActive, GB.GPath, SModel.GetDataPath))
        tmp = GB.MakeDirectory(newPath)
        If tmp Then
            ' Copy all ini
            GGlobal.CopyAllDirectory(modelPath, newPath, "INI")
            ' Update season labels in GSeason.ini
            UpdateGSeasonINI(SNew, True)
            ' Copy all mdb
            GGlobal.CopyFilesInDirectory(modelPath & "\DB", newPath & "\DB", "*.mdb")
            ' Copy model for xml
            GGlobal.CopyAllDirectory(modelPath, newPath, "Transmission\UserModel")
            ' Copy local data
            tmp = GGlobal.CopyAllDirectory(GB.GLocalPath & "\LocalINI\" & SModel.Code.Value, GB.GLocalPath & "\LocalINI\" & SNew.Code.Value)
            ' And-ing with tmp counts both local copies; both always run. The INI, mdb and
            ' UserModel copy results above are not counted.
            tmp = GGlobal.CopyAllDirectory(GB.GLocalPath & "\LocalDB\" & SModel.Code.Value, GB.GLocalPath & "\LocalDB\" & SNew.Code.Value) And tmp
            ' Copy the GSale model
            GGlobal.CopyFile(GB.G7Path & "\ModelDB\GSale.mdb", newPath & "\DB\GSale.mdb")
            ' SQL invoicing is rebuilt from its configuration tables; otherwise each
            ' GInvoicing.mdb file is copied and cleaned.
            If GGlobal.IsInvoicingSQL(modelPath, invConfStr) Then
                tmp = CopyConfInvoicing(modelPath, newPath & "\DB") And tmp
            Else
                tmp = CopyInvoicing(modelPath & "\DB", newPath & "\DB") And tmp
            End If
        End If
        ' Copy the GuiSale Model
        If tmp Then
            ' The GuiSale template goes into the new season's local DB folder only if every step
            ' so far succeeded.
            GGlobal.CopyFile(GB.G7Path & "\ModelLocalDB\GuiSale.mdb", GB.GLocalPath & "\LocalDB\" & SNew.Code.Value & "\GuiSale.mdb")
        End If
        ' translate dates
        If tmp Then
            ' Time offset
            ' in GData
            tmp = GGlobal.TranslateAllPeriods(newPath & "\DB\GData.mdb", DateDiff(DateInterval.Day, SModel.StartDate.Value, SNew.StartDate.Value), SNew.EndDate)
        End If
        ' clean the Ticket numbers
        If tmp Then
            ' Clears the last ticket numbers kept in the new season's device database.
            tmp = GGlobal.CleanLastTicketNumberInGDeviceMDB(newPath)
        End If
        Return tmp

    End Function

    ''' <summary>
    ''' Checks the drive, then the data folder, then, unless testSubDir is False, its DB and INI
    ''' subfolders, stopping at the first failure.
    ''' </summary>
    Friend Shared Function IsSeasonAccessible(ByRef season As GSeason, Optional ByRef testSubDir As Boolean = True) As Boolean
        Dim path As String = season.GetDataPath()
        IsSeasonAccessible = IsDriveAccessible(path)
        If IsSeasonAccessible Then
            IsSeasonAccessible = GB.DirIsAccessible(path, False)
        End If
        If IsSeasonAccessible Then
            If testSubDir Then
                If IsSeasonAccessible Then
                    IsSeasonAccessible = GB.DirIsAccessible(path & "\DB", False)
                End If
                If IsSeasonAccessible Then
                    IsSeasonAccessible = GB.DirIsAccessible(path & "\INI", False)
                End If
            End If
        End If

    End Function

    Friend Shared Function IsDriveAccessible(ByRef path As String, Optional ByRef testWriteAccess As Boolean = False, Optional ByRef alwaysAskDisk As Boolean = True) As Boolean
        Dim drive As New GDrive
        IsDriveAccessible = True
        ' Left(path, 3) keeps the drive root, e.g. "D:\Seasons\S1" gives "D:\"; remote drives are
        ' counted as accessible without a test.
        drive.Value = Left(path, 3)
        If Not drive.IsRemote Then
            IsDriveAccessible = drive.IsAccessible(testWriteAccess, alwaysAskDisk, False)
        End If

    End Function


    ''' <summary>
    ''' For each subfolder of root holding a GInvoicing.mdb, creates the same-named folder under
    ''' dest, copies the file and runs CleanInvoicing on the copy.
    ''' </summary>
    Private Function CopyInvoicing(ByRef root As String, ByRef dest As String) As Boolean
        Dim seasonDir As New GBasic.GDirectory
        Dim name As String = ""
        Dim exist As Boolean
        Dim files As New GBasic.GBasicFile
        Dim tmp As Boolean

        tmp = True
        seasonDir.Root = root
        exist = seasonDir.FindFirstSubDirectoryWithoutPath(name)
        Do While exist
            If Dir(root & "\" & name & "\GInvoicing.mdb") <> "" Then
                GB.MakeDirectory(dest & "\" & name)
                files.Path = root & "\" & name & "\GInvoicing.mdb"
                ' Results are And-combined, so one failure makes the result False but later
                ' subfolders are still processed.
                tmp = files.Copy(dest & "\" & name & "\GInvoicing.mdb", True) And tmp
                tmp = GGlobal.CleanInvoicing(dest & "\" & name & "\GInvoicing.mdb") And tmp
            End If
            exist = seasonDir.FindNextSubDirectory(name)
        Loop
        CopyInvoicing = tmp
    End Function

    '------------------------------------------------------------------
    ' update the season label in INI\GSeason.ini
    '------------------------------------------------------------------
    Public Function UpdateGSeasonINI(ByRef season As GSeason, Optional ByRef UpdateCode As Boolean = True) As Boolean
        ' Writes the label, and when UpdateCode is set the code, into INI\GSeason.ini under the
        ' season's data path.
        Dim config As New GConfig
        Dim tmp As Boolean
        Dim dir As String = season.GetDataPath
        tmp = True

        config.Init(dir & "\INI\GSeason.ini")
        If tmp Then
            LogFile.Log(TraceLevel.Verbose, String.Format("Update season label in [{0}]", dir & "\INI\GSeason.ini"))
            tmp = config.WriteString("Season", "Label", season.Label.Value)
        End If
        ' Keeps the global active label in step with the active season's file.
        If tmp And season.isActive Then
            GB.ActiveSeasonLabel = season.Label.Value
        End If
        ' The code is written only after the label write succeeded, and its own result does not
        ' change the return value.
        If tmp And UpdateCode Then
            LogFile.Log(TraceLevel.Verbose, String.Format("Update season code in [{0}]", dir & "\INI\GSeason.ini"))
            config.WriteString("Season", "Code", season.Code.Value)
        End If

        UpdateGSeasonINI = tmp
    End Function


    '-------------------------------------------------------
    ' Change the environment variable for the db directory
    '-------------------------------------------------------
    Public Function ChangeGPath(ByVal newpath As String) As Boolean
        ' On failure the error is recorded and GB.GPath keeps its old value; the outcome is logged
        ' either way.
        Dim tmp As Boolean
        tmp = True

        Try
            GG7.SetGPath(newpath)
        Catch ex As Exception
            tmp = False
            GGlobal.GADMI.Error.InitWithString(ex.Message, , Me.GetType().Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, newpath, "", 0, "")
        End Try

        If tmp Then
            GB.GPath = newpath
        End If
        LogFile.LogStatus(TraceLevel.Info, String.Format("Update GPath to [{0}]", newpath), tmp)
        ChangeGPath = tmp
    End Function
    ''' <summary>
    ''' Same pattern as ChangeGPath for the current path: GB.GCurrentPath changes only when GG7
    ''' accepted the new value.
    ''' </summary>
    Public Function ChangeGCurrentPath(ByVal newpath As String) As Boolean
        Dim tmp As Boolean
        tmp = True

        Try
            GG7.SetGCurrentPath(newpath)
        Catch ex As Exception
            tmp = False
            GGlobal.GADMI.Error.InitWithString(ex.Message, , Me.GetType().Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, newpath, "", 0, "")
        End Try

        If tmp Then
            GB.GCurrentPath = newpath
        End If
        LogFile.LogStatus(TraceLevel.Info, String.Format("Update GCurrentPath to [{0}]", newpath), tmp)
        ChangeGCurrentPath = tmp
    End Function

    '-------------------------------------------------------
    ' Change the environment variable for the db directory
    '-------------------------------------------------------
    Public Function ChangeGSharedPath(ByVal newpath As String) As Boolean
        Dim tmp As Boolean
        tmp = True

        Try
            GG7.SetGSharedPath(newpath)
        Catch ex As Exception
            tmp = False
            GGlobal.GADMI.Error.InitWithString(ex.Message, , Me.GetType().Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, newpath, "", 0, "")
        End Try

        Try
            ' The service pack folder is created even when setting the shared path failed; any
            ' error here is ignored.
            System.IO.Directory.CreateDirectory(GG7.GetServicePackFolder)
        Catch
        End Try


        ' GD.GSharedPath changes only when GG7 accepted the new path.
        If tmp Then
            GD.GSharedPath = newpath
        End If
        LogFile.LogStatus(TraceLevel.Info, String.Format("Update GSharedPath to [{0}]", newpath), tmp)
        Return tmp
    End Function

    ''' <summary>
    ''' Keys of the SharedDB section are DSN names; each Access DSN found keeps its file name while
    ''' its folder becomes newpath\DB.
    ''' </summary>
    Public Function ChangeDSN_SharedDB(ByRef newpath As String) As Boolean
        Dim dsn As New GBasic.GDsn
        Dim i As Short
        Dim tmp As Boolean
        Dim errInfo As New GBasic.GBString
        Dim maxData, maxLabel As Short
        Dim Labels_Renamed() As String = Nothing
        Dim Data() As String = Nothing

        tmp = GGlobal.config.ReadSection("SharedDB", maxData, Labels_Renamed, Data)
        If tmp Then
            For i = 0 To maxData - 1
                If dsn.Find(Labels_Renamed(i), GBasic.GDeclaration.EDBDriverType.DBTypeAccess) Then
                    errInfo.Value = dsn.AccessDBQ
                    ' Keeps the part after the last backslash, e.g. ...\Old\DB\Shared.mdb becomes
                    ' newpath\DB\Shared.mdb.
                    dsn.InitAccess(Labels_Renamed(i), newpath & "\DB\" & Right(errInfo.Value, Len(errInfo.Value) - errInfo.LastPosition("\")))
                    tmp = SaveDSN(dsn, GBasic.GDeclaration.EDBDriverType.DBTypeAccess) And tmp
                End If
            Next i
        End If

        ChangeDSN_SharedDB = tmp
    End Function

    '-------------------------------------------------------
    ' Change the environment variable for the db directory
    '-------------------------------------------------------
    Public Function ChangeDSN(ByRef seasonCode As String, ByRef newpath As String) As Boolean
        Dim errInfo As New GBasic.GBString
        Dim i As Short
        Dim dsn As New GBasic.GDsn
        Dim maxLabel, maxData As Short
        Dim Labels() As String = Nothing
        Dim Data() As String = Nothing
        Dim tmp As Boolean
        Dim config As New GConfig
        Dim dir As New GDirectory
        Dim root, dest As String
        root = ""
        dest = ""
        LogFile.Log(TraceLevel.Info, "Update all season DSN")
        config.Init(GBasic.GB.GLocalPath & "\Admin\BrilaRix.ini")
        ' Season DSN names are the values, not the keys, of the DSN section in the local
        ' Admin\BrilaRix.ini.
        tmp = config.ReadSection("DSN", maxData, Labels, Data)
        If tmp Then
            ' Same rewrite as ChangeDSN_SharedDB; each failed save makes the result False without
            ' stopping the loop, and an empty section leaves it True.
            For i = 0 To maxData - 1
                If dsn.Find(Data(i), GBasic.GDeclaration.EDBDriverType.DBTypeAccess) Then
                    errInfo.Value = dsn.AccessDBQ
                    dsn.InitAccess(Data(i), newpath & "\DB\" & Right(errInfo.Value, Len(errInfo.Value) - errInfo.LastPosition("\")))
                    tmp = SaveDSN(dsn, GBasic.GDeclaration.EDBDriverType.DBTypeAccess) And tmp
                End If
            Next i
        End If
        ChangeDSN = tmp
    End Function

    ''' <summary>
    ''' The save result is returned; logging covers Access and SQL Server DSNs, other types are
    ''' saved silently.
    ''' </summary>
    Private Function SaveDSN(ByVal DSN As GBasic.GDsn, ByVal type As GBasic.GDeclaration.EDBDriverType) As Boolean
        SaveDSN = DSN.Save(False)
        Select Case type
            Case GBasic.GDeclaration.EDBDriverType.DBTypeAccess
                LogFile.LogStatus(TraceLevel.Verbose, String.Format("Update DSN {0} to [{1}]", DSN.Name, DSN.AccessDBQ), SaveDSN)
            Case GBasic.GDeclaration.EDBDriverType.DBTypeSQLServer
                LogFile.LogStatus(TraceLevel.Verbose, String.Format("Update DSN {0} to database {2} on server [{1}]", DSN.Name, DSN.SQLServer, DSN.SQLDatabase), SaveDSN)
        End Select
    End Function

    '------------------------------------------------------------------------------
    ' Copy all the files in path1 or path2 defined in the section ProtectedDB
    '------------------------------------------------------------------------------
    Private Function CopyAllProtected(ByVal path1 As String, ByVal path2 As String, ByRef tmpDir As String) As Generic.List(Of String)
        Dim i As Short
        Dim fi As System.IO.FileInfo
        Dim tmp As Boolean
        Dim dsn As New GBasic.GDsn
        Dim maxLabel, maxData As Short
        Dim Labels() As String = Nothing
        Dim Data() As String = Nothing
        Dim lst As New Generic.List(Of String)
        Dim protectedfiles As New Generic.List(Of String)

        ' tmpDir is set even when the section cannot be read, so RestoreAllProtected can still
        ' run; the list is then empty.
        tmpDir = System.IO.Path.Combine(System.IO.Path.GetTempPath, CStr(GB.InternalRef))
        ' load all the database for the path
        tmp = GGlobal.config.ReadSection("ProtectedDB", maxData, Labels, Data)
        If tmp Then
            ' Create a temporary directory
            System.IO.Directory.CreateDirectory(tmpDir)
            For i = 0 To maxData - 1
                If dsn.Find(Labels(i), GBasic.GDeclaration.EDBDriverType.DBTypeAccess) Then
                    ' all .mdb database
                    fi = New System.IO.FileInfo(dsn.AccessDBQ)
                    Try
                        ' Only databases inside path1\DB or path2\DB are saved, compared
                        ' case-insensitively.
                        If dsn.AccessDBQ.ToUpper.StartsWith(System.IO.Path.Combine(path1, "DB").ToUpper) Or dsn.AccessDBQ.ToUpper.StartsWith(System.IO.Path.Combine(path2, "DB").ToUpper) Then
                            ' The path is recorded before the copy is tried. If the copy throws
                            ' for a missing file, the error is swallowed, and restore later skips
                            ' this path because no file exists under its name in tmpDir. If an
                            ' existing file cannot be copied, Nothing is returned.
                            lst.Add(dsn.AccessDBQ)
                            ' Files are stored by file name only, so entries with the same name
                            ' share one temp copy, the later section entry winning.
                            System.IO.File.Copy(dsn.AccessDBQ, System.IO.Path.Combine(tmpDir, fi.Name), True)
                        End If
                    Catch ex As Exception
                        If fi.Exists Then
                            lst = Nothing
                            Exit For
                        End If
                    End Try
                End If
            Next
        End If
        CopyAllProtected = lst
    End Function
    ''' <summary>
    ''' Copies each saved file back to its original path, recreating its folder, then removes
    ''' tmpDir; any exception ends the restore silently.
    ''' </summary>
    Private Sub RestoreAllProtected(ByVal tmpDir As String, protectedFiles As Generic.List(Of String))
        Dim fname As String
        Dim fi As System.IO.FileInfo
        ' An empty tmpDir means nothing was saved.
        If String.IsNullOrEmpty(tmpDir) Then
            Return
        End If

        Try
            For Each fname In protectedFiles
                fi = New System.IO.FileInfo(fname)
                If System.IO.File.Exists(System.IO.Path.Combine(tmpDir, fi.Name)) Then
                    System.IO.Directory.CreateDirectory(fi.DirectoryName)
                    System.IO.File.Copy(System.IO.Path.Combine(tmpDir, fi.Name), fname, True)
                End If
            Next
            System.IO.Directory.Delete(tmpDir, True)
        Catch ex As Exception

        End Try
    End Sub
    '------------------------------------------------------------------------------
    ' Open all mdb in the section protected
    '------------------------------------------------------------------------------
    Private Function OpenAllProtected(ByRef DBlist As Collection) As Boolean
        Dim i As Short
        Dim dsn As New GBasic.GDsn
        Dim maxLabel, maxData As Short
        Dim Labels() As String = Nothing
        Dim Data() As String = Nothing
        Dim dbname As GBasic.GMDB
        Dim tmp As Boolean

        tmp = GGlobal.config.ReadSection("ProtectedDB", maxData, Labels, Data)
        If tmp Then
            For i = 0 To maxData - 1
                If dsn.Find(Labels(i), GBasic.GDeclaration.EDBDriverType.DBTypeAccess) Then
                    dbname = New GBasic.GMDB
                    ' Each GMDB joins DBlist before Init, so a database that fails to open is
                    ' still in the collection; the loop stops at the first failure.
                    DBlist.Add(dbname)
                    tmp = dbname.Init(Labels(i))
                    If Not tmp Then
                        Exit For
                    End If
                End If
            Next
        End If
        OpenAllProtected = tmp
    End Function

    '------------------------------------------------------------------------
    ' Return a string (DB/Xstockdb.mdb;DB/XStockintdb.mdb)
    ' which corresponds to all the ProtectedDB definition so they can be
    ' excluded from the copy.
    '------------------------------------------------------------------------
    Private Function GetExcudeFollowingProtected() As String
        Dim i As Short
        Dim tmp As String = ""
        Dim dsn As New GBasic.GDsn
        Dim maxLabel, maxData As Short
        Dim Labels() As String = Nothing
        Dim Data() As String = Nothing
        Dim f As New GBasic.GBasicFile

        If GGlobal.config.ReadSection("ProtectedDB", maxData, Labels, Data) Then
            For i = 0 To maxData - 1
                If dsn.Find(Labels(i), GBasic.GDeclaration.EDBDriverType.DBTypeAccess) Then
                    f.Path = dsn.AccessDBQ
                    ' Builds "DB\a.mdb;DB\b.mdb" for two protected databases a.mdb and b.mdb; an
                    ' empty string when none are found.
                    tmp = tmp & CStr(IIf(tmp = "", "", ";")) & "DB\" & f.GetName
                End If
            Next
        End If
        GetExcudeFollowingProtected = tmp
    End Function

#Region "gestion Invoicing SQL"
    ''' <summary>
    ''' Reads the company code from the model's GData database, opens its SQL invoicing database,
    ''' copies the GInvoicing.mdb template into dest\code, and fills it with four configuration
    ''' tables and the company logos through a GInvoicing DSN.
    ''' </summary>
    Private Function CopyConfInvoicing(ByRef root As String, ByRef dest As String) As Boolean

        Dim f As New GBasicFile
        Dim tmp As Boolean
        Dim tmpRes As Boolean
        Dim dirTmp As New GDirectory
        Dim entrFile As New GBasicFile
        Dim StrTmp As String
        Dim chemTmp As String
        Dim tmpStrValue As String = ""
        Dim confInivalue As String = ""
        Dim valueTmp As String
        Dim valueDBTmp As String
        Dim dbSource As GMDB
        Dim dbDest As GMDB
        Dim dtTmp As DataTable
        Dim sqlTmp As String
        Dim myDsn As GDsn
        Dim tmpRecSet As GMDBResultSet
        Dim GTmp As New GBasic.GBString
        Dim strBlob As Byte()
        Dim strClause As String
        Dim oldDsn As New GDsn
        Dim dsnFound As Boolean = False

        dbSource = New GMDB
        dbDest = New GMDB
        myDsn = New GDsn

        Dim INIFilescr As New GBasic.GConfig

        ' The GData connection value and driver type come from the model's INI folder.
        INIFilescr.Init(root & "\Ini" & "\GData.ini")
        tmpRes = INIFilescr.ReadString("Database", "GData", "", tmpStrValue)

        If tmpRes Then
            tmpRes = INIFilescr.ReadString("Database", "DriverType", "", confInivalue)
        End If


        If tmpRes Then
            tmpRes = dbSource.Init(tmpStrValue)
        End If

        sqlTmp = "SELECT Code FROM Company"
        dtTmp = New DataTable

        tmpRes = dbSource.ExecuteQueryWithResultNoNbr(sqlTmp, dtTmp)
        If Not tmpRes Then
            dbSource.Dispose()
            CopyConfInvoicing = tmpRes
            Exit Function
        End If
        ' With no company or several, nothing is copied and the successful query result is
        ' returned.
        If dtTmp.Rows.Count <> 1 Then
            dbSource.Dispose()
            CopyConfInvoicing = tmpRes
            Exit Function
        End If
        valueTmp = CStr(dtTmp.Rows(0)("Code"))
        dbSource.Dispose()
        dbSource = New GMDB

        INIFilescr.Init(root & "\Ini" & "\GInvoicing.ini")
        tmpRes = INIFilescr.ReadString("Database", "GInvoicing", "", tmpStrValue)
        If tmpRes Then
            ' The connection value is the INI value followed directly by the trimmed company code,
            ' so a code " A1 " appends "A1".
            tmpStrValue = tmpStrValue & Trim$(valueTmp)
        End If
        If tmpRes Then
            tmpRes = dbSource.Init(tmpStrValue)
        End If


        If tmpRes Then
            ' The target folder is named after the trimmed company code.
            GB.MakeDirectory(dest & "\" & Trim$(valueTmp))
            f.Path = GB.G7Path & "\modeldb\GInvoicing.mdb"
            tmpRes = f.Copy(dest & "\" & Trim$(valueTmp) & "\GInvoicing.mdb", True)
        End If

        If tmpRes Then
            valueDBTmp = GB.ConcatDirectoryFile(dest & "\" & Trim(valueTmp), "\GInvoicing.mdb")
            ' The DSN is named after the file name without its extension, "GInvoicing". It is
            ' deleted again after the copy, or set back as it was if it already existed.
            tmpRes = myDsn.Find(System.IO.Path.GetFileNameWithoutExtension(valueDBTmp))
            If tmpRes Then
                ' The existing settings are kept in oldDsn so they can be saved back once the copy
                ' is done.
                dsnFound = oldDsn.Find(System.IO.Path.GetFileNameWithoutExtension(valueDBTmp))
                myDsn.InitAccess(System.IO.Path.GetFileNameWithoutExtension(valueDBTmp), dest & "\" & Trim(valueTmp) & "\GInvoicing.mdb")
                tmpRes = myDsn.Save(False)
            Else
                myDsn.InitAccess(System.IO.Path.GetFileNameWithoutExtension(valueDBTmp), dest & "\" & Trim(valueTmp) & "\GInvoicing.mdb")
                tmpRes = myDsn.AddNew(False)
                tmpRes = myDsn.Save(False)
                dbDest = New GMDB
                tmpRes = dbDest.Init(System.IO.Path.GetFileNameWithoutExtension(valueDBTmp))
            End If
        End If

        If tmpRes Then
            tmpRes = dbDest.Init(System.IO.Path.GetFileNameWithoutExtension(valueDBTmp))
        End If

        If tmpRes Then
            tmpRes = CopyTable("Config", dbSource, dbDest)
        End If

        If tmpRes Then
            tmpRes = CopyTable("GroupConfig", dbSource, dbDest)
        End If

        If tmpRes Then
            tmpRes = CopyTable("PaymentDateCalculation", dbSource, dbDest)
        End If

        If tmpRes Then
            tmpRes = CopyTable("StartPaymentDateCalculation", dbSource, dbDest)
        End If

        '' traitement blob champLogo table config
        If tmpRes Then
            Dim rstConifg As GMDBResultSet
            rstConifg = Nothing
            '' acces en lecture au blob
            sqlTmp = "SELECT CompanyCode, Logo FROM Config"

            ' Logos are binary and are written separately, one UpdateBlob per company row matched
            ' by CompanyCode.
            tmpRes = dbSource.ExecuteQueryWithResultNoNbr(sqlTmp, rstConifg)
            ''      Ecriture blob

            '' traitement dans un whileDo
            If tmpRes Then
                While rstConifg.EOF = False

                    If IsDBNull(rstConifg.rdoColumns("Logo").Value) <> True Then
                        strBlob = rstConifg.rdoColumns("Logo").Value
                        GTmp.SQLToVB(CStr(rstConifg.rdoColumns("CompanyCode").Value))
                        strClause = " WHERE CompanyCode " & GTmp.VBtoSQLEgal()
                        ' tmpRes keeps only the last logo update's result.
                        tmpRes = dbDest.UpdateBlob("Config", "Logo", strClause, strBlob)
                    End If
                    rstConifg.MoveNext()

                End While
            End If

        End If

        ' Cleanup runs on every path past the company lookup: both connections are disposed and
        ' the DSN is restored or deleted.
        dbDest.Dispose()

        dbSource.Dispose()

        If dsnFound Then
            oldDsn.Save(False)
        Else
            myDsn.Delete(False)
        End If

        CopyConfInvoicing = tmpRes

    End Function
    Private Function CopyTable(ByVal TableName As String, ByVal Src As GMDB, ByVal Dst As GMDB) As Boolean
        Dim dtSource As DataTable
        dtSource = New DataTable

        ' Copies all rows into the same-named table; an empty source table returns True with
        ' nothing inserted.
        CopyTable = Src.ExecuteQueryWithResultNoNbr(String.Format("SELECT * FROM {0}", TableName), dtSource)
        If CopyTable Then
            If dtSource.Rows.Count > 0 Then
                Dst.InsertDataTable(dtSource, TableName)
            End If
        End If
    End Function
#End Region
End Class
