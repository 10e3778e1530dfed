' Creates and restores backups of a season's data, each kept in its own timestamp-named folder
' ending in ".GSK" under a backup root. Archive and Restore walk every EBackupContent value that
' the caller's bitmask selects. For each value, GetTask supplies a private task object, and both
' loops stop at the first failure. Both methods disconnect the shared GADMI connections before the
' tasks and reconnect them at the end. After a successful archive, a Manifest.ini copied from the
' season's GSeason.ini records the bitmask of contents actually saved, which GetBackups, ToString
' and GetBackupContent later read back. Tasks either zip files or, for database contents, zip an
' Access file or take a SQL Server backup file, and they restore by reversing that step.
Imports GBasic.GDeclaration
Imports System.IO
Imports GBasic
Imports GData.GDeclaration
Imports BrilaRix.GDeclaration
Imports GBasic.Preference
Imports GSDControl.GDeclaration

''' <summary>
''' Wraps one backup folder. Instance methods act on that folder, while the shared methods list
''' folders or work out which contents a company may use.
''' </summary>
Public Class GBackup
	''' <summary>
	''' Full path of the backup folder. GetDateFromPath expects its last segment to be the
	''' 18-character name built by GetNewFileName, and Archive creates the folder itself when it is
	''' missing.
	''' </summary>
	Private _path As String

	Public Sub New(ByVal path As String)
		_path = path
	End Sub

	''' <summary>
	''' Shows the backup as its folder timestamp and the manifest's season code, joined by " - ". A
	''' folder whose name is not a parseable timestamp falls back to the default Object text.
	''' </summary>
	Public Overrides Function ToString() As String
		Dim d As GBDate = GetDateFromPath()
		If d IsNot Nothing Then
			Return d.DateTimeFormatString() & " - " & GetSeasonCodeFromManifest()
		End If
		Return MyBase.ToString()
	End Function

    ''' <summary>
    ''' Returns False at once, without touching connections, when the season or the target drive is
    ''' inaccessible or the folder cannot be created. Otherwise it runs the selected tasks in
    ''' ascending enum value order, because Enum.GetValues returns members sorted by value. A task
    ''' reporting NothingDone is logged as a warning and does not stop the loop.
    ''' </summary>
    Public Function Archive(ByVal companyCode As String, ByVal season As GSeason, ByVal contentToArchive As EBackupContent) As Boolean
        Dim success As Boolean
        ' Starts at zero like every VB local and gains one bit for each task that succeeded. This
        ' value, not contentToArchive, is what the manifest records, so contents that did nothing
        ' are left out.
        Dim backupedContent As EBackupContent

        If Not (GMFileSeason.IsSeasonAccessible(season, True) AndAlso GMFileSeason.IsDriveAccessible(_path, True, False) AndAlso GB.MakeDirectory(_path)) Then
            Return False
        End If

        ' The matching ConnectAll below runs whether the tasks succeed or fail, so every path past
        ' this point reopens the connections.
        GGlobal.GADMI.DisconnectAll()

        success = True
        For Each content As EBackupContent In [Enum].GetValues(GetType(EBackupContent))

            ' Only members whose bits are all set in the request pass. Any value that GetTask does
            ' not map yields Nothing and is skipped without logging.
            If IsContent(contentToArchive, content) Then
                Dim task As BackupTask = GetTask(content)
                If task IsNot Nothing Then
                    LogFile.LogChapter("Start backup task: " & content.ToString())
                    Select Case task.Archive(companyCode, season, _path)
                        Case TaskResultEnum.Success
                            LogFile.Log(GBasicCS.TraceLevel.Information, "Backup task done")
                            backupedContent = backupedContent Or content
                        Case TaskResultEnum.Failure
                            ' Logs whatever the shared GB.Error currently holds, then leaves the
                            ' loop, so no later content is attempted.
                            LogFile.Log(GBasicCS.TraceLevel.Error, "Backup task failed: " & GB.Error.ToString())
                            success = False
                            Exit For
                        Case TaskResultEnum.NothingDone
                            LogFile.Log(GBasicCS.TraceLevel.Warning, "Backup task finished. Nothing was done.")
                    End Select
                End If
            End If

        Next

        ' The manifest is written only when every selected task succeeded or did nothing. It
        ' starts as an overwritten copy of the season's GSeason.ini, so any Season/Code entry in
        ' that file is what GetSeasonCodeFromManifest later reads back.
        If success Then
            Dim config As GConfig

            LogFile.LogChapter("Create manifest")
            GB.CopyFile(season.GetDataPath() & "\INI\GSeason.ini", _path & "\Manifest.ini", True)
            config = New GConfig(_path & "\Manifest.ini")

            ' The bitmask is stored under IXNOREL/Content. GeContentFromtManifest reads it with a
            ' default of 0, so a folder without a manifest reports no content.
            config.WriteLong("IXNOREL", "Content", CInt(backupedContent))
        Else
            ' A failed archive removes the whole folder, including zips already written by earlier
            ' tasks, so those files do not remain as a partial backup. Any error during deletion
            ' is swallowed.
            Try
                Directory.Delete(_path, True)
            Catch

            End Try
        End If

        GGlobal.GADMI.ConnectAll()

        Return success
    End Function

    ''' <summary>
    ''' Needs only read access to the drive and, unlike Archive, also closes the database connection
    ''' before the tasks run. Every task result other than Success, including NothingDone, counts as
    ''' failure here, so a selected content whose archive file is missing aborts the restore. Tasks
    ''' that already ran are not rolled back.
    ''' </summary>
    Public Function Restore(ByVal companyCode As String, ByVal season As GSeason, ByVal contentToRestore As EBackupContent) As Boolean
        Dim success As Boolean
        Dim dbInformation As DirectoryInfo
        Dim hidden As Boolean

        If Not GMFileSeason.IsDriveAccessible(_path, False, False) Then
            Return False
        End If

        dbInformation = New DirectoryInfo(season.GetDataPath() & "\DB")

        ' Records whether the season's DB folder was hidden before the restore, so that the
        ' attribute can be put back once the tasks and version tools have run.
        hidden = (dbInformation.Attributes And FileAttributes.Hidden) = FileAttributes.Hidden

        GGlobal.GADMI.DisconnectAll()
        ' DisconnectDB is paired with the ConnectDB after the loop. Both pairs run whatever the
        ' tasks return.
        GGlobal.GADMI.DisconnectDB()

        success = True
        For Each content As EBackupContent In [Enum].GetValues(GetType(EBackupContent))

            If IsContent(contentToRestore, content) Then
                Dim task As BackupTask = GetTask(content)
                If task IsNot Nothing Then
                    Dim taskResult As TaskResultEnum

                    LogFile.LogChapter("Start restore task: " & content.ToString())
                    taskResult = task.Restore(companyCode, season, _path)
                    Select Case taskResult
                        Case TaskResultEnum.Success
                            LogFile.Log(GBasicCS.TraceLevel.Information, "Restore task done")
                        Case Else
                            LogFile.Log(GBasicCS.TraceLevel.Error, "Restore task failed: " & GB.Error.ToString())
                            success = False
                            Exit For
                    End Select
                End If
            End If

        Next

        ' After all tasks succeed, two external version tools run one after the other with -admin.
        ' Each is waited for before the next starts, and connections stay closed until both have
        ' exited.
        If success Then
            Dim shellProcess As Integer

            LogFile.LogChapter("Update data")
            shellProcess = Shell(GGBasic.GetExePath() & "\G7Version.exe -admin", AppWinStyle.NormalFocus)
            GB.FSystem.WaitForEndOfProcess(shellProcess)
            shellProcess = Shell(GGBasic.GetExePath() & "\GVersion.exe -admin", AppWinStyle.NormalFocus)
            GB.FSystem.WaitForEndOfProcess(shellProcess)

            ' Refresh is needed because DirectoryInfo caches the attributes from the first read.
            ' The folder is hidden again only if it was hidden before and is visible now; a folder
            ' that was visible before is left as it is.
            dbInformation.Refresh()
            If hidden And ((dbInformation.Attributes And FileAttributes.Hidden) = 0) Then
                LogFile.Log(GBasicCS.TraceLevel.Verbose, "Set DB directory hidden")
                dbInformation.Attributes = dbInformation.Attributes Or FileAttributes.Hidden
            End If
        End If

        GGlobal.GADMI.ConnectAll()
        GGlobal.GADMI.ConnectDB()

        Return success
    End Function

    ''' <summary>
    ''' Delegates removal of the folder and its contents to GB.DeleteAllDirectory and returns its
    ''' result.
    ''' </summary>
    Public Function Delete() As Boolean
        Return GB.DeleteAllDirectory(_path)
    End Function

	''' <summary>
	''' Starts from the manifest's bitmask and uses Xor to clear each bit the company may not use.
	''' Xor is applied only when the bit is set, so it clears and never sets. Example: a manifest
	''' holding Stock and CRM, for a company lacking the CRM right, returns only Stock.
	''' </summary>
	Public Function GetBackupContent(ByVal Company As GData.GCompany) As EBackupContent
		Dim contentFromTheManifest As EBackupContent
		Dim allowedContent As EBackupContent

		contentFromTheManifest = GeContentFromtManifest()
		allowedContent = BrilaRix.GBackup.GetAllowedContent(Company)

        For Each item As EBackupContent In [Enum].GetValues(GetType(EBackupContent))
			If ((contentFromTheManifest And item) = item) And Not ((allowedContent And item) = item) Then
				contentFromTheManifest = contentFromTheManifest Xor item
			End If
		Next

		Return contentFromTheManifest
	End Function

	''' <summary>
	''' Casts the stored integer straight to the enum. Bits that name no member therefore pass
	''' through to GetBackupContent, whose loop only clears known members.
	''' </summary>
	Private Function GeContentFromtManifest() As EBackupContent
		Dim manifest As New GBasic.GConfig(_path & "\Manifest.ini")
		Dim contentInt As Integer

		manifest.ReadLong("IXNOREL", "Content", 0, contentInt)
		Return CType(contentInt, EBackupContent)
	End Function

	''' <summary>
	''' Reads Season/Code with an empty default. GetBackups compares this value with the requested
	''' season code, so a backup without the entry matches only when no season is requested.
	''' </summary>
	Private Function GetSeasonCodeFromManifest() As String
		Dim manifest As GBasic.GConfig
		Dim seasonCode As String

		seasonCode = ""
		manifest = New GBasic.GConfig(_path & "\Manifest.ini")
		manifest.ReadString("Season", "Code", "", seasonCode, False)

		Return seasonCode
	End Function

	''' <summary>
	''' Uses the content's integer value as the message index within the backup and restore content
	''' group, so labels follow enum values, not names.
	''' </summary>
	Public Shared Function GetContentLabel(ByVal content As EBackupContent) As String
		Return GGlobal.MMessage.FindMessage(EConfirmationMessage.eBackupRestoreContent, CInt(content))
	End Function

	''' <summary>
	''' Builds the bitmask of contents the company may use, starting from zero. Rental, Stock and
	''' DTA also need a DSN for the company that points at SQL Server, so a missing DSN or an Access
	''' DSN excludes them. CRM, Invoicing and Accounting depend only on the company right, and every
	''' other member is always allowed.
	''' </summary>
	Public Shared Function GetAllowedContent(ByVal Company As GData.GCompany) As EBackupContent
		Dim result As EBackupContent
		Dim dsn As GDsn
		Dim allowed As Boolean

        For Each content As EBackupContent In [Enum].GetValues(GetType(EBackupContent))
            Select Case content
                Case EBackupContent.CRM
                    allowed = Company.Allow("SCustomerRelationshipManagement")
                Case EBackupContent.Rental
                    dsn = GRent.GetDSN(Company.Code.Value)
                    allowed = Company.Allow("SRental") AndAlso dsn IsNot Nothing AndAlso dsn.Type = EDBDriverType.eDBDriverType_SQLServer
                Case EBackupContent.Stock
                    dsn = GStock.GGStock.GetDatabaseConfigurator().GetDSN(Company.Code.Value)
                    allowed = Company.Allow("SSTK") AndAlso dsn IsNot Nothing AndAlso dsn.Type = EDBDriverType.eDBDriverType_SQLServer
                Case EBackupContent.DTA
                    dsn = GDta.GGDta.GetDatabaseConfigurator().GetDSN(Company.Code.Value)
                    allowed = Company.Allow("SIEI") AndAlso dsn IsNot Nothing AndAlso dsn.Type = EDBDriverType.eDBDriverType_SQLServer
                Case EBackupContent.Invoicing
                    allowed = Company.Allow("SFacturation")
                Case EBackupContent.Accounting
                    allowed = Company.Allow("SAccount")
                Case Else
                    allowed = True
            End Select

            If allowed Then
                result = result Or content
            End If
        Next

        Return result
    End Function

	''' <summary>
	''' Builds the folder name from local time as fourteen digits, year down to second, plus ".GSK".
	''' That makes 18 characters, exactly the length GetDateFromPath parses and the extension
	''' GetBackups searches for. Two backups in the same second get the same name.
	''' </summary>
	Public Shared Function GetNewFileName() As String
		Return Now.ToString("yyyyMMddHHmmss") & ".GSK"
	End Function

	''' <summary>
	''' Lists backups of every season.
	''' </summary>
	Public Shared Function GetBackups(ByVal path As String) As List(Of GBackup)
		Return GetBackups(path, "")
	End Function

	''' <summary>
	''' Returns an empty list when the root folder does not exist. Only direct subfolders matching
	''' *.GSK are considered. A subfolder is kept when no season filter is given or its manifest
	''' season code matches, and only if its name parses as a timestamp. The list is sorted newest
	''' first.
	''' </summary>
	Public Shared Function GetBackups(ByVal path As String, ByVal season As String) As List(Of GBackup)
		Dim backups As List(Of GBackup)
        Dim backup As GBackup

        backups = New List(Of GBackup)
		If Directory.Exists(path) Then
			For Each dir As String In Directory.GetDirectories(path, "*.GSK")
				backup = New GBackup(dir)
				If String.IsNullOrEmpty(season) OrElse season = backup.GetSeasonCodeFromManifest() Then
					If backup.GetDateFromPath() IsNot Nothing Then
						backups.Add(backup)
					End If
				End If
			Next
			backups.Sort(New Comparer)
		End If

		Return backups
	End Function

	''' <summary>
	''' True only for the five contents listed; every other member returns False.
	''' </summary>
	Public Shared Function IsSeasonData(ByVal content As EBackupContent) As Boolean
		Select Case content
			Case EBackupContent.LocalData, EBackupContent.Shifts, EBackupContent.Inventory, EBackupContent.Accounting, EBackupContent.Invoicing
				Return True
		End Select

		Return False
	End Function

	Private Function IsContent(ByVal availableContent As EBackupContent, ByVal content As EBackupContent) As Boolean
		Return (availableContent And content) = content
	End Function

	''' <summary>
	''' Returns a fresh task object on each call, so tasks keep no state between Archive and
	''' Restore. Contents with no case here, such as Rental, return Nothing and are skipped by both
	''' loops.
	''' </summary>
	Private Function GetTask(ByVal content As EBackupContent) As BackupTask
		Select Case content
			Case EBackupContent.Shifts
				Return New ShiftBackupTask()
			Case EBackupContent.Inventory
				Return New InventoryBackupTask()
			Case EBackupContent.LocalData
				Return New LocalDataBackupTask()
			Case EBackupContent.AdminData
				Return New AdminDataBackupTask()
			Case EBackupContent.Stock
				Return New StockBackupTask()
			Case EBackupContent.Accounting
				Return New AccountingBackupTask()
			Case EBackupContent.Invoicing
				Return New InvoicingBackupTask()
			Case EBackupContent.CRM
				Return New CRMBackupTask()
			Case EBackupContent.SharedSale
				Return New SharedSaleBackupTask()
			Case EBackupContent.DTA
				Return New DTABackupTask()
		End Select

		Return Nothing
	End Function

	''' <summary>
	''' Parses the folder's own name, not any file timestamp, as yyyyMMddHHmmss from its first 14
	''' characters; the last four are not checked. A missing folder, a name of another length, or
	''' digits that make no valid date give Nothing, because CInt or DateTime throws inside the Try.
	''' GetBackups relies on that Nothing to skip the folder.
	''' </summary>
	Private Function GetDateFromPath() As GBDate
		Try
			If Directory.Exists(_path) Then
				Dim directoryName As String
				directoryName = (New DirectoryInfo(_path)).Name
				If directoryName.Length = 18 Then
					Dim d As DateTime

					d = New DateTime(CInt(directoryName.Substring(0, 4)), CInt(directoryName.Substring(4, 2)), CInt(directoryName.Substring(6, 2)), CInt(directoryName.Substring(8, 2)), CInt(directoryName.Substring(10, 2)), CInt(directoryName.Substring(12, 2)))
					Return New GBDate(d)
				End If
			End If
		Catch ex As Exception
		End Try

		Return Nothing
	End Function

	''' <summary>
	''' Orders backups by folder timestamp, newest first, re-parsing both names on every comparison.
	''' </summary>
	Private Class Comparer
		Implements IComparer(Of GBackup)

		Public Function Compare(ByVal x As GBackup, ByVal y As GBackup) As Integer Implements IComparer(Of GBackup).Compare
			Dim dateX As GBDate = x.GetDateFromPath()
			Dim dateY As GBDate = y.GetDateFromPath()

			' A backup without a parseable date compares equal to everything. GetBackups filters
			' such folders out before sorting.
			If dateX Is Nothing OrElse dateY Is Nothing Then
				Return 0
			End If

			' Negating DateTime.Compare reverses the order, so a later date compares as smaller
			' and sorts first.
			Return -DateTime.Compare(dateX.Value, dateY.Value)
		End Function
	End Class

	''' <summary>
	''' Base for one content's archive and restore. Each method returns Success, Failure or
	''' NothingDone, and GBackup's Archive and Restore treat NothingDone differently.
	''' </summary>
	Private MustInherit Class BackupTask
        Public MustOverride Function Archive(ByVal companyCode As String, ByVal season As GSeason, ByVal path As String) As TaskResultEnum
        Public MustOverride Function Restore(ByVal companyCode As String, ByVal season As GSeason, ByVal path As String) As TaskResultEnum

        ''' <summary>
        ''' Joins the source patterns into one quoted string and hands it to the GZip instance the
        ''' caller owns, so that instance's rename callback shapes the entry names. A zero return is
        ''' success. Any other value is stored in GB.Error as the error number before Failure is
        ''' returned.
        ''' </summary>
        Protected Function ZipFiles(ByVal zip As GZip, ByVal season As GSeason, ByVal sourceFiles() As String, ByVal path As String, ByVal recurse As Boolean, ByVal relative As Boolean) As TaskResultEnum
            Dim zipResult As Short

            LogFile.Log(GBasicCS.TraceLevel.Verbose, String.Format("Zip data to file [{0}]", path))
            zipResult = zip.ZIPFiles(season.Code.Value, GetSourceFilesString(sourceFiles), path, recurse, False, relative, "", "", EZipFactor.eFactor5, False)
            If zipResult = 0 Then
                Return TaskResultEnum.Success
            Else
                GB.Error.InitWithString("File compression failed", EErrorLevel.eError, "BackupTask", "ZipFiles", "", "", CInt(zipResult.ToString()), "")
                Return TaskResultEnum.Failure
            End If
        End Function

        ''' <summary>
        ''' Fails, with the archive path recorded in GADMI.Error, when the zip is missing. Otherwise
        ''' it extracts every entry under destination, so the stored entry names decide where files
        ''' land.
        ''' </summary>
        Protected Function UnzipFiles(ByVal path As String, ByVal destination As String) As TaskResultEnum
            If Not File.Exists(path) Then
                GADMI.Error.InitWithString("Archive not found", EErrorLevel.eError, Me.GetType().Name, System.Reflection.MethodBase.GetCurrentMethod().Name, path, "", 0, "")
                Return TaskResultEnum.Failure
            End If
            LogFile.Log(GBasicCS.TraceLevel.Verbose, String.Format("Unzip data to [{0}]", destination))
            If GB.UnZIPFiles(path, destination, "*.*", "") Then
                Return TaskResultEnum.Success
            Else
                Return TaskResultEnum.Failure
            End If
        End Function

        ''' <summary>
        ''' Wraps each item in double quotes and prefixes it with a space, so {"a", "b"} gives  "a"
        ''' "b" with a leading space. An empty array gives an empty string.
        ''' </summary>
        Private Function GetSourceFilesString(ByVal list As String()) As String
            Dim result As String

            result = ""
            For Each s As String In list
                result &= " """ & s & """"
            Next

            Return result
        End Function
    End Class

	''' <summary>
	''' Zips the season's .mdb files from DB and .ini files from INI into Inventory.zip, and
	''' extracts it back under the season data path.
	''' </summary>
	Private Class InventoryBackupTask
		Inherits BackupTask

		Public Overrides Function Archive(ByVal companyCode As String, ByVal season As GSeason, ByVal path As String) As TaskResultEnum
            Dim sourceFiles As List(Of String)

            sourceFiles = New List(Of String)
            ' Each entry joins the data path with the file name alone, without the DB or INI
            ' subfolder. ZipFiles is then called with recurse and relative both set.
            For Each file As String In Directory.GetFiles(season.GetDataPath() & "\DB", "*.mdb")
                sourceFiles.Add(season.GetDataPath() & "\" & New FileInfo(file).Name)
            Next

            For Each file As String In Directory.GetFiles(season.GetDataPath() & "\INI", "*.ini")
                sourceFiles.Add(season.GetDataPath() & "\" & New FileInfo(file).Name)
            Next

            Return ZipFiles(zip, season, sourceFiles.ToArray(), GetArchivePath(path), True, True)
        End Function

        Public Overrides Function Restore(ByVal companyCode As String, ByVal season As GSeason, ByVal path As String) As TaskResultEnum
            Return UnzipFiles(GetArchivePath(path), season.GetDataPath())
        End Function

		Private Function GetArchivePath(ByVal path As String) As String
			Return System.IO.Path.Combine(path, "Inventory.zip")
		End Function

        ''' <summary>
        ''' Acts only on items whose original name starts with "//", a UNC path written with forward
        ''' slashes. The name is cut to start at "INI/" or "DB/", so an entry like
        ''' .../Season/DB/Main.mdb becomes DB/Main.mdb. Restore, which unzips into the data path,
        ''' then puts the file back into DB.
        ''' </summary>
        Private Sub zip_ZipRenameCallback(ByRef ItemName As String, ByRef iDate As Integer, ByRef iTime As Integer, ByRef lAttrib As Integer, ByRef OrigItemName As String, ByRef rc As Integer) Handles zip.ZipRenameCallback
            If OrigItemName.StartsWith("//") Then
                LogFile.Log(GBasicCS.TraceLevel.Verbose, String.Format("Change UNC ItemName for [{0}]", ItemName))
                If ItemName.ToLower().EndsWith("ini") Then
                    ItemName = ItemName.Substring(ItemName.IndexOf("INI/"))
                ElseIf ItemName.ToLower().EndsWith("mdb") Then
                    ItemName = ItemName.Substring(ItemName.IndexOf("DB/"))
                End If
            End If
        End Sub

        ''' <summary>
        ''' WithEvents lets the Handles clause above bind the rename callback to this instance, the
        ''' one passed to ZipFiles.
        ''' </summary>
        Private WithEvents zip As GZip = New GZip()
    End Class

    ''' <summary>
    ''' Backs up the company's files named &lt;companyCode&gt;-*.mdb into Shifts.zip.
    ''' </summary>
    Private Class ShiftBackupTask
        Inherits BackupTask

        Public Overrides Function Archive(ByVal companyCode As String, ByVal season As GSeason, ByVal path As String) As TaskResultEnum
            Dim sourceFiles As String()

            ' When no matching file exists anywhere under the data path, the task reports
            ' NothingDone. No Shifts.zip is written and the bit stays out of the manifest.
            If ExistShifts(companyCode, season.GetDataPath()) Then
                sourceFiles = New String() {season.GetDataPath() & "\" & companyCode & "-*.mdb"}

                Return ZipFiles(zip, season, sourceFiles, GetArchivePath(path), True, True)
            Else
                Return TaskResultEnum.NothingDone
            End If
        End Function

        Public Overrides Function Restore(ByVal companyCode As String, ByVal season As GSeason, ByVal path As String) As TaskResultEnum
            Return UnzipFiles(GetArchivePath(path), season.GetDataPath())
        End Function

        ''' <summary>
        ''' Checks path first and descends into subfolders only when path itself has no match,
        ''' returning at the first subfolder that has one. Example: company code ABC matches
        ''' ABC-01.mdb but not ABCD-01.mdb.
        ''' </summary>
        Private Function ExistShifts(ByVal CompanyCode As String, ByVal path As String) As Boolean
            Dim filesCount As Integer

            filesCount = Directory.GetFiles(path, CompanyCode & "-*.mdb").Length
            If filesCount = 0 Then
                For Each subDirectory As String In Directory.GetDirectories(path)
                    If ExistShifts(CompanyCode, subDirectory) Then
                        Return True
                    End If
                Next
            End If

            Return filesCount > 0
        End Function

        Private Function GetArchivePath(ByVal path As String) As String
            Return System.IO.Path.Combine(path, "Shifts.zip")
        End Function

        ''' <summary>
        ''' For UNC items the entry name is cut to start at "DB/", so shift files are stored
        ''' relative to the data path that Restore extracts into.
        ''' </summary>
        Private Sub zip_ZipRenameCallback(ByRef ItemName As String, ByRef iDate As Integer, ByRef iTime As Integer, ByRef lAttrib As Integer, ByRef OrigItemName As String, ByRef rc As Integer) Handles zip.ZipRenameCallback
            If OrigItemName.StartsWith("//") Then
                LogFile.Log(GBasicCS.TraceLevel.Verbose, String.Format("Change UNC ItemName for [{0}]", ItemName))
                ItemName = ItemName.Substring(ItemName.IndexOf("DB/"))
            End If
        End Sub

        Private WithEvents zip As GZip = New GZip()
    End Class

	''' <summary>
	''' Zips the local folder into LocalData.zip and restores it into that same folder.
	''' </summary>
	Private Class LocalDataBackupTask
		Inherits BackupTask

		Public Overrides Function Archive(ByVal companyCode As String, ByVal season As GSeason, ByVal path As String) As TaskResultEnum
			Dim files As GCollectionString
			Dim filesToExclude As String

			files = New GCollectionString()
			' Reports NothingDone only when both this season's LocalDB and LocalINI folders are
			' missing; one existing is enough to continue.
			If Not Directory.Exists(GB.GLocalPath & "\LocalDB\" & season.Code.Value) And Not Directory.Exists(GB.GLocalPath & "\LocalINI\" & season.Code.Value) Then
				Return TaskResultEnum.NothingDone
			End If

			files.Add(GB.GLocalPath & "\*.*", Nothing, Nothing, Nothing)
			' Space-separated exclusion patterns, relative to the local path, that leave out the
			' files under this season's LocalINI and LocalDB folders.
			filesToExclude = "LocalINI\" & season.Code.Value & "\*.* LocalDB\" & season.Code.Value & "\*.*"

            LogFile.Log(GBasicCS.TraceLevel.Verbose, String.Format("Compress local data to file [{0}]", GetArchivePath(path)))
            ' Uses GB.ZIPFiles with a Boolean result instead of a GZip instance. No rename
            ' callback applies, and a failure records no error in this method.
            If GB.ZIPFiles(season.Code.Value, files, GetArchivePath(path), False, True, True, filesToExclude, "", EZipFactor.eFactor5, False) Then
				Return TaskResultEnum.Success
			Else
				Return TaskResultEnum.Failure
			End If
		End Function

		Public Overrides Function Restore(ByVal companyCode As String, ByVal season As GSeason, ByVal path As String) As TaskResultEnum
			Return UnzipFiles(GetArchivePath(path), GB.GLocalPath)
		End Function

		Private Function GetArchivePath(ByVal path As String) As String
			Return System.IO.Path.Combine(path, "LocalData.zip")
		End Function
	End Class

	''' <summary>
	''' Zips the .ini and .mdb files of the local folder into Admin.zip, leaving out the Admin
	''' subfolder, and restores them into the local folder.
	''' </summary>
	Private Class AdminDataBackupTask
		Inherits BackupTask

		Public Overrides Function Archive(ByVal companyCode As String, ByVal season As GSeason, ByVal path As String) As TaskResultEnum
			Dim files As GCollectionString
            Dim filesToExclude As String

			files = New GCollectionString()
			files.Add(GB.GLocalPath & "\*.ini", Nothing, Nothing, Nothing)
            files.Add(GB.GLocalPath & "\*.mdb", Nothing, Nothing, Nothing)
            filesToExclude = "Admin\*.*"

            LogFile.Log(GBasicCS.TraceLevel.Verbose, String.Format("Compress admin data to file [{0}]", GetArchivePath(path)))
            If GB.ZIPFiles(season.Code.Value, files, GetArchivePath(path), False, True, True, filesToExclude, "", EZipFactor.eFactor5, False) Then
                Return TaskResultEnum.Success
            Else
                Return TaskResultEnum.Failure
            End If
        End Function

		Public Overrides Function Restore(ByVal companyCode As String, ByVal season As GSeason, ByVal path As String) As TaskResultEnum
			Return UnzipFiles(GetArchivePath(path), GB.GLocalPath)
		End Function

		Private Function GetArchivePath(ByVal path As String) As String
			Return System.IO.Path.Combine(path, "Admin.zip")
		End Function
	End Class

    ''' <summary>
    ''' Shared logic for contents kept in a database reached through a DSN. An Access file is zipped
    ''' as &lt;content&gt;.zip, while a SQL Server database is backed up as &lt;content&gt;.bak,
    ''' both in the backup folder.
    ''' </summary>
    Private MustInherit Class DatabaseBackupTask
        Inherits BackupTask

        ''' <summary>
        ''' A missing DSN is a Failure and a missing Access file only NothingDone. A SQL Server
        ''' database absent on the server also gives NothingDone, through SaveSQLServerDB. The
        ''' Access file is zipped without recursion or relative paths, leaving the entry name to
        ''' this class's rename callback.
        ''' </summary>
        Protected Function ArchiveDatabase(ByVal dsn As GDsn, ByVal content As EBackupContent, ByVal season As GSeason, ByVal path As String) As TaskResultEnum
            Dim sourceList() As String
            Dim sqlServerBackupDirectory As String

            If dsn Is Nothing Then
                GADMI.Error.InitWithString("DSN not found", EErrorLevel.eError, Me.GetType().Name, System.Reflection.MethodBase.GetCurrentMethod().Name, content.ToString(), "", 0, "")
                Return TaskResultEnum.Failure
            End If

            Select Case dsn.Type
				Case EDBDriverType.eDBDriverType_MSAccess
					If Not File.Exists(dsn.AccessDBQ) Then
						LogFile.Log(GBasicCS.TraceLevel.Warning, String.Format("Database not found [{0}]", dsn.AccessDBQ))
						Return TaskResultEnum.NothingDone
					End If
					sourceList = New String() {dsn.AccessDBQ}
					Return ZipFiles(zip, season, sourceList, GetMSAccessArchivePath(path, content), False, False)
				Case EDBDriverType.eDBDriverType_SQLServer
					sqlServerBackupDirectory = GetSQLServerBackupDirectory(content)
					If String.IsNullOrEmpty(sqlServerBackupDirectory) Then
						GADMI.Error.InitWithString("SQL Server backup directory is not specified", EErrorLevel.eError, Me.GetType().Name, System.Reflection.MethodBase.GetCurrentMethod().Name, content.ToString(), "", 0, "")
						Return TaskResultEnum.Failure
					End If
					Return SaveSQLServerDB(dsn, content, path, sqlServerBackupDirectory)
				Case Else
					GADMI.Error.InitWithString("Invalid DSN type", EErrorLevel.eError, Me.GetType().Name, "Archive", dsn.Name & " " & CInt(dsn.Type))
					Return TaskResultEnum.Failure
            End Select
        End Function

        ''' <summary>
        ''' Mirrors ArchiveDatabase. The archived Access entry carries only the file name, so
        ''' extracting into the folder of the DSN's database file puts it at that file's path when
        ''' the name is unchanged. A missing zip is a Failure, so this method never returns
        ''' NothingDone.
        ''' </summary>
        Protected Function RestoreDatabase(ByVal dsn As GDsn, ByVal content As EBackupContent, ByVal season As GSeason, ByVal path As String) As TaskResultEnum
            Dim sourceList() As String
			Dim sqlServerBackupDirectory As String

			If dsn Is Nothing Then
                GADMI.Error.InitWithString("DSN not found", EErrorLevel.eError, Me.GetType().Name, "Archive", content.ToString())
                Return TaskResultEnum.Failure
            End If

			Select Case dsn.Type
				Case EDBDriverType.eDBDriverType_MSAccess
					sourceList = New String() {dsn.AccessDBQ}
					Return UnzipFiles(GetMSAccessArchivePath(path, content), (New FileInfo(dsn.AccessDBQ)).DirectoryName)
				Case EDBDriverType.eDBDriverType_SQLServer
					sqlServerBackupDirectory = GetSQLServerBackupDirectory(content)
					If String.IsNullOrEmpty(sqlServerBackupDirectory) Then
						GADMI.Error.InitWithString("SQL Server backup directory is not specified", EErrorLevel.eError, Me.GetType().Name, "Archive", content.ToString())
						Return TaskResultEnum.Failure
					End If
					Return RestoreSQLServerDB(dsn, content, path, sqlServerBackupDirectory)
				Case Else
					GADMI.Error.InitWithString("Invalid DSN type", EErrorLevel.eError, Me.GetType().Name, "Archive", dsn.Name & " " & CInt(dsn.Type))
					Return TaskResultEnum.Failure
            End Select
        End Function

		''' <summary>
		''' Reads GUIAdmin.ini under the local Admin folder. It first tries [Backup] with the
		''' content's name as key, for example Stock, and falls back to [Backup] SQLServerPath when
		''' that entry is absent or empty. An empty result makes the caller fail before any server
		''' connection.
		''' </summary>
		Private Function GetSQLServerBackupDirectory(ByVal content As EBackupContent) As String
			Dim config As GBasic.GConfig

			Dim backupDirectory As String
			backupDirectory = ""
			config = New GBasic.GConfig()
			config.Init(GB.GLocalPath & "\Admin\GUIAdmin.ini")
			If config.ReadString("Backup", content.ToString(), "", backupDirectory, False) AndAlso Not String.IsNullOrEmpty(backupDirectory) Then
				Return backupDirectory
			End If
			config.ReadString("Backup", "SQLServerPath", "", backupDirectory, False)

			Return backupDirectory
		End Function

        ''' <summary>
        ''' The server writes &lt;content&gt;.bak into SQLServerBackupDirectory, and this machine
        ''' then checks the file and moves it into dest. After a successful Connect, the connection
        ''' is closed on every path before the file is checked.
        ''' </summary>
        Private Function SaveSQLServerDB(ByVal dsn As GDsn, ByVal content As EBackupContent, ByVal dest As String, ByVal SQLServerBackupDirectory As String) As TaskResultEnum
			Dim archiveFile As GBasicFile
            Dim server As GSQLServer

			archiveFile = New GBasicFile(GetSQLServerArchivePath(SQLServerBackupDirectory, content))
			server = New GSQLServer()

            LogFile.Log(GBasicCS.TraceLevel.Verbose, String.Format("Connect Server {0}", dsn.SQLServer))
            If Not server.Connect(dsn.SQLServer, GB.UserName, GB.Password) Then
                Return TaskResultEnum.Failure
			End If

            If Not server.IsExistDatabase(dsn.SQLDatabase) Then
                server.Disconnect()
                LogFile.Log(GBasicCS.TraceLevel.Warning, String.Format("Database [{0}] not found", dsn.SQLDatabase))
                Return TaskResultEnum.NothingDone
            End If

            LogFile.Log(GBasicCS.TraceLevel.Verbose, String.Format("Make backup to file [{0}]", archiveFile.Path))
            ' The logical name passed is the content name, the same one RestoreSQLServerDB passes,
            ' so a backup and its restore agree.
            If Not server.BackupDB(dsn.SQLDatabase, archiveFile.Path, GetLogicalName(content)) Then
                server.Disconnect()
                Return TaskResultEnum.Failure
            End If

            server.Disconnect()
			LogFile.Log(GBasicCS.TraceLevel.Verbose, String.Format("Test accessibility to file [{0}]", archiveFile.Path))
			If Not archiveFile.IsAccessible(True) Then
				Return TaskResultEnum.Failure
			End If

            LogFile.Log(GBasicCS.TraceLevel.Verbose, String.Format("Move file to [{0}]", System.IO.Path.Combine(dest, archiveFile.GetName())))
            ' Moved rather than copied, so the file leaves SQLServerBackupDirectory and the backup
            ' folder holds the only copy.
            If Not archiveFile.Move(System.IO.Path.Combine(dest, archiveFile.GetName())) Then
                Return TaskResultEnum.Failure
            End If

            Return TaskResultEnum.Success
        End Function

		''' <summary>
		''' Reverses SaveSQLServerDB. The &lt;content&gt;.bak in the backup folder must be
		''' accessible before the server is contacted. It is then copied into
		''' SQLServerBackupDirectory, and the server restores dsn.SQLDatabase from there. Copying
		''' keeps the file in the backup folder, so the same backup can be restored again.
		''' </summary>
		Private Function RestoreSQLServerDB(ByVal dsn As GDsn, ByVal content As EBackupContent, ByVal path As String, ByVal SQLServerBackupDirectory As String) As TaskResultEnum
			Dim archiveFile As GBasicFile
			Dim server As GSQLServer

			archiveFile = New GBasicFile(GetSQLServerArchivePath(path, content))
			If Not archiveFile.IsAccessible(True) Then
				LogFile.Log(GBasicCS.TraceLevel.Verbose, "No backup file found")
				Return TaskResultEnum.Failure
			End If

			server = New GSQLServer()
			LogFile.Log(GBasicCS.TraceLevel.Verbose, String.Format("Connect Server {0}", dsn.SQLServer))
			If Not server.Connect(dsn.SQLServer, GB.UserName, GB.Password) Then
				Return TaskResultEnum.Failure
			End If

			LogFile.Log(GBasicCS.TraceLevel.Verbose, String.Format("Move file to [{0}]", GetSQLServerArchivePath(SQLServerBackupDirectory, content)))
			If Not archiveFile.Copy(GetSQLServerArchivePath(SQLServerBackupDirectory, content), True) Then
				server.Disconnect()
				Return TaskResultEnum.Failure
			End If

			LogFile.Log(GBasicCS.TraceLevel.Verbose, String.Format("Restore SQL Server database {0}", dsn.SQLDatabase))
			If Not server.RestoreDB(dsn.SQLDatabase, GetSQLServerArchivePath(SQLServerBackupDirectory, content), GetLogicalName(content)) Then
				server.Disconnect()
				Return TaskResultEnum.Failure
			End If
			server.Disconnect()

			Return TaskResultEnum.Success
        End Function

        ''' <summary>
        ''' The server-side file and the archived file share one name, for example Accounting.bak,
        ''' so the same helper serves both folders.
        ''' </summary>
        Private Function GetSQLServerArchivePath(ByVal path As String, ByVal content As EBackupContent) As String
            Return System.IO.Path.Combine(path, content.ToString() & ".bak")
        End Function

        Private Function GetMSAccessArchivePath(ByVal path As String, ByVal content As EBackupContent) As String
            Return System.IO.Path.Combine(path, content.ToString() & ".zip")
        End Function

        Private Function GetLogicalName(ByVal content As EBackupContent) As String
            Return content.ToString()
        End Function

        ''' <summary>
        ''' Unlike the other callbacks, this one ignores OrigItemName and keeps only the text after
        ''' the last "/" of every entry, so x/y/Account.mdb is stored as Account.mdb. With no slash,
        ''' LastIndexOf gives -1 and the whole name is kept.
        ''' </summary>
        Private Sub zip_ZipRenameCallback(ByRef ItemName As String, ByRef iDate As Integer, ByRef iTime As Integer, ByRef lAttrib As Integer, ByRef OrigItemName As String, ByRef rc As Integer) Handles zip.ZipRenameCallback
            LogFile.Log(GBasicCS.TraceLevel.Verbose, String.Format("Change UNC ItemName for [{0}]", ItemName))
            ItemName = ItemName.Substring(ItemName.LastIndexOf("/"c) + 1)
        End Sub

        ''' <summary>
        ''' This instance is used by ArchiveDatabase; CRMBackupTask declares its own instance for
        ''' photos.
        ''' </summary>
        Private WithEvents zip As GZip = New GZip()
    End Class

    ''' <summary>
    ''' Each concrete database task passes its module's DSN for the company code and a fixed content
    ''' value. That value also names the .zip or .bak file and the SQL Server logical name.
    ''' </summary>
    Private Class AccountingBackupTask
        Inherits DatabaseBackupTask

        Public Overrides Function Archive(ByVal companyCode As String, ByVal season As GSeason, ByVal path As String) As TaskResultEnum
            Return ArchiveDatabase(GAccount.GA.GetDSN(companyCode), EBackupContent.Accounting, season, path)
        End Function

        Public Overrides Function Restore(ByVal companyCode As String, ByVal season As GSeason, ByVal path As String) As TaskResultEnum
            Return RestoreDatabase(GAccount.GA.GetDSN(companyCode), EBackupContent.Accounting, season, path)
        End Function
    End Class

    Private Class InvoicingBackupTask
        Inherits DatabaseBackupTask

        Public Overrides Function Archive(ByVal companyCode As String, ByVal season As GSeason, ByVal path As String) As TaskResultEnum
            Return ArchiveDatabase(GInvoicing.GI.GetDSN(companyCode), EBackupContent.Invoicing, season, path)
        End Function

        Public Overrides Function Restore(ByVal companyCode As String, ByVal season As GSeason, ByVal path As String) As TaskResultEnum
            Return RestoreDatabase(GInvoicing.GI.GetDSN(companyCode), EBackupContent.Invoicing, season, path)
        End Function
	End Class

	''' <summary>
	''' The configurator is asked for the DSN on every call, so Archive and Restore each use the
	''' configuration current at that moment.
	''' </summary>
	Private Class StockBackupTask
		Inherits DatabaseBackupTask

		Public Overrides Function Archive(ByVal companyCode As String, ByVal season As GSeason, ByVal path As String) As TaskResultEnum
			Return ArchiveDatabase(GStock.GGStock.GetDatabaseConfigurator().GetDSN(companyCode), EBackupContent.Stock, season, path)
		End Function

		Public Overrides Function Restore(ByVal companyCode As String, ByVal season As GSeason, ByVal path As String) As TaskResultEnum
			Return RestoreDatabase(GStock.GGStock.GetDatabaseConfigurator().GetDSN(companyCode), EBackupContent.Stock, season, path)
		End Function
	End Class

	Private Class DTABackupTask
		Inherits DatabaseBackupTask

		Public Overrides Function Archive(ByVal companyCode As String, ByVal season As GSeason, ByVal path As String) As TaskResultEnum
			Return ArchiveDatabase(GDta.GGDta.GetDatabaseConfigurator().GetDSN(companyCode), EBackupContent.DTA, season, path)
		End Function

		Public Overrides Function Restore(ByVal companyCode As String, ByVal season As GSeason, ByVal path As String) As TaskResultEnum
			Return RestoreDatabase(GDta.GGDta.GetDatabaseConfigurator().GetDSN(companyCode), EBackupContent.DTA, season, path)
		End Function
	End Class

    ''' <summary>
    ''' Backs up the CRM database plus the .jpg files of the client photo folder, stored in
    ''' Photos.zip.
    ''' </summary>
    Private Class CRMBackupTask
        Inherits DatabaseBackupTask

        Public Overrides Function Archive(ByVal companyCode As String, ByVal season As GSeason, ByVal path As String) As TaskResultEnum
            Dim result As TaskResultEnum
            Dim sourceFiles() As String

            ' Only a failed database step stops the photo step. After NothingDone from the
            ' database, the method's result comes from the photo step when photos exist.
            result = ArchiveDatabase(GGC.GetDSN(companyCode), EBackupContent.CRM, season, path)
            If result = TaskResultEnum.Failure Then
                Return result
            End If

            ' An empty photo path is a failure. A missing folder or a folder without .jpg files
            ' keeps the database step's result, and no Photos.zip is written.
            If String.IsNullOrEmpty(GGC.GClientPhotoPath) Then
                GADMI.Error.InitWithString("GClientPhotoPath is empty", EErrorLevel.eError, Me.GetType().Name, "Archive", "", "")
                Return TaskResultEnum.Failure
            End If

            If Not Directory.Exists(GGC.GClientPhotoPath) OrElse Directory.GetFiles(GGC.GClientPhotoPath, "*.jpg").Length = 0 Then
                LogFile.Log(GBasicCS.TraceLevel.Information, String.Format("No photo files found in [{0}]", GGC.GClientPhotoPath))
                Return result
            End If

            LogFile.Log(GBasicCS.TraceLevel.Information, "Archive photo files")
            sourceFiles = New String() {GGC.GClientPhotoPath & "\*.jpg"}
            Return ZipFiles(zip, season, sourceFiles, GetArchivePhotoPath(path), True, True)
        End Function

        ''' <summary>
        ''' A Failure from the database step aborts. Otherwise photos are extracted when Photos.zip
        ''' exists, and a backup without it still counts as Success.
        ''' </summary>
        Public Overrides Function Restore(ByVal companyCode As String, ByVal season As GSeason, ByVal path As String) As TaskResultEnum
            Dim result As TaskResultEnum

            result = RestoreDatabase(GGC.GetDSN(companyCode), EBackupContent.CRM, season, path)
            If result = TaskResultEnum.Failure Then
                Return result
            End If

            If File.Exists(GetArchivePhotoPath(path)) Then
                Return UnzipFiles(GetArchivePhotoPath(path), GGC.GClientPhotoPath)
            End If

            Return TaskResultEnum.Success
        End Function

        Private Function GetArchivePhotoPath(ByVal path As String) As String
            Return System.IO.Path.Combine(path, "Photos.zip")
        End Function

        ''' <summary>
        ''' Bound to this class's own zip field. For UNC sources only the file name is kept, so
        ''' photos extract flat into GClientPhotoPath.
        ''' </summary>
        Private Sub zip_ZipRenameCallback1(ByRef ItemName As String, ByRef iDate As Integer, ByRef iTime As Integer, ByRef lAttrib As Integer, ByRef OrigItemName As String, ByRef rc As Integer) Handles zip.ZipRenameCallback
            If OrigItemName.StartsWith("//") Then
                LogFile.Log(GBasicCS.TraceLevel.Verbose, String.Format("Change UNC ItemName for [{0}]", ItemName))
                ItemName = ItemName.Substring(ItemName.LastIndexOf("/"c) + 1)
            End If
        End Sub

        Private WithEvents zip As GZip = New GZip()
    End Class

    ''' <summary>
    ''' Follows the plain database pattern, taking its DSN from GSale.GSL.
    ''' </summary>
    Private Class SharedSaleBackupTask
        Inherits DatabaseBackupTask

        Public Overrides Function Archive(ByVal companyCode As String, ByVal season As GSeason, ByVal path As String) As TaskResultEnum
            Return ArchiveDatabase(GSale.GSL.GetDSN(companyCode), EBackupContent.SharedSale, season, path)
        End Function

        Public Overrides Function Restore(ByVal companyCode As String, ByVal season As GSeason, ByVal path As String) As TaskResultEnum
            Return RestoreDatabase(GSale.GSL.GetDSN(companyCode), EBackupContent.SharedSale, season, path)
        End Function
    End Class

    ''' <summary>
    ''' Success marks the content as saved. NothingDone means the content was absent; Archive
    ''' tolerates it but Restore does not. Failure stops either loop.
    ''' </summary>
    Private Enum TaskResultEnum
		Success
		Failure
		NothingDone
	End Enum
End Class
