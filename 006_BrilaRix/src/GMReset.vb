' Wipes and rebuilds the sale data of a workstation, and resets rental and client data. ResetSale
' clears shared sale data, then deletes company, supervision, season and print files. On a central
' machine it also drops or cleans the accounting and invoicing databases; on a cash desk it
' deletes everything. InitSale instead restores the DB and INI folders from model copies and moves
' the season transmission database under G7Path. The private ResetSQLServerGAccount and
' ResetGInvoicing share one drop-database retry loop, and most steps log their outcome and fold it
' into a Boolean result.
Option Strict Off
Option Explicit On

Imports System.Reflection
Imports GBasic
Imports GDevice
Imports GGCLient
Imports GTransmission
Imports System.IO


Public Class GMReset

    ' Delete both Sale and Transmission database from data and support directory.
    ' Reinit Sequence for central
    ' Delete Support Directory printed 
    Public Function ResetSale(ByVal companyCode As String, ByVal cashDeskCode As String) As Boolean

        Dim ret1 As Boolean, ret2 As Boolean, ret3 As Boolean, ret4 As Boolean
        Dim supportpath As String, companypath As String
        Dim BaseType As GBasic.GDeclaration.EDBDriverType, newbasetype As GBasic.GDeclaration.EDBDriverType
        Dim keepFiles As Collection
        Dim activeCode As GSeason
        Dim currentcode As GSeason

        ' All four step flags start True, so a step that the current path skips never fails the
        ' combined result.
        ret1 = True
        ret2 = True
        ret3 = True
        ret4 = True

        currentcode = New GSeason
        activeCode = New GSeason
        ' Both seasons are looked up before any connection is dropped; their codes are compared
        ' below for the ticket-number cleanup.
        currentcode.FindCurrent()
        activeCode.FindActive()

        companypath = Path.Combine(Path.Combine(GBasicGBGlobal_definst.GB.GPath, "DB"), companyCode)
        supportpath = Path.Combine(GBasicGBGlobal_definst.GB.GPath, "Supervision")

        ' On a central machine, shared data is reset globally and the accounting and invoicing
        ' databases are handled too; otherwise only this cash desk's share is reset.
        If GGlobal.GADMI.IsCentral Then

            ' Both driver types are read here, ahead of DisconnectAll, and used after it to choose
            ' how each database is reset.
            BaseType = GAccountGAGlobal_definst.GA.BaseType
            newbasetype = GInvoicingGIGlobal_definst.GI.BaseType

            ' A reset is attempted only on a live connection; without one the step counts as
            ' success.
            If GSaleGSLGlobal_definst.GSL.IsConnected Then
                ret1 = GSaleGSLGlobal_definst.GSL.ResetSharedDB(True)
                LogFile.LogStatus(CType(3, GBasicCS.TraceLevel), "Reset shared data", ret1)
            Else
                ret1 = True
            End If

            GGlobal.GADMI.DisconnectAll()

            ' GInvoicing.mdb is kept so that ResetGInvoicing can clean it in place when invoicing
            ' does not use driver type 2.
            keepFiles = New Collection
            keepFiles.Add("GInvoicing.mdb", "GInvoicing.mdb", Nothing, Nothing)
            GGlobal.DeleteFilesInDirectory(companypath, "*.*", keepFiles)
            GGlobal.DeleteDirInDirectory(companypath)

            GGlobal.DeleteFilesInDirectory(supportpath, "*.*")

            ' The accounting database is dropped on its server only for driver type 2; for other
            ' types only the file deletion above happens, and ret2 stays True.
            If BaseType = CType(2, GBasic.GDeclaration.EDBDriverType) Then
                ret2 = ResetSQLServerGAccount(companyCode)
            End If

            ret3 = ResetGInvoicing(companyCode, System.IO.Path.Combine(companypath, "GInvoicing.mdb"), newbasetype)

            ' Passes True only when the active season code equals the current season code.
            GGlobal.CleanLastTicketNumber((activeCode.Code.Value = currentcode.Code.Value))

        Else

            If GSaleGSLGlobal_definst.GSL.IsConnected Then
                ret1 = GSaleGSLGlobal_definst.GSL.ResetSharedDBForCashDesk(companyCode, cashDeskCode, True)
            Else
                ret1 = True
            End If

            GGlobal.GADMI.DisconnectAll()

            ' There is no keep list here, so GInvoicing.mdb is deleted too, unlike on the central
            ' path.
            GBasicGBGlobal_definst.GB.DeleteFilesInDirectory(companypath, "*.*", Nothing)
            GBasicGBGlobal_definst.GB.DeleteDirInDirectory(companypath)

            GBasicGBGlobal_definst.GB.DeleteFilesInDirectory(supportpath, "*.*", Nothing)

            GGlobal.CleanLastTicketNumber(True)

        End If

        ' Delete all files except GTransmission
        If GBasicGBGlobal_definst.GB.ActiveSeasonCode <> "" Then
            ' Only the season's GTransmission.MDB survives the deletion, and it is then cleaned
            ' rather than removed.
            keepFiles = New Collection
            keepFiles.Add("GTransmission.MDB", "GTransmission.MDB", Nothing, Nothing)
            GBasicGBGlobal_definst.GB.DeleteFilesInDirectory(System.IO.Path.Combine(System.IO.Path.Combine(GBasicGBGlobal_definst.GB.GLocalPath, "LocalDB"), GBasicGBGlobal_definst.GB.ActiveSeasonCode), "*.*", keepFiles)
            ret4 = GGlobal.CleanTransmission(GBasicGBGlobal_definst.GB.GLocalPath & "\LocalDB\" & GBasicGBGlobal_definst.GB.ActiveSeasonCode & "\GTransmission.MDB")

        End If

        ' Delete PRINT dir
        GBasicGBGlobal_definst.GB.DeleteFilesInDirectory(GBasicGBGlobal_definst.GB.GLocalPath & "\PRINT\WAIT", "*.*", Nothing)
        GBasicGBGlobal_definst.GB.DeleteFilesInDirectory(GBasicGBGlobal_definst.GB.GLocalPath & "\PRINT\INPROCESS", "*.*", Nothing)


        ' True only if all four tracked steps succeeded; the results of the file and print
        ' deletions are not included.
        ResetSale = (ret1 And ret2 And ret3 And ret4)

    End Function

    ''' <summary>
    ''' Returns a workstation to the state held in the model folders under G7Path. It returns True
    ''' whatever its individual steps report.
    ''' </summary>
    Function InitSale(ByVal companyCode As String, ByVal cashDeskCode As String) As Boolean

        Dim ret As Boolean

        ret = GSaleGSLGlobal_definst.GSL.ResetSharedDBForCashDesk(companyCode, cashDeskCode, True)

        GGlobal.GADMI.DisconnectAll()

        ' Remove G7 files
        If Not GBasicGBGlobal_definst.GB.PathIsRemote(GBasicGBGlobal_definst.GB.GPath) Then
            ' DB and INI are replaced only when GPath is local; on a remote path they are left as
            ' they are.
            GBasicGBGlobal_definst.GB.DeleteAllDirectory(GBasicGBGlobal_definst.GB.GPath & "\DB")
            GBasicGBGlobal_definst.GB.CopyAllDirectory(GBasicGBGlobal_definst.GB.G7Path & "\ModelDB", GBasicGBGlobal_definst.GB.GPath & "\DB", "*.*", True)

            GBasicGBGlobal_definst.GB.DeleteAllDirectory(GBasicGBGlobal_definst.GB.GPath & "\INI")
            GBasicGBGlobal_definst.GB.CopyAllDirectory(GBasicGBGlobal_definst.GB.G7Path & "\ModelINI", GBasicGBGlobal_definst.GB.GPath & "\INI", "*.*", True)

            GBasicGBGlobal_definst.GB.DeleteFilesInDirectory(GBasicGBGlobal_definst.GB.GPath & "\Supervision", "*.*", Nothing)

            ' We may have to restart before defaulting the season
            On Error Resume Next
            ' Errors are suppressed only around this delete, so a missing GSeason.ini does not
            ' stop the reset.
            Kill(GBasicGBGlobal_definst.GB.GPath & "\INI\GSeason.ini")
            On Error GoTo 0
        End If


        ' Remove G7 dir and path for season
        If GBasicGBGlobal_definst.GB.ActiveSeasonCode <> "" Then
            ' Change path for GTransmission
            GBasicGBGlobal_definst.GB.CopyFile(GBasicGBGlobal_definst.GB.GLocalPath & "\LocalDB\" & GBasicGBGlobal_definst.GB.ActiveSeasonCode & "\GTransmission.MDB", GBasicGBGlobal_definst.GB.G7Path & "\LocalDB\GTransmission.MDB", True)

            ' The transmission database and the season's INI files are copied under G7Path first,
            ' because the season folders they come from are deleted a few lines below.
            GBasicGBGlobal_definst.GB.CopyFilesInDirectory(GBasicGBGlobal_definst.GB.GLocalPath & "\LocalINI\" & GBasicGBGlobal_definst.GB.ActiveSeasonCode, GBasicGBGlobal_definst.GB.G7Path & "\LocalINI\", "*.*")

            ' Delete Season directories in DD and INI
            ret = GBasicGBGlobal_definst.GB.DeleteAllDirectory(GBasicGBGlobal_definst.GB.GLocalPath & "\LocalINI\GUISALE\")
            ret = GBasicGBGlobal_definst.GB.CopyAllDirectory(GBasicGBGlobal_definst.GB.GLocalPath & "\LocalINI\" & GBasicGBGlobal_definst.GB.ActiveSeasonCode, GBasicGBGlobal_definst.GB.G7Path & "\LocalINI\", "*.*", True)

            ' Removes the season's local DB and INI folders, including the GTransmission.MDB that
            ' was just copied out.
            ret = GBasicGBGlobal_definst.GB.DeleteAllDirectory(GBasicGBGlobal_definst.GB.GLocalPath & "\LocalDB\" & GBasicGBGlobal_definst.GB.ActiveSeasonCode)
            ret = GBasicGBGlobal_definst.GB.DeleteAllDirectory(GBasicGBGlobal_definst.GB.GLocalPath & "\LocalINI\" & GBasicGBGlobal_definst.GB.ActiveSeasonCode)

            ' This cleans the copy made above in G7Path\LocalDB, not the season copy just deleted.
            ret = GGlobal.CleanTransmission(GBasicGBGlobal_definst.GB.G7Path & "\LocalDB\GTransmission.MDB")

            GGlobal.CleanLastTicketNumber(True)

        End If

        ' Delete PRINT dir
        GBasicGBGlobal_definst.GB.DeleteFilesInDirectory(GBasicGBGlobal_definst.GB.GLocalPath & "\PRINT\WAIT", "*.*", Nothing)
        GBasicGBGlobal_definst.GB.DeleteFilesInDirectory(GBasicGBGlobal_definst.GB.GLocalPath & "\PRINT\INPROCESS", "*.*", Nothing)

        InitSale = True

    End Function

    ''' <summary>
    ''' Rebuilds the rental database, then empties Rental, RentalHisto and Guarantee in that order.
    ''' Each delete runs only if every earlier step succeeded, so the result is False at the first
    ''' failure and later tables are left untouched. If InitDB fails, nothing is deleted.
    ''' </summary>
    Function ResetRentals() As Boolean
        Dim ret As Boolean
        Dim req As String

        ' Reinit DB
        ret = GGRentalGRentGlobal_definst.GRent.InitDB()

        If ret Then

            req = "DELETE FROM Rental"
            ret = GGRentalGRentGlobal_definst.GRent.ExecuteQuery(req)
            LogFile.LogStatus(CType(4, GBasicCS.TraceLevel), "Delete Rental", ret)

        End If

        If ret Then

            req = "DELETE FROM RentalHisto"
            ret = GGRentalGRentGlobal_definst.GRent.ExecuteQuery(req)
            LogFile.LogStatus(CType(4, GBasicCS.TraceLevel), "Delete RentalHisto", ret)

        End If

        If ret Then

            req = "DELETE FROM Guarantee"
            ret = GGRentalGRentGlobal_definst.GRent.ExecuteQuery(req)
            LogFile.LogStatus(CType(4, GBasicCS.TraceLevel), "Delete Guarantee", ret)

        End If

        ResetRentals = ret

    End Function

    Function ResetAllClients() As Boolean

        Dim ret As Boolean
        Dim labl As String

        ' The product name of the running assembly is passed to GGC.Init as its label.
        labl = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly.Location).ProductName
        ret = GGCLientGGCGlobal_definst.GGC.Init(True, labl)

        If ret Then
            ' Passing True here, against False in ResetSalesClients, is the only difference
            ' between the two methods.
            ret = GGCLientGGCGlobal_definst.GGC.ResetClients(True)
        End If

        LogFile.LogStatus(CType(3, GBasicCS.TraceLevel), "Reset data", ret)

        ResetAllClients = ret

    End Function

    Function ResetSalesClients() As Boolean

        Dim ret As Boolean
        Dim labl As String

        labl = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly.Location).ProductName
        ret = GGCLientGGCGlobal_definst.GGC.Init(True, labl)

        If ret Then
            ret = GGCLientGGCGlobal_definst.GGC.ResetClients(False)
        End If

        LogFile.LogStatus(CType(3, GBasicCS.TraceLevel), "Reset data", ret)

        ResetSalesClients = ret

    End Function

    ''' <summary>
    ''' Drops the accounting database of this company and the active season on the server named by
    ''' the GA DSN. If the DSN lookup or the connection fails, the loop never runs and False is
    ''' returned.
    ''' </summary>
    Private Function ResetSQLServerGAccount(ByVal companyCode As String) As Boolean

        Dim ret As Boolean
        Dim i As Short
        Dim repeat As Boolean
        Dim Driver As GBasic.GSQLServer
        Dim name As String
        Dim dsn As GBasic.GDsn
        Dim reply As MsgBoxResult

        dsn = New GBasic.GDsn
        Driver = New GBasic.GSQLServer

        ret = True

        LogFile.Log(CType(3, GBasicCS.TraceLevel), "Reset accounting data")

        ' Connect to server

        ret = dsn.Find(GAccountGAGlobal_definst.GA.DSN, CType(2, GBasic.GDeclaration.EDBDriverType))
        If ret Then
            ret = Driver.Connect(dsn.SQLServer, GBasicGBGlobal_definst.GB.UserName, GBasicGBGlobal_definst.GB.Password)
            LogFile.LogStatus(CType(4, GBasicCS.TraceLevel), String.Format("Connect to server {0}", dsn.SQLServer), ret)
        End If

        ' Delete all table
        repeat = ret
        ' Counts failed drop attempts; the first two are retried without asking the user.
        i = 0

        Do While repeat

            ' The name is recomputed on each attempt from the company and the active season code.
            name = GAccountGAGlobal_definst.GA.SQLServerDBName(companyCode, GBasicGBGlobal_definst.GB.ActiveSeasonCode)

            ret = Driver.DeleteDatabase(name)
            LogFile.LogStatus(CType(4, GBasicCS.TraceLevel), String.Format("Delete database {0}", name), ret)

            If ret Then
                ' We exit the loop only if it's OK
                repeat = False
            Else

                i = i + 1

                ' From the third failure on, one specific error number lets the user retry through
                ' an OK/Cancel box showing the error text; any other error ends the loop. Example:
                ' fail, fail, then a third failure with that number and OK gives a fourth attempt,
                ' and each later failure asks again.
                If i > 2 Then

                    If GGlobal.GADMI.Error.ErrNumber = -2147217802 Then

                        reply = MsgBox(GGlobal.GADMI.Error.message.Message, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkCancel)
                        repeat = (reply = MsgBoxResult.Ok)

                    Else
                        repeat = False

                    End If

                End If

            End If

        Loop

        ' Holds the outcome of the last attempt, so a success after retries returns True.
        ResetSQLServerGAccount = ret

    End Function

    ''' <summary>
    ''' Resets invoicing data. For driver type 2 it drops the invoicing database through the GI DSN,
    ''' with the same retry rules as ResetSQLServerGAccount. For any other type it cleans the file
    ''' at dbPath, which ResetSale keeps for this purpose.
    ''' </summary>
    Private Function ResetGInvoicing(ByVal CompanyCode As String, ByVal dbPath As String, ByVal BaseType As GBasic.GDeclaration.EDBDriverType) As Boolean

        Dim FolderList As New Collection
        Dim dsn As GBasic.GDsn
        Dim Driver As GBasic.GSQLServer
        Dim ret As Boolean
        Dim i As Short
        Dim repeat As Boolean
        Dim reply As MsgBoxResult
        Dim name As String

        dsn = New GBasic.GDsn
        Driver = New GBasic.GSQLServer

        LogFile.Log(CType(3, GBasicCS.TraceLevel), "Reset invoicing data")

        ret = True

        If BaseType = CType(2, GBasic.GDeclaration.EDBDriverType) Then

            ' Find DSN
            ret = dsn.Find(GInvoicingGIGlobal_definst.GI.DSN, CType(2, GBasic.GDeclaration.EDBDriverType))

            If ret Then
                ret = Driver.Connect(dsn.SQLServer, GBasicGBGlobal_definst.GB.UserName, GBasicGBGlobal_definst.GB.Password)
                LogFile.LogStatus(CType(4, GBasicCS.TraceLevel), String.Format("Connect to server {0}", dsn.SQLServer), ret)
            End If

            ' Delete all table
            repeat = ret
            i = 0

            Do While repeat

                name = GInvoicingGIGlobal_definst.GI.SQLServerDBName(CompanyCode, GBasicGBGlobal_definst.GB.ActiveSeasonCode)

                ret = Driver.DeleteDatabase(name)
                LogFile.LogStatus(CType(4, GBasicCS.TraceLevel), String.Format("Delete database {0}", name), ret)

                If ret Then
                    ' We exit the loop only if it's OK
                    repeat = False
                Else

                    i = i + 1

                    If i > 2 Then

                        ' After two silent retries, only this error number offers the user another
                        ' try.
                        If GGlobal.GADMI.Error.ErrNumber = -2147217802 Then

                            reply = MsgBox(GGlobal.GADMI.Error.message.Message, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkCancel)
                            repeat = (reply = MsgBoxResult.Ok)

                        Else
                            repeat = False

                        End If

                    End If

                End If

            Loop

        Else

            ret = GGlobal.CleanInvoicing(dbPath)

        End If

        ResetGInvoicing = ret


    End Function

End Class
