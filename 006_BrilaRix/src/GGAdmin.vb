' Serves as the administration tool's entry object. Init brings up the shared libraries in a fixed
' order, reads BrilaRix.ini, opens the tool's own database and loads its configuration. The other
' methods then work through the module-wide managers that the constructor creates. ChangeTarget
' and ChangeGSharedTarget move a data area: they close library connections, repoint paths and DSNs
' through MFileSeason, then reconnect. CheckSCashState reconciles a cash-state file with the sales
' register, and the Show methods open modal administration dialogs. Init must run before the
' database wrappers, because only ConnectDB points MDB at the configured DSN.
Imports System
Imports GSDControl
Imports GBasic
Imports GSale

''' <summary>
''' Building an instance also fills the GGlobal module's manager fields and sets GADMI to the new
''' instance. Those fields are therefore shared by every instance, and GADMI names the last one
''' built.
''' </summary>
Public Class GGAdmin

    Private Const TRANSMITTED As Short = 4

    'public properties

    Public Cashier As GData.GCashier
    Public CashDesk As GData.GCashDesk

    Public [Error] As GBasic.GError
    Public DSN As String

    'new
    Public ADMConfig As GADMConfig
    Public ControlSale As GControlSale
    ''' <summary>
    ''' Selects which library connections DisconnectAll and ConnectAll handle: when True, invoicing
    ''' and accounting are handled as well as transmission.
    ''' </summary>
    Public IsCentral As Boolean

    'private properties
    Private DriverType As String
    Private PathFile As String

    '****
    Public Function Init() As Boolean

        ' Once InitOK is set, later calls return True without repeating any step. Each step runs
        ' only if every earlier step succeeded, so the result turns False at the first failure and
        ' stays False.
        Init = True

        If Not InitOK Then

            ' The base library comes first. The UI, data, Geski UI and sales libraries follow in
            ' that order, each only if the one before it succeeded.
            Init = GBasicGBGlobal_definst.GB.Init(True, "", "")

            If Init Then Init = GUIGUIGlobal_definst.GU.Init

            If Init Then Init = GDataGDGlobal_definst.GD.Init
            If Init Then Init = GUIGeskiGUIGlobal_definst.GUG.Init
            If Init Then Init = GSaleGSLGlobal_definst.GSL.Init

            ' Copied whatever the outcome, so a caller can read the base library's error object
            ' after a failed Init.
            [Error] = GBasicGBGlobal_definst.GB.Error

            If Init Then config.Init(GBasicGBGlobal_definst.GB.GLocalPath & "\Admin\BrilaRix.ini")

            If Init Then
                ' PathFile first holds the message file name, relative to G7Path. It is
                ' overwritten below with the BrilaRix database source.
                Init = config.ReadString("Database", "Message", "", PathFile, False)
                If Init Then

                    Init = MMessage.Init(GBasicGBGlobal_definst.GB.G7Path & "\" & PathFile)
                    If Not Init Then
                        GBasicGBGlobal_definst.GB.ErrorInitMessage(GGBasic.MessageForInit(CType(GGBasic.EInitMessages.EIM_CannotLoad, GGBasic.EInitMessages)) & " BrilaRix", Me.GetType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, "")
                    End If

                Else
                    ' Reached when the Message key cannot be read from BrilaRix.ini; it is
                    ' reported as the ini file not existing.
                    GBasicGBGlobal_definst.GB.ErrorInitMessage(GGBasic.MessageForInit(CType(GGBasic.EInitMessages.EIM_CannotLoadBecauseDoesntExist, GGBasic.EInitMessages)) & " BrilaRix.ini", Me.GetType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, "")
                End If
            End If

            If Init Then
                Init = config.ReadString("Database", "BrilaRix", "", PathFile, False)
                If Init Then
                    ' Both the database source and DriverType must be present in BrilaRix.ini, or no
                    ' connection is attempted.
                    Init = config.ReadString("Database", "DriverType", "", DriverType, False)
                End If

                If Init Then
                    ' ConnectDB opens MDB on DSN, so DSN must be set first. A failed open is
                    ' reported as a missing BrilaRix.mdb.
                    DSN = PathFile
                    Init = ConnectDB()
                    If Not Init Then
                        GBasicGBGlobal_definst.GB.ErrorInitMessage(GGBasic.MessageForInit(CType(GGBasic.EInitMessages.EIM_CannotLoadBecauseDoesntExist, GGBasic.EInitMessages)) & " BrilaRix.mdb", Me.GetType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, "")
                    End If
                End If
            End If

            If Init Then
                ' Loads the tool's settings into the ADMConfig object that the constructor
                ' created.
                Init = MADMConfig.FindConfig(ADMConfig)
            End If

            ' Set whatever the outcome, so a later call returns True at once instead of retrying.
            InitOK = True
        End If

    End Function

    'Purpose: Update active season period according to active season
    Public Sub UpdateActiveSeasonPeriod()
        Dim season As GSeason

        season = New GSeason

        ' When no season is active, the stored period is left as it is. Otherwise the data
        ' library's config takes the season's start and end dates and is saved.
        If season.FindActive Then
            With GDataGDGlobal_definst.GD.GDConfig
                .StartDate.Value = season.StartDate.Value
                .EndDate.Value = season.EndDate.Value
                .Update(True)
                LogFile.Log(GBasicCS.TraceLevel.Info, String.Format("Update active season period to [{0}]-[{1}]", .StartDate.DateFormatString, .EndDate.DateFormatString))
            End With
        End If
    End Sub

    ''' <summary>
    ''' Init does not start accounting, invoicing or transmission; these wrappers let the caller
    ''' start them. DisconnectAll and ConnectAll later close and reopen them.
    ''' </summary>
    Public Function InitGA(ByRef Company As GBString) As Boolean
        InitGA = GAccountGAGlobal_definst.GA.Init(Company)
    End Function

    Public Function InitGI(ByRef Company As GBString) As Boolean
        InitGI = GInvoicingGIGlobal_definst.GI.Init(Company)
    End Function

    Public Function InitGT() As Boolean
        InitGT = GTransmissionGTGlobal_definst.GT.Init()
    End Function

    ''' <summary>
    ''' The transaction and query wrappers all act on the module-wide MDB, which points at the
    ''' BrilaRix database only after ConnectDB.
    ''' </summary>
    Public Function BeginTransaction() As Boolean
        BeginTransaction = MDB.BeginTransaction()
    End Function

    Public Function EndTransaction(ByRef result As Boolean) As Boolean
        EndTransaction = MDB.EndTransaction(result)
    End Function

    Public Function ExecuteQueryWithResult(ByRef Query As String, ByRef result As GMDBResultSet, ByRef nbr As Integer) As Boolean
        ExecuteQueryWithResult = MDB.ExecuteQueryWithResult(Query, result, nbr)
    End Function

    Public Function ExecuteQuery(ByRef Query As String) As Boolean
        ExecuteQuery = MDB.ExecuteQuery(Query)
    End Function

    Public Function ConnectDB() As Boolean
        ' A fresh GMDB replaces the previous object on each call. The one built by the constructor
        ' is never initialised, so queries need ConnectDB first.
        MDB = New GMDB()
        ConnectDB = MDB.Init(DSN)
    End Function

    Public Sub DisconnectDB()
        ' After this MDB is Nothing, so the query and transaction wrappers raise a
        ' NullReferenceException until ConnectDB runs again.
        If MDB IsNot Nothing Then
            MDB.Dispose()
            MDB = Nothing
        End If
    End Sub

	Private Sub Class_Initialize_Renamed()

		' Creates every manager held in the GGlobal module; ConnectDB later replaces MDB.
		config = New GBasic.GConfig
		MMessage = New GBasic.GMMessage
		MDB = New GBasic.GMDB
		'managers

		MSeason = New GMSeason
        MFileSeason = New GMFileSeason
		GADMI = Me


		'new
		ADMConfig = New GADMConfig
		MADMConfig = New GMADMConfig

		ControlSale = New GControlSale
		MCCashState = New GMCCashState
		MLockDatabase = New GMLockDatabase
		Cashier = New GData.GCashier

    End Sub
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub

    Public Sub DisconnectAll()

        ' Closes the GWGC client connections first, then each library database. ConnectAll does
        ' not reopen GWGC.
        GWGClientGWGCGlobal_definst.GWGC.DisconnectAll()

        GUIGeskiGUIGlobal_definst.GUG.DisconnectDB()
        GDataGDGlobal_definst.GD.DisconnectDB()
        GSaleGSLGlobal_definst.GSL.DisconnectDB()

        If GAccessControl.CurrentAccessControl IsNot Nothing Then
            GAccessControl.CurrentAccessControl.DisconnectDB()
        End If

        ' Transmission is closed on both kinds of site; invoicing and accounting are closed only
        ' on a central one, matching ConnectAll.
        If IsCentral Then

            GInvoicingGIGlobal_definst.GI.DisconnectDB()
            GAccountGAGlobal_definst.GA.DisconnectDB()
            GTransmissionGTGlobal_definst.GT.DisconnectDB()

        Else

            GTransmissionGTGlobal_definst.GT.DisconnectDB()
        End If

        ' Collecting and then waiting for finalizers lets objects released by the disconnects
        ' finish their cleanup before the caller continues, for example before ChangeTarget moves
        ' database files.
        System.GC.Collect()

        System.GC.WaitForPendingFinalizers()


    End Sub
    ''' <summary>
    ''' Reopens in the same order that DisconnectAll closes, but without GWGC. The access-control
    ''' connection is reopened only when one is current.
    ''' </summary>
    Public Sub ConnectAll()

        GUIGeskiGUIGlobal_definst.GUG.ConnectDB()
        GDataGDGlobal_definst.GD.ConnectDB()
        GSaleGSLGlobal_definst.GSL.ConnectDB()

        If GAccessControl.CurrentAccessControl IsNot Nothing Then
            GAccessControl.CurrentAccessControl.ConnectDB()
        End If

        If IsCentral Then

            GInvoicingGIGlobal_definst.GI.ConnectDB()
            GAccountGAGlobal_definst.GA.ConnectDB()
            GTransmissionGTGlobal_definst.GT.ConnectDB()

        Else

            GTransmissionGTGlobal_definst.GT.ConnectDB()
        End If
    End Sub

    Public Function ChangeTarget(ByRef dest As String, ByRef moveData As Boolean) As Boolean
        Dim Season As GSeason
        Dim retBool As Boolean

        Season = New GSeason

        LogFile.LogSection("Change target: Start")

        ' Every connection closes before any file is moved or repointed.
        DisconnectAll()

        retBool = True
        If moveData Then
            Season.FindCurrent()
            ' With moveData, the current season and dest are handed to MoveSeason. In both cases
            ' dest\DB and dest\INI must then be accessible before any path changes.
            retBool = MFileSeason.MoveSeason(Season, dest, False, True)
        End If

        If retBool Then retBool = GBasicGBGlobal_definst.GB.DirIsAccessible(dest & "\DB", True)
        If retBool Then retBool = GBasicGBGlobal_definst.GB.DirIsAccessible(dest & "\INI", True)

        ' The DSN, GPath and GCurrentPath change in this order, and the first failure skips the
        ' rest.
        If retBool Then retBool = MFileSeason.ChangeDSN(GBasicGBGlobal_definst.GB.ActiveSeasonCode, dest)

        If retBool Then retBool = MFileSeason.ChangeGPath(dest)
        If retBool Then retBool = MFileSeason.ChangeGCurrentPath(dest)

        ' Reconnects whether or not the switch succeeded, so after a failure the libraries reopen
        ' on whatever paths were set by then.
        ConnectAll()

        LogFile.LogSection("Change target: End")

        ChangeTarget = retBool
    End Function

    'purpose: change gshared database area in case of redundant access DB
    Public Function ChangeGSharedTarget(ByRef dest As String) As Boolean
        Dim i As Short
        Dim ret As Boolean
        Dim companyCode As GBString
        Dim count As Short

        Dim CompanyList() As String
        Dim licenseList() As String

        Dim ligne As GDsn

        companyCode = New GBString
        ligne = New GDsn

        LogFile.LogSection("Change shared target: Start")


        'check that files exists in new target
        ret = config.ReadSection("SharedDB", count, CompanyList, licenseList)

        i = 0
        ' Every file listed in the SharedDB section of BrilaRix.ini must be accessible in dest\DB
        ' before the switch. One missing file aborts it with nothing changed.
        Do While ret And i < count
            ret = GBasicGBGlobal_definst.GB.FileIsAccessible(dest & "\DB\" & licenseList(i), True)
            i = i + 1
        Loop

        If ret Then

            ' Only the sales library is closed around the switch, and it is reopened even when
            ' ChangeGSharedPath fails. The shared DSN changes only after the path change has
            ' succeeded.
            GSaleGSLGlobal_definst.GSL.DisconnectDB()
            ret = MFileSeason.ChangeGSharedPath(dest)
            If ret Then
                MFileSeason.ChangeDSN_SharedDB(dest)
            End If
            GSaleGSLGlobal_definst.GSL.ConnectDB()
        End If


        LogFile.LogSection("Change shared target: End")

        ChangeGSharedTarget = ret

    End Function

    'Purpose: force unlock account by detecting master process
    Public Function UnLockAccount() As Boolean
        UnLockAccount = MLockDatabase.UnLockAccount()
    End Function

    Public Function UnLockCashState(ByRef companyCode As GBString, ByRef d As GBasic.GBDate) As Boolean
        UnLockCashState = MLockDatabase.UnLockCashState(companyCode, d)
    End Function

    ''' <summary>
    ''' Needs AccountingDate, User, CashDesk, CashDeskModel and PositionNumber under General. VB's
    ''' And evaluates every read even after one fails, and the User value is used as the shift's
    ''' company code.
    ''' </summary>
    Public Function CheckSCashState(ByRef p_companyCode As GBString, ByRef p_theCashStateFile As GConfig) As Boolean
        Dim localCompanyCode As GBString
        Dim localAccountingDate As GBDate
        Dim localCashDesk As GBString
        Dim localCashDeskModel As GBString
        Dim isCashStateCorrected As Boolean
        Dim tmpStr As String
        Dim tmpStr2 As String
        Dim tmpStr3 As String
        Dim tmpStr4 As String
        Dim tmpStr5 As String
        Dim receiver As String
        Dim Turnover As Double
        Dim secondTurnover As Double
        Dim number As Short

        localCompanyCode = New GBString
        localAccountingDate = New GBDate
        tmpStr = ""
        localCashDesk = New GBString
        tmpStr2 = ""
        localCashDeskModel = New GBString
        tmpStr3 = ""
        tmpStr4 = ""
        tmpStr5 = ""
        receiver = ""
        isCashStateCorrected = True

        isCashStateCorrected = p_theCashStateFile.ReadDate("General", "AccountingDate", localAccountingDate.Value)
        isCashStateCorrected = isCashStateCorrected And p_theCashStateFile.ReadString("General", "User", "", tmpStr, False)
        isCashStateCorrected = isCashStateCorrected And p_theCashStateFile.ReadString("General", "CashDesk", "", tmpStr2, False)
        isCashStateCorrected = isCashStateCorrected And p_theCashStateFile.ReadString("General", "CashDeskModel", "", tmpStr3, False)
        isCashStateCorrected = isCashStateCorrected And p_theCashStateFile.ReadString("General", "PositionNumber", "", tmpStr4, False)


        If isCashStateCorrected Then

            localCompanyCode.Value = Trim(tmpStr)
            localCashDesk.Value = Trim(tmpStr2)
            localCashDeskModel.Value = Trim(tmpStr3)
            ' CShort raises an exception if PositionNumber is not a whole number within Short
            ' range.
            number = CShort(tmpStr4)

            ' On success, GSL.SCashState holds the register's cash state, and its creation date
            ' and status are copied into the file below.
            isCashStateCorrected = GSaleGSLGlobal_definst.GSL.GetSCashState(p_companyCode, localAccountingDate, localCompanyCode, localCashDeskModel, localCashDesk, number)

            If isCashStateCorrected Then

                isCashStateCorrected = p_theCashStateFile.WriteDate("General", "CreationDate", GSaleGSLGlobal_definst.GSL.SCashState.CreationDate.Value)
                isCashStateCorrected = isCashStateCorrected And p_theCashStateFile.WriteString("General", "Status", CStr(GSaleGSLGlobal_definst.GSL.SCashState.Status))
                ' Turnover is computed in the main currency. The second-currency figure is also
                ' computed, but only Turnover is written.
                GSaleGSLGlobal_definst.GSL.CalculateTurnOver(GDataGDGlobal_definst.GD.MainCurrency, GDataGDGlobal_definst.GD.SecondCurrency, Turnover, secondTurnover, False)
                isCashStateCorrected = isCashStateCorrected And p_theCashStateFile.WriteDouble("General", "Turnover", Turnover)

            Else
                ' When the register has no matching shift, the file's Trans Sender value is
                ' written as its Receiver, provided General Status can also be read.
                isCashStateCorrected = True
                isCashStateCorrected = p_theCashStateFile.ReadString("Trans", "Sender", "", tmpStr5, False)
                isCashStateCorrected = isCashStateCorrected And p_theCashStateFile.ReadString("General", "Status", "", receiver, False)
                If isCashStateCorrected Then
                    isCashStateCorrected = p_theCashStateFile.WriteString("Trans", "Receiver", tmpStr5)
                End If

            End If

        End If

        CheckSCashState = isCashStateCorrected

    End Function

    Public Sub ShowCSAnalyserList(ByRef companyCode As GBString)

        Dim frm As frmCSAnalyserList

        frm = New frmCSAnalyserList
        frm.CompanyCode = companyCode
        frm.ShowDialog()
    End Sub

    Public Sub ShowAccountAnalyser(ByRef companyCode As GBString)

        Dim frm As frmAccountAnalyser

        frm = New frmAccountAnalyser
        frm.CompanyCode = companyCode
        frm.ShowDialog()
    End Sub

    Public Sub ShowDBConfig(ByVal id As GData.GDeclaration.EDatabaseDescriptor, ByVal CompanyCode As GBasic.GBString, ByVal Component As GBasic.IDatabaseConfigurator, ByVal CreateMode As GDeclaration.EDBCreateMode, ByVal AllowChangeAccessLocation As Boolean, ByVal DBTitle As String, ByRef BackupLocation As GBasic.GBString)

        Dim frm As frmDBConfig

        frm = New frmDBConfig
        frm.ShowMe(id, CompanyCode, Component, CreateMode, AllowChangeAccessLocation, DBTitle, BackupLocation)
        frm.Dispose() ' disposed at once: left to the finalizer, an owned dialog lays out its owner there (Mono)

    End Sub

    Public Sub ShowDBCreate()
        Dim NewCode As GBasic.GBBoolean
        Dim frm As frmDBCreate
        Dim Title As GBasic.GBString
        Dim Message As GBasic.GBString

        Dim creator As GData.GCashier
        Dim companyCode As GBasic.GBString

        NewCode = New GBasic.GBBoolean()

        Title = New GBasic.GBString
        Message = New GBasic.GBString()
        frm = New frmDBCreate

        ' Lets pending window messages run before the modal dialog opens.
        System.Windows.Forms.Application.DoEvents()

        ' creator is the Cashier object itself, so writing companyCode back after ShowMe stores on
        ' the cashier any code the dialog returned.
        creator = Cashier
        companyCode = creator.CompanyCode
        frm.ShowMe(companyCode, True, "", Title, Message, GDeclaration.EDBCreateMode.EDBCCreate, 0, NewCode)
        creator.CompanyCode = companyCode
        frm.Dispose() ' disposed at once: left to the finalizer, an owned dialog lays out its owner there (Mono)
    End Sub

    Public Sub ShowDBTransfert()

        Dim frm As frmDBTransfert


        frm = New frmDBTransfert

        System.Windows.Forms.Application.DoEvents()

        frm.ShowMe(True, "", "", "", "")
        frm.Dispose() ' disposed at once: left to the finalizer, an owned dialog lays out its owner there (Mono)

    End Sub

    'purpose: Show access database encryption tool
    Public Sub ShowToolsEncryption()
        Dim frm As frmEncryption

        frm = New frmEncryption

        frm.ShowDialog()
        frm.Dispose() ' disposed at once: left to the finalizer, an owned dialog lays out its owner there (Mono)
    End Sub

    Public Sub Trace()

    End Sub
End Class
