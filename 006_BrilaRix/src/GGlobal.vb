' Holds the administration tool's shared state and helpers. LogFile sends all tool logging to one
' trace source and frames sections with rule lines. The GGlobal module keeps the manager objects
' that GGAdmin's constructor creates and GGAdmin.Init opens, along with the message and status
' enums and the file and database utilities. Helpers that work on an Access database open their
' own GMDBDAO on a given path and dispose of it before returning, so they leave the shared MDB
' connection alone. Most file helpers log their operation with its outcome, at Error level when it
' failed.
Imports System.Windows.Forms.Application
Imports GBasic
Imports GBasicCS
Imports GData
Imports System.IO

Public Class LogFile

    ''' <summary>
    ''' One trace source, Tool, is shared by every LogFile call.
    ''' </summary>
    Private Shared trace As New GTrace(TraceSourceEnum.Tool)

#Region "Log"
    ''' <summary>
    ''' Logs msg, then the time elapsed since startDate in seconds with three decimals: a start 1.5
    ''' s earlier gives "Completed in 1.500s". Both lines use the same level.
    ''' </summary>
    Public Shared Sub Log(ByVal level As TraceLevel, ByVal msg As String, ByVal startDate As Date)
        Log(level, msg)
        Dim tmp As Date = Now

        Dim delta As TimeSpan = tmp.Subtract(startDate)
        Log(level, String.Format("Completed in {0:F3}s", delta.TotalSeconds))
    End Sub

    Public Shared Sub Log(ByVal level As TraceLevel, ByVal msg As String)
        trace.Print(level, msg)
    End Sub

    ''' <summary>
    ''' A False status raises the message to Error level, whatever level was asked for.
    ''' </summary>
    Public Shared Sub LogStatus(ByVal level As TraceLevel, ByVal msg As String, ByVal StatusOK As Boolean)
        If StatusOK Then
            Log(level, msg)
        Else
            Log(TraceLevel.Error, msg)
        End If
    End Sub

    ''' <summary>
    ''' A chapter is one line of 65 dashes above the title. A section frames its title between two
    ''' lines of 80 equals signs. All of these lines are logged at Verbose.
    ''' </summary>
    Public Shared Sub LogChapter(ByVal title As String)
        Log(TraceLevel.Verbose, New String("-"c, 65))
        Log(TraceLevel.Verbose, title)
    End Sub

    Public Shared Sub LogSection(ByVal title As String)
        Log(TraceLevel.Verbose, New String("="c, 80))
        Log(TraceLevel.Verbose, title)
        Log(TraceLevel.Verbose, New String("="c, 80))
    End Sub
#End Region


End Class

Module GGlobal

	''' <summary>
	''' Set by GGAdmin.Init once it has run, whether or not it succeeded.
	''' </summary>
	Public InitOK As Boolean
	''' <summary>
	''' Filled by GGAdmin's constructor and used by its methods; GGAdmin.ConnectDB opens MDB.
	''' </summary>
	Public MADMConfig As GMADMConfig

	Public MMessage As GMMessage
	Public config As GConfig
	Public MDB As GMDB
	Public MSeason As GMSeason
	Public MFileSeason As GMFileSeason
	Public GADMI As GGAdmin
	Public MLockDatabase As GMLockDatabase
	Public MCCashState As GMCCashState

    ' Message groups of the BrilaRix message file, as the forms name them.
    Public Enum EMlocalForm
        EMDB = GDeclaration.EGADMDomain.EGADMDfrmDBConfig
        EMTransfer = GDeclaration.EGADMDomain.EGADMDfrmDBTransfert
    End Enum

    Public Enum ETransferFileMessage
        EDeletionDone = 11
    End Enum

    Public Enum EDBMessages
        EGMApplicationMessages = GDeclaration.EGADMDomain.EGADMDDBMessages
        EGMFrmDBTransfert = GDeclaration.EGADMDomain.EGADMDfrmDBTransfert
    End Enum

    ' Status flags of a cash state in the control register (CCashState.Status): those of the shift
    ' (1 not stopped, 4 transmitted; 8 accounted and 16 adjusted, as accounting's CashState has them)
    ' and 32 received by the central site.
    <Flags()> Public Enum GSTCCashStateStatus
        ''' <summary>
        ''' The flags combine, so a cash state that is transmitted and received has Status 4 Or 32 =
        ''' 36.
        ''' </summary>
        ECCSSTransmitted = 4
        ECCSSAccounted = 8
        ECCSSIsAjusted = 16
        ECCSSReceived = 32
    End Enum

    Public Enum EConfirmationMessage
        eBackupRestoreContent = GDeclaration.EGADMDomain.EGADMBackupContent
    End Enum

#Region "SQL file"
    ''' <summary>
    ''' Rebuilds the invoicing database at path so that it keeps only configuration. A blank model
    ''' copy is made in the temp directory, six configuration tables are filled from path, and the
    ''' copy then overwrites path. Any failing step stops the rest and leaves path untouched.
    ''' </summary>
    Public Function CleanInvoicing(ByRef path As String) As Boolean
        Dim db As GMDBDAO
        Dim pathDB As String
        Dim sql As String
        Dim sqlPath As String

        db = New GMDBDAO
        sql = ""
        pathDB = ""
        ' Apostrophes are doubled for the Jet IN clause, so a folder named it's appears as it''s
        ' inside the quotes.
        sqlPath = Replace(path, "'", "''")
        LogFile.Log(TraceLevel.Verbose, "Clean invoicing data")

        'Create GInvoicing.mdb in temp dir
        CleanInvoicing = GBasicGBGlobal_definst.GB.MakeDirectory(GBasicGBGlobal_definst.GB.Temp)
        If CleanInvoicing Then
            pathDB = GBasicGBGlobal_definst.GB.Temp + "\GInvoicing.mdb"
            CleanInvoicing = CopyFile(GBasicGBGlobal_definst.GB.G7Path + "\ModelDB\GInvoicing.mdb", pathDB)
        End If

        If CleanInvoicing Then
            'Connect to DB
            CleanInvoicing = db.Init(pathDB)
        End If

        If CleanInvoicing Then
            ' Each INSERT copies all rows of one table from the database at path into the same
            ' table of the model copy, so the two tables need compatible columns.
            sql = "INSERT INTO Config SELECT * FROM Config in '" & sqlPath & "'"
            CleanInvoicing = db.ExecuteQuery(sql)
            LogFile.LogStatus(TraceLevel.Info, "Restore Config", CleanInvoicing)
        End If

        If CleanInvoicing Then
            sql = "INSERT INTO AdjAccount SELECT * FROM AdjAccount in '" & sqlPath & "'"
            CleanInvoicing = db.ExecuteQuery(sql)
            LogFile.LogStatus(TraceLevel.Info, "Restore AdjAccount", CleanInvoicing)
        End If

        If CleanInvoicing Then
            sql = "INSERT INTO GroupConfig SELECT * FROM GroupConfig in '" & sqlPath & "'"
            CleanInvoicing = db.ExecuteQuery(sql)
            LogFile.LogStatus(TraceLevel.Info, "Restore GroupConfig", CleanInvoicing)
        End If

        If CleanInvoicing Then
            sql = "INSERT INTO PaymentDateCalculation SELECT * FROM PaymentDateCalculation in '" & sqlPath & "'"
            CleanInvoicing = db.ExecuteQuery(sql)
            LogFile.LogStatus(TraceLevel.Info, "Restore PaymentDateCalculation", CleanInvoicing)
        End If

        If CleanInvoicing Then
            sql = "INSERT INTO StartPaymentDateCalculation SELECT * FROM StartPaymentDateCalculation in '" & sqlPath & "'"
            CleanInvoicing = db.ExecuteQuery(sql)
            LogFile.LogStatus(TraceLevel.Info, "Restore StartPaymentDateCalculation", CleanInvoicing)
        End If

        If CleanInvoicing Then
            sql = "INSERT INTO LetterConfig SELECT * FROM LetterConfig in '" & sqlPath & "'"
            CleanInvoicing = db.ExecuteQuery(sql)
            LogFile.LogStatus(TraceLevel.Info, "Restore LetterConfig", CleanInvoicing)
        End If

        If CleanInvoicing Then

            ' The connection is closed before the copy so the temporary file can be read and
            ' copied over path.
            db.Dispose()

            CleanInvoicing = CopyFile(pathDB, path)
        Else
            db.Dispose()
        End If

    End Function

    ''' <summary>
    ''' Empties three transmission-state tables. Every DELETE runs even after an earlier one fails,
    ''' and the result is True only if all three succeed. The connection is disposed even when
    ''' opening it failed.
    ''' </summary>
    Public Function CleanTransmission(ByVal path As String) As Boolean
        Dim db As GMDBDAO
        Dim sql As String

        db = New GMDBDAO

        CleanTransmission = db.Init(path)

        If CleanTransmission Then
            sql = "DELETE FROM AccountState"
            CleanTransmission = db.ExecuteQuery(sql)

            sql = "DELETE FROM SCTransmissionState"
            CleanTransmission = db.ExecuteQuery(sql) And CleanTransmission

            sql = "DELETE FROM TransmissionState"
            CleanTransmission = db.ExecuteQuery(sql) And CleanTransmission
        End If

        db.Dispose()

    End Function

#End Region

#Region "Last ticket produced"

    ''' <summary>
    ''' Purpose:  Clean all last ticket number (used when cashstate Z done)
    ''' </summary>
    ''' <param name="ResetLastTicketProduced"></param>
    ''' <returns>True if successful</returns>
    ''' <remarks>Remove lastTicketProduced in the register et lastTicketNumber table in GDevice.mdb</remarks>
    Public Function CleanLastTicketNumber(ByVal ResetLastTicketProduced As Boolean) As Boolean
        ' With ResetLastTicketProduced, the registry counter is reset first, and a failure there
        ' returns False without touching GDevice.MDB. In every other case the GDevice table is
        ' cleared.
        If ResetLastTicketProduced Then
            If Not CleanLastTicketNumberInRegistry() Then
                Return False
            End If
        End If

        Return CleanLastTicketNumberInGDeviceMDB(GBasicGBGlobal_definst.GB.GPath)
    End Function


    Public Function CleanLastTicketNumberInRegistry() As Boolean
        ' Stores 0 as the last ticket produced.
        CleanLastTicketNumberInRegistry = GBasicGBGlobal_definst.GB.LastTicketProducedStore(0)
        LogFile.LogStatus(TraceLevel.Verbose, "Clean last ticket number in registry", CleanLastTicketNumberInRegistry)

    End Function

    Public Function CleanLastTicketNumberInGDeviceMDB(ByVal path As String) As Boolean
        Dim db As GMDBDAO
        Dim pathGDEV As String

        db = New GMDBDAO

        ' GDevice.MDB is looked for in the DB subfolder of path, which is GB.GPath when called
        ' from CleanLastTicketNumber.
        pathGDEV = IO.Path.Combine(path, "DB\GDevice.MDB")
        CleanLastTicketNumberInGDeviceMDB = db.Init(pathGDEV)
        If CleanLastTicketNumberInGDeviceMDB Then
            CleanLastTicketNumberInGDeviceMDB = db.ExecuteQuery("DELETE FROM LastTicketNumber")
        End If

        db.Dispose()

        LogFile.LogStatus(TraceLevel.Verbose, "Delete last ticket number", CleanLastTicketNumberInGDeviceMDB)
    End Function

#End Region

    ''' <summary>
    ''' Shifts every calendar period by nbDays, then cuts the calendar at the end of EndSeason. With
    ''' nbDays 7, a period from the 1st to the 10th becomes the 8th to the 17th. EndSeason is ByRef,
    ''' so the caller sees it moved to the last second of its day.
    ''' </summary>
    Public Function TranslateAllPeriods(ByRef path As String, ByRef nbDays As Integer, ByRef EndSeason As GBasic.GBDate) As Boolean
        Dim db As GMDBDAO
        Dim sql As String

        db = New GMDBDAO

        LogFile.Log(TraceLevel.Verbose, String.Format("Translate calendar perdiods ({0} days)", nbDays))

        TranslateAllPeriods = db.Init(path)

        If TranslateAllPeriods Then

            ' Adding a day and then taking away a second turns midnight of the end day into
            ' 23:59:59 of that day, so periods on the last day are kept.
            EndSeason.Value = DateAdd(Microsoft.VisualBasic.DateInterval.Day, 1, EndSeason.Value)
            EndSeason.Value = DateAdd(Microsoft.VisualBasic.DateInterval.Second, -1, EndSeason.Value)

            ' All four statements run inside one transaction, and EndTransaction receives whether
            ' all of them succeeded.
            db.BeginTransaction()

            sql = "UPDATE Period SET StartDate=dateadd('d'," & CType(nbDays, String) & ",Period.StartDate)"
            TranslateAllPeriods = db.ExecuteQuery(sql)
            If TranslateAllPeriods Then
                sql = "UPDATE Period SET EndDate=dateadd('d'," & CType(nbDays, String) & ",Period.EndDate)"
                TranslateAllPeriods = db.ExecuteQuery(sql)
            End If

            If TranslateAllPeriods Then
                ' Periods that now start after the season end are dropped, and those running past
                ' it are cut back to end there.
                sql = "DELETE FROM Period WHERE StartDate >=" + EndSeason.DateTimeVBtoSQL(db.BaseType)
                TranslateAllPeriods = db.ExecuteQuery(sql)
            End If

            If TranslateAllPeriods Then
                sql = "UPDATE Period SET EndDate=" + EndSeason.DateTimeVBtoSQL(db.BaseType)
                sql = sql + " WHERE EndDate >" + EndSeason.DateTimeVBtoSQL(db.BaseType)
                TranslateAllPeriods = db.ExecuteQuery(sql)
            End If
            db.EndTransaction(TranslateAllPeriods)
        End If

        db.Dispose()

    End Function

    ''' <summary>
    ''' Reads ini\ginvoicing.ini under path; the local config shadows the module's config field. A
    ''' DriverType of ACCESS, which is also the default passed to ReadString, gives False. Any other
    ''' type returns whether the Server key, default (local), was read into SQLServer. If the
    ''' DriverType read fails, the function returns VB's default of False.
    ''' </summary>
    Public Function IsInvoicingSQL(ByRef path As String, ByRef SQLServer As String) As Boolean
        Dim config As New GBasic.GConfig
        Dim DatabaseType As String = ""

        'chargement du fichier .ini
        config.Init(path + "\ini\ginvoicing.ini")
        If config.ReadString("Database", "DriverType", "ACCESS", DatabaseType, False) Then
            If DatabaseType = "ACCESS" Then
                IsInvoicingSQL = False
            Else
                IsInvoicingSQL = config.ReadString("Database", "Server", "(local)", SQLServer, False)

            End If
        End If
    End Function

    Public Function DeleteAllDirectory(ByVal path As String) As Boolean

        ' A missing directory counts as success, and any exception from the deletion gives False.
        DeleteAllDirectory = True

        Try
            If Directory.Exists(path) Then
                DeleteAllDirectory = GBasicGBGlobal_definst.GB.DeleteAllDirectory(path)
            End If
        Catch Ex As Exception
            DeleteAllDirectory = False
        End Try

        LogFile.LogStatus(TraceLevel.Info, String.Format("Delete directory [{0}]", path), DeleteAllDirectory)
    End Function

    ''' <summary>
    ''' Copies one named subdirectory: when directory is DB, root\DB goes to dest\DB.
    ''' </summary>
    Public Function CopyAllDirectory(ByVal root As String, ByVal dest As String, ByVal directory As String) As Boolean
        Return CopyAllDirectory(IO.Path.Combine(root, directory), IO.Path.Combine(dest, directory))
    End Function

    Public Function CopyAllDirectory(ByVal rootPath As String, ByVal destPath As String) As Boolean
        Dim ret As Boolean

        Try
            ' A missing source directory returns True without copying or logging. An exception
            ' returns False, also without logging.
            If Directory.Exists(rootPath) Then
                ret = GBasicGBGlobal_definst.GB.CopyAllDirectory(rootPath, destPath, "*.*", True)
                LogFile.LogStatus(TraceLevel.Info, String.Format("Copy directory from [{0}] to [{1}]", rootPath, destPath), ret)
                Return ret
            End If
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Logs before copying; the outcome is neither logged nor returned.
    ''' </summary>
    Public Sub CopyFilesInDirectory(ByVal rootPath As String, ByVal destPath As String, ByVal pattern As String)
        LogFile.Log(TraceLevel.Info, String.Format("Copy {2} files from [{0}] to [{1}]", rootPath, destPath, pattern))
        GBasicGBGlobal_definst.GB.CopyFilesInDirectory(rootPath, destPath, pattern)
    End Sub

    ''' <summary>
    ''' exceptFiles lists files to keep; the overload below passes Nothing for it.
    ''' </summary>
    Public Sub DeleteFilesInDirectory(ByVal path As String, ByVal pattern As String, ByVal exceptFiles As Collection)
        LogFile.Log(TraceLevel.Info, String.Format("Delete {0} files in [{1}]", pattern, path))
        GBasicGBGlobal_definst.GB.DeleteFilesInDirectory(path, pattern, exceptFiles)
    End Sub

    Public Sub DeleteFilesInDirectory(ByVal path As String, ByVal pattern As String)
        LogFile.Log(TraceLevel.Info, String.Format("Delete {0} files in [{1}]", pattern, path))
        GBasicGBGlobal_definst.GB.DeleteFilesInDirectory(path, pattern, Nothing)
    End Sub

    Public Function CopyFile(ByVal sourceFile As String, ByVal destFile As String) As Boolean
        Dim ret As Boolean
        ret = GBasicGBGlobal_definst.GB.CopyFile(sourceFile, destFile, True)
        LogFile.LogStatus(TraceLevel.Info, String.Format("Copy file from [{0}] to [{1}]", sourceFile, destFile), ret)
        Return ret
    End Function

    ''' <summary>
    ''' A file that does not exist counts as deleted. An exception from File.Delete, such as one
    ''' raised for a locked file, gives False.
    ''' </summary>
    Public Function DeleteFile(ByVal path As String) As Boolean
        DeleteFile = True
        Try
            If System.IO.File.Exists(path) Then
                System.IO.File.Delete(path)
            End If
        Catch Ex As Exception
            DeleteFile = False
        End Try

        LogFile.LogStatus(TraceLevel.Info, String.Format("Delete file [{0}]", path), DeleteFile)
    End Function

    ''' <summary>
    ''' Logs before the call; the outcome is not reported.
    ''' </summary>
    Public Sub DeleteDirInDirectory(ByVal path As String)
        LogFile.Log(TraceLevel.Info, String.Format("Delete all directories in [{0}]", path))
        GBasicGBGlobal_definst.GB.DeleteDirInDirectory(path)
    End Sub
End Module
