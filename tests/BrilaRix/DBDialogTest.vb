Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports BrilaRix
Imports GBasic

''' <summary>
''' 006's database dialogs opened as the admin host opens them (GGAdmin.Show*), the user played from
''' another thread: a SQL Server database created from a script, a component's database moved,
''' converted and deleted, Access tables copied into SQL Server, a script encrypted and decrypted.
''' </summary>
<Collection("Installation")>
Public Class DBDialogTest

    ''' <summary>
    ''' Every test creates, lists and deletes its databases on this one server, and the dialogs are
    ''' expected to list only this server (see the first test's assertion).
    ''' </summary>
    Private Const Server As String = "SRV1"
    ''' <summary>
    ''' Code "01", the company whose desk, data sources and rows the SQL strings below address as
    ''' '01'.
    ''' </summary>
    Private Shared ReadOnly Company As New GBString("01")

    ''' <summary>A file or folder of this test in the temporary folder.</summary>
    Private Shared Function Temp(ByVal name As String) As String
        ' The process id keeps files of concurrent test runs apart: name "moved" in process 4321
        ' gives "<temp>\moved-4321". Within one run the same name always gives the same path, so
        ' tests sharing a name rely on their Finally blocks to remove it.
        Return Path.Combine(Path.GetTempPath(), name & "-" & Process.GetCurrentProcess().Id)
    End Function

    ''' <summary>The file of a database of the server.</summary>
    Private Shared Function DatabaseFile(ByVal name As String) As String
        ' A server object is built on each call from a path ending in "\SQLServer\SRV1", and asked
        ' only for the file that holds the named database. The tests therefore delete a database
        ' by deleting that file, and inspect it with queries on sqlite_master.
        Return New SqlStandIn.SqlServerInstance(GB.G7Path & "\SQLServer\" & Server).DatabaseFile(name)
    End Function

    ''' <summary>The text of a file as frmEncryption shows it: each line ended by CR LF.</summary>
    Private Shared Function Shown(ByVal file As String) As String
        ' ReadAllLines drops every kind of line ending, and then each line gets CR LF back, the
        ' last one included. So "a" LF "b" LF becomes "a" CR LF "b" CR LF, which lets a file saved
        ' with any endings be compared with the dialog's text box.
        Return String.Concat(System.IO.File.ReadAllLines(Admin.Native(file)).Select(Function(l) l & vbCrLf))
    End Function

    ''' <summary>Creates a database on the server from the sample's invoicing script.</summary>
    Private Shared Sub CreateDatabase(ByVal name As String)
        Dim db As New GSQLServer
        ' AndAlso runs CreateDatabase only once Connect has succeeded. The message argument is
        ' evaluated after the condition, so a failure shows the error text left by these calls.
        Assert.True(db.Connect(Server, GB.UserName, GB.Password) AndAlso db.CreateDatabase(name, GSQLServer.GetScriptPath("GInvoicing.jpa")), GB.Error.ToString())
    End Sub

    Private Shared Sub DeleteDatabase(ByVal name As String)
        ' File.Delete does nothing when the file is missing, so the Finally blocks can call this
        ' even when the test failed before the database was made.
        File.Delete(DatabaseFile(name))
    End Sub

    <Fact>
    Public Sub DBCreateCreatesADatabaseFromAScriptOnAServerOfTheList()
        ' Admin.Start is called before the User is built. The user's thread starts at once and
        ' waits up to 10 seconds for the dialog window.
        Dim host As GGAdmin = Admin.Start()
        Dim servers As String() = Nothing
        Dim unknown As String = Nothing, done As String = Nothing
        Dim user As New User(Sub(u)
                                 Dim f As Form = u.WaitFor("frmDBCreate")
                                 ' The server list is filled only by the drop-down handler, which
                                 ' no button reaches, so it is called directly before the items
                                 ' are read.
                                 u.Raise(f, "cmbDBSQLServerName_DropDown")
                                 ' The items are read on the window's thread through Run, because
                                 ' controls may be touched only there.
                                 servers = u.Run(f, Function() u.Find(Of ComboBox)(f, "cmbDBSQLServerName").Items.Cast(Of String)().ToArray())
                                 ' a server that is not there: no database to list
                                 u.SetText(f, "cmbDBSQLServerName", "NOSERVER")
                                 ' Asking for the databases of an unknown server must raise a
                                 ' message box. Its text is checked on the test thread once the
                                 ' user is done.
                                 u.Click(f, "cmdDatabaseName")
                                 unknown = u.Answer("OK")
                                 u.SetText(f, "cmbDBSQLServerName", Server)
                                 u.SetText(f, "txtDatabaseName", "Created")
                                 u.Click(f, "cmdScriptPath")
                                 u.Pick(GSQLServer.GetScriptPath("GInvoicing.jpa"))
                                 ' No close is clicked after creation. Play requires every window
                                 ' to be gone within 10 seconds of the script's end, so the dialog
                                 ' is expected to close itself after "Done.".
                                 u.Click(f, "cmdCreate")
                                 done = u.Answer("OK")
                             End Sub)
        Try
            ' This call returns only once the dialog is closed, while the user thread drives it.
            ' user.Done then collects the user's results and any failure.
            host.ShowDBCreate()
            user.Done()
            Assert.Equal({Server}, servers)
            Assert.StartsWith("SQL Server not found: NOSERVER", unknown)
            Assert.Equal("Done.", done)
            ' The invoicing script is expected to leave exactly 6 tables in the new database file.
            Assert.Equal(6, CInt(Admin.Scalar(DatabaseFile("Created"), "SELECT COUNT(*) FROM sqlite_master WHERE type = 'table'")))
        Finally
            DeleteDatabase("Created")
        End Try
    End Sub

    <Fact>
    Public Sub DBCreateLeavesADatabasePickedOnTheServerAsItIs()
        Dim host As GGAdmin = Admin.Start()
        ' The database is made before the dialog opens, so that it appears in the list of
        ' databases on the server.
        CreateDatabase("Existing")
        Dim listed As String() = Nothing, exists As String = Nothing
        Dim user As New User(Sub(u)
                                 Dim f As Form = u.WaitFor("frmDBCreate")
                                 u.SetText(f, "cmbDBSQLServerName", Server)
                                 u.Click(f, "cmdDatabaseName")
                                 Dim ask As Form = u.WaitFor("frmAskItems")
                                 listed = u.Run(ask, Function() u.Find(Of ListBox)(ask).Items.Cast(Of String)().ToArray())
                                 ' Index 0 is the only entry, the asserted list being just
                                 ' "Existing".
                                 u.Run(ask, Sub() u.Find(Of ListBox)(ask).SetSelected(0, True))
                                 ' No button name is given: the list window's button is found by
                                 ' its text, "OK".
                                 u.Close(ask, Nothing, "OK")
                                 u.Click(f, "cmdCreate")
                                 exists = u.Answer("OK")
                                 ' A second message box follows the "exists already" one. Its text
                                 ' is not checked, only answered.
                                 u.Answer("OK")
                             End Sub)
        Try
            ' A byte copy is taken before the dialog opens. The comparison afterwards proves the
            ' dialog ran nothing on a database that was picked rather than newly named. File.Copy
            ' throws if the copy is already there, which is why the Finally deletes it.
            File.Copy(DatabaseFile("Existing"), DatabaseFile("Existing") & ".before")
            host.ShowDBCreate()
            user.Done()
            Assert.Equal({"Existing"}, listed)
            Assert.Equal("The database exists already.", exists)
            ' no script was run on it
            Assert.Equal(File.ReadAllBytes(DatabaseFile("Existing") & ".before"), File.ReadAllBytes(DatabaseFile("Existing")))
        Finally
            DeleteDatabase("Existing")
            ' The copy is removed too, or the next run's File.Copy would find it and throw.
            File.Delete(DatabaseFile("Existing") & ".before")
        End Try
    End Sub

    ''' <summary>This machine's cash desk made an admin desk, its administrator logged in to the host.</summary>
    Private Shared Sub AtAdminDesk(ByVal host As GGAdmin)
        Dim db As New GMDB
        ' The desk row must be changed before connecting, so that the connection sees the desk in
        ' its new type. The assertion fails if the update or the data source fails.
        Assert.True(db.Init(GData.GD.DSN) AndAlso db.ExecuteQuery("UPDATE CashDesk SET TypeCode = 2 WHERE CompanyCode = '01' AND Code = 'C1'"))
        db.Dispose()
        ' ADMIN/admin logs in for company 01 with the host's own cashier and desk. The dialogs
        ' that follow depend on this login.
        Assert.True(GData.GD.Connect(Company, New GBString("ADMIN"), New GBString("admin"), True, host.Cashier, host.CashDesk))
    End Sub

    ''' <summary>The data source of a component's database (of company 01) pointed at a database of the server.</summary>
    Private Shared Sub OnSQLServer(ByVal component As IDatabaseConfigurator, ByVal database As String)
        ' The component's existing data source for company 01 is reused: its name is kept and only
        ' its target becomes the server's database.
        Dim dsn As GDsn = component.GetDSN(Company.Value)
        dsn.InitSQLServer(dsn.Name, Server, database)
        ' Update must succeed, or the dialog would open on the old Access settings.
        Assert.True(dsn.Update())
    End Sub

    ''' <summary>ShowDBConfig as the admin host opens it for a component's database of company 01.</summary>
    Private Shared Sub ShowDBConfig(ByVal host As GGAdmin, ByVal component As IDatabaseConfigurator, Optional ByVal backup As GBString = Nothing)
        ' When no backup string is passed, a fresh empty one is given, so the host never receives
        ' Nothing. When one is passed, the test reads it afterwards and expects the chosen backup
        ' folder in it.
        host.ShowDBConfig(GData.GDeclaration.EDatabaseDescriptor.EDIGlobal, Company, component, BrilaRix.GDeclaration.EDBCreateMode.EDBCCreate, True, "Invoicing", If(backup, New GBString))
    End Sub

    <Fact>
    Public Sub DBConfigMovesAnAccessDatabaseAndItsDataSourceFollows()
        Dim host As GGAdmin = Admin.Start()
        ' The folder does not exist yet; picking it is enough for the move to create it.
        Dim folder As String = Temp("moved")
        Dim before As String = GB.GPath & "\DB\01\GInvoicing.mdb"
        Dim confirm As String = Nothing, location As String = Nothing
        Dim user As New User(Sub(u)
                                 Dim f As Form = u.WaitFor("frmDBConfig")
                                 u.Click(f, "cmdDBLocation")
                                 u.Pick(folder)
                                 ' "Yes" confirms the move. The text of the question is kept for
                                 ' the assertion.
                                 confirm = u.Answer("Yes")
                                 location = u.GetText(f, "txtDBLocation")
                                 u.Close(f, "cmdCancel")
                             End Sub)
        Try
            AtAdminDesk(host)
            ShowDBConfig(host, New GInvoicing.GGInvoicing)
            user.Done()
            Assert.Equal("Move the database to the new folder?", confirm)
            Assert.Equal(folder & "\GInvoicing.mdb", location)
            ' The old file must be gone, which shows the database was moved rather than copied.
            Assert.False(File.Exists(Admin.Native(before)))
            Assert.Equal(folder & "\GInvoicing.mdb", New GInvoicing.GGInvoicing().GetDSN(Company.Value).AccessDBQ)
            ' the clients' photos are looked for beside it
            Assert.Equal(folder & "\Photo\Client", GGCLient.GGCGlobal.GGC.GClientPhotoPath)
            ' invoicing works on its database where it now is
            Assert.True(host.InitGI(Company))
            ' Reading Config in the new file proves that the moved file is a working copy of
            ' company 1's data.
            Assert.Equal("Company 1", Admin.Scalar(Path.Combine(folder, "GInvoicing.mdb"), "SELECT Name FROM Config"))
        Finally
            ' The host is reinstalled whatever the outcome, before the temporary folder is
            ' removed.
            Admin.Reinstall(host)
            If Directory.Exists(folder) Then Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub DBConfigKeepsAsideADatabaseAlreadyInTheNewFolder()
        Dim host As GGAdmin = Admin.Start()
        Dim folder As String = Temp("moved")
        Directory.CreateDirectory(folder)
        ' A plain text file stands in the way under the database's name. Its content is checked
        ' afterwards to prove it was kept and not overwritten.
        File.WriteAllText(Path.Combine(folder, "GInvoicing.mdb"), "in the way")
        Dim question As String = Nothing
        Dim user As New User(Sub(u)
                                 Dim f As Form = u.WaitFor("frmDBConfig")
                                 u.Click(f, "cmdDBLocation")
                                 u.Pick(folder)
                                 ' No: the file there is kept aside and this database moved in
                                 question = u.Answer("No")
                                 ' After "No" keeps the old file aside, the move itself is still
                                 ' confirmed with "Yes".
                                 u.Answer("Yes")
                                 u.Close(f, "cmdCancel")
                             End Sub)
        Try
            AtAdminDesk(host)
            ShowDBConfig(host, New GInvoicing.GGInvoicing)
            user.Done()
            Assert.StartsWith("The new folder already holds a database 'GInvoicing.mdb'.", question)
            Assert.Equal(folder & "\GInvoicing.mdb", New GInvoicing.GGInvoicing().GetDSN(Company.Value).AccessDBQ)
            Assert.Equal("Company 1", Admin.Scalar(Path.Combine(folder, "GInvoicing.mdb"), "SELECT Name FROM Config"))
            ' Single fails unless exactly one file matches GInvoicing.mdb.*.SAV. The file kept
            ' aside must keep its content.
            Assert.Equal("in the way", File.ReadAllText(Directory.GetFiles(folder, "GInvoicing.mdb.*.SAV").Single()))
        Finally
            Admin.Reinstall(host)
            Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub DBConfigLeavesTheDatabaseOfADeskWithASiteProfileWhereItIs()
        Dim host As GGAdmin = Admin.Start()
        Dim db As New GMDB
        ' A site profile row for desk C1 of company 01 is the only setup. AtAdminDesk is not
        ' called, so the desk is not changed or logged in.
        Assert.True(db.Init(GData.GD.DSN) AndAlso db.ExecuteQuery("INSERT INTO SiteProfile (CompanyCode, CashDeskCode) VALUES ('01', 'C1')"))
        db.Dispose()
        Dim changeable As Boolean() = Nothing
        Dim user As New User(Sub(u)
                                 Dim f As Form = u.WaitFor("frmDBConfig")
                                 ' Both states are read on the window's thread, at once, before
                                 ' Cancel.
                                 changeable = u.Run(f, Function() {u.Find(Of Control)(f, "cmbDBType").Enabled, u.Find(Of Control)(f, "cmdDBLocation").Enabled})
                                 u.Close(f, "cmdCancel")
                             End Sub)
        Try
            ShowDBConfig(host, New GInvoicing.GGInvoicing)
            user.Done()
            ' Neither the database type nor the location may be changed for a desk with a site
            ' profile.
            Assert.Equal({False, False}, changeable)
        Finally
            Admin.Reinstall(host)
        End Try
    End Sub

    <Fact>
    Public Sub DBConfigConvertsTheDatabaseToSQLServerAndCopiesItsData()
        Dim host As GGAdmin = Admin.Start()
        Dim folder As String = Temp("moved")
        Dim database As String = Nothing, script As String = Nothing, done As String = Nothing, location As String = Nothing, copied As String = Nothing
        Dim user As New User(Sub(u)
                                 Dim f As Form = u.WaitFor("frmDBConfig")
                                 ' moved first: its data is copied from where it now is
                                 u.Click(f, "cmdDBLocation")
                                 ' The database is moved first, so the later copy must read the
                                 ' Access data from the new folder.
                                 u.Pick(folder)
                                 u.Answer("Yes")
                                 ' Post, not Run: changing the type opens frmDBCreate from the
                                 ' change handler. Invoke would not return until that window
                                 ' closed, and this thread has to fill it in.
                                 u.Post(f, Sub() u.Find(Of ComboBox)(f, "cmbDBType").SelectedIndex = 1)
                                 Dim create As Form = u.WaitFor("frmDBCreate")
                                 ' The creation dialog comes pre-filled with a database name and a
                                 ' script. Both are kept for the assertions.
                                 database = u.GetText(create, "txtDatabaseName")
                                 script = u.GetText(create, "txtScriptPath")
                                 u.SetText(create, "cmbDBSQLServerName", Server)
                                 u.Click(create, "cmdCreate")
                                 done = u.Answer("OK")
                                 ' Read after creation, once the location box shows the server and
                                 ' the new database.
                                 location = u.GetText(f, "txtDBLocation")
                                 ' then the data copied from the Access database into it
                                 u.Click(f, "cmdTransfert")
                                 Dim transfer As Form = u.WaitFor("frmDBTransfert")
                                 ' The transfer dialog's own button, of the same name as the one
                                 ' on frmDBConfig, starts the copy.
                                 u.Click(transfer, "cmdTransfert")
                                 copied = u.Answer("OK")
                                 u.Close(transfer, "cmdCancel")
                                 u.Close(f, "cmdCancel")
                             End Sub)
        Try
            AtAdminDesk(host)
            ShowDBConfig(host, New GInvoicing.GGInvoicing)
            user.Done()
            ' The default name is checked exactly as given, with the company code 01 inside it.
            Assert.Equal("GInvoicing_01_S2025", database)
            Assert.Equal(GSQLServer.GetScriptPath("GInvoicing.jpa"), script)
            Assert.Equal("Done.", done)
            ' The location box shows the server, five spaces, and the database in brackets: "SRV1
            ' (GInvoicing_01_S2025)".
            Assert.Equal(Server & "     (GInvoicing_01_S2025)", location)
            Dim dsn As GDsn = New GInvoicing.GGInvoicing().GetDSN(Company.Value)
            ' A fresh component reads the stored data source, so this checks what was saved, not
            ' an object held by the dialog.
            Assert.Equal(GBasic.GDeclaration.EDBDriverType.ESQLServer, dsn.Type)
            Assert.Equal("GInvoicing_01_S2025", dsn.SQLDatabase)
            ' invoicing is started again on the new database, and keeps its driver in its settings
            Assert.Equal(GBasic.GDeclaration.EDBDriverType.ESQLServer, GInvoicing.GI.BaseType)
            Dim driver As String = ""
            ' ReadString must succeed and fill driver from the Database section's DriverType key
            ' of the invoicing settings file.
            Assert.True(New GConfig(GB.GPath & "\INI\GInvoicing.ini").ReadString("Database", "DriverType", "", driver))
            Assert.Equal("SQLSERVER", driver)
            Assert.Equal("Done.", copied)
            ' The 30-day payment row, present in the Access data, must have reached the server
            ' database through the transfer.
            Assert.Equal(30, CInt(Admin.Scalar(DatabaseFile("GInvoicing_01_S2025"), "SELECT Days FROM PaymentDateCalculation WHERE Code = '30D'")))
        Finally
            Admin.Reinstall(host)
            DeleteDatabase("GInvoicing_01_S2025")
            If Directory.Exists(folder) Then Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub DBConfigConvertsTheDatabaseToTheOneNamedInTheCreationDialog()
        Dim host As GGAdmin = Admin.Start()
        Dim user As New User(Sub(u)
                                 Dim f As Form = u.WaitFor("frmDBConfig")
                                 ' No location change is made here, so the conversion goes
                                 ' straight to the creation dialog.
                                 u.Post(f, Sub() u.Find(Of ComboBox)(f, "cmbDBType").SelectedIndex = 1)
                                 Dim create As Form = u.WaitFor("frmDBCreate")
                                 u.SetText(create, "cmbDBSQLServerName", Server)
                                 u.SetText(create, "txtDatabaseName", "Chosen")
                                 u.Click(create, "cmdCreate")
                                 u.Answer("OK")
                                 u.Close(f, "cmdCancel")
                             End Sub)
        Try
            AtAdminDesk(host)
            ShowDBConfig(host, New GInvoicing.GGInvoicing)
            user.Done()
            ' The name typed in the creation dialog, not the default one, must be what the data
            ' source stores.
            Assert.Equal("Chosen", New GInvoicing.GGInvoicing().GetDSN(Company.Value).SQLDatabase)
        Finally
            Admin.Reinstall(host)
            ' The database named "Chosen" is removed even if the assertion failed.
            DeleteDatabase("Chosen")
        End Try
    End Sub

    <Fact>
    Public Sub DBConfigOnSQLServerFindsTheDatabaseAndReturnsTheBackupLocation()
        Dim host As GGAdmin = Admin.Start()
        Dim folder As String = Temp("backup")
        Dim backup As New GBString
        Dim missing As String = Nothing
        Dim user As New User(Sub(u)
                                 Dim f As Form = u.WaitFor("frmDBConfig")
                                 u.Click(f, "cmdDBLocation")
                                 ' With the data source already on the server, the location button
                                 ' opens the creation dialog to find a database there.
                                 Dim ask As Form = u.WaitFor("frmDBCreate")
                                 ' not on the server yet: refused, the dialog stays
                                 u.Click(ask, "cmdCreate")
                                 missing = u.Answer("OK")
                                 ' The database is created from the user thread while the creation
                                 ' dialog waits. The same button then has to find it and close the
                                 ' dialog.
                                 CreateDatabase("GInvoicing_01_S2025")
                                 u.Close(ask, "cmdCreate")
                                 u.Click(f, "cmdBackupLocation")
                                 u.Pick(folder)
                                 u.Close(f, "cmdCancel")
                             End Sub)
        Try
            ' The data source points at a database that does not exist yet. The dialog's first
            ' attempt is expected to refuse it.
            OnSQLServer(New GInvoicing.GGInvoicing, "GInvoicing_01_S2025")
            ' backup is the string the host fills in. It is read after the dialog closes.
            ShowDBConfig(host, New GInvoicing.GGInvoicing, backup)
            user.Done()
            Assert.StartsWith("This database is not on the server.", missing)
            Assert.Equal(folder, backup.Value)
            ' The server kept in the data source is still SRV1 after finding the database.
            Assert.Equal(Server, New GInvoicing.GGInvoicing().GetDSN(Company.Value).SQLServer)
        Finally
            Admin.Reinstall(host)
            DeleteDatabase("GInvoicing_01_S2025")
        End Try
    End Sub

    <Fact>
    Public Sub DBConfigDeletesTheSQLServerDatabaseOnlyWithThePassword()
        Dim host As GGAdmin = Admin.Start()
        Dim keptWithWrongPassword As Boolean, deleted As String = Nothing
        Dim user As New User(Sub(u)
                                 Dim f As Form = u.WaitFor("frmDBConfig")
                                 Dim ask As Form
                                 ' The wrong password comes first, so the database must survive
                                 ' one full delete attempt before the right password removes it.
                                 For Each password As String In {GB.Password & "wrong", GB.Password}
                                     u.Click(f, "cmdDelete")
                                     u.Answer("Yes")
                                     ask = u.WaitFor("frmPassword")
                                     ' The first text box that is not read-only is taken as the
                                     ' password field. First throws if there is none.
                                     u.Run(ask, Sub() ask.Controls.OfType(Of TextBox)().First(Function(t) Not t.ReadOnly).Text = password)
                                     u.Close(ask, Nothing, "OK")
                                     ' The file is checked from the window's thread, once the
                                     ' form's thread takes this job after the wrong password's
                                     ' handling.
                                     If password <> GB.Password Then keptWithWrongPassword = u.Run(f, Function() File.Exists(DatabaseFile("GInvoicing_01_S2025")))
                                 Next
                                 ' Only after the right password does a message box announce the
                                 ' deletion.
                                 deleted = u.Answer("OK")
                                 u.Close(f, "cmdCancel")
                             End Sub)
        Try
            ' The database is made and the data source pointed at it before the login, then the
            ' dialog opens on it.
            CreateDatabase("GInvoicing_01_S2025")
            OnSQLServer(New GInvoicing.GGInvoicing, "GInvoicing_01_S2025")
            AtAdminDesk(host)
            ShowDBConfig(host, New GInvoicing.GGInvoicing)
            user.Done()
            Assert.True(keptWithWrongPassword)
            Assert.Equal("Database deleted.", deleted)
            Assert.False(File.Exists(DatabaseFile("GInvoicing_01_S2025")))
        Finally
            Admin.Reinstall(host)
            DeleteDatabase("GInvoicing_01_S2025")
        End Try
    End Sub

    <Fact>
    Public Sub DBConfigMovesTheClientsPhotosToTheFolderChosen()
        Dim host As GGAdmin = Admin.Start()
        Dim folder As String = Temp("photos")
        Dim photos As String = GGCLient.GGCGlobal.GGC.GClientPhotoPath
        ' A file is put into the current photo folder, so that its move can be traced.
        File.WriteAllText(Admin.Native(photos & "\C1.jpg"), "photo")
        Dim confirm As String = Nothing
        Dim user As New User(Sub(u)
                                 Dim f As Form = u.WaitFor("frmDBConfig")
                                 u.Click(f, "cmdDBPhotoPath")
                                 u.Pick(folder)
                                 confirm = u.Answer("Yes")
                                 u.Close(f, "cmdCancel")
                             End Sub)
        Try
            ' the clients' database on SQL Server, where its photo folder can be changed
            OnSQLServer(GGCLient.GGCGlobal.GGC, "GGCLient")
            AtAdminDesk(host)
            ' Descriptor 0 is passed as it stands, with "Clients" as the title. A fresh empty
            ' backup string is given.
            host.ShowDBConfig(CType(0, GData.GDeclaration.EDatabaseDescriptor), Company, GGCLient.GGCGlobal.GGC, BrilaRix.GDeclaration.EDBCreateMode.EDBCCreate, True, "Clients", New GBString)
            user.Done()
            Assert.Equal("Move the photos to the new folder?", confirm)
            Assert.Equal(folder, GGCLient.GGCGlobal.GGC.GClientPhotoPath)
            ' The photo must arrive in the new folder with its content.
            Assert.Equal("photo", File.ReadAllText(Path.Combine(folder, "C1.jpg")))
            ' The photo must be gone from the old folder, so it was moved rather than copied.
            Assert.False(File.Exists(Admin.Native(photos & "\C1.jpg")))
        Finally
            Admin.Reinstall(host)
            If Directory.Exists(folder) Then Directory.Delete(folder, True)
        End Try
    End Sub

    ''' <summary>
    ''' ShowDBTransfert filled in as a user does: the invoicing database of company 01, its transfer
    ''' script, the server and the database (picked in the server's list), the tables emptied first.
    ''' </summary>
    Private Shared Sub Transfer(ByVal u As User, ByVal f As Form)
        u.Click(f, "cmdDBAccessPath")
        ' The source Access database is company 01's invoicing database in its installed place.
        u.Pick(GB.GPath & "\DB\01\GInvoicing.mdb")
        u.Click(f, "cmdScriptPath")
        ' The transfer uses the .G7 script, not the .jpa creation script used elsewhere.
        u.Pick(GSQLServer.GetScriptPath("GInvoicing.G7"))
        u.SetText(f, "cmbDBSQLServerName", Server)
        u.Click(f, "cmdDatabaseName")
        Dim ask As Form = u.WaitFor("frmAskItems")
        ' The target is chosen by value. This requires a database named "Target" to have been
        ' created on the server beforehand.
        u.Run(ask, Sub() u.Find(Of ListBox)(ask).SelectedItem = "Target")
        u.Close(ask, Nothing, "OK")
        ' Checking ChkDelete makes the dialog empty the target tables before copying, which the
        ' next test observes through the LetterConfig row.
        u.Run(f, Sub() u.Find(Of CheckBox)(f, "ChkDelete").Checked = True)
        u.Click(f, "cmdTransfert")
    End Sub

    <Fact>
    Public Sub DBTransfertCopiesTheScriptsTablesIntoTheSQLServerDatabase()
        Dim host As GGAdmin = Admin.Start()
        CreateDatabase("Target")
        Dim target As New GMDBDAO
        ' A row is added to the target beforehand. Its absence after the transfer shows that the
        ' table was emptied first.
        Assert.True(target.Init(DatabaseFile("Target")) AndAlso target.ExecuteQuery("INSERT INTO LetterConfig VALUES ('01', 'OLD', 'Emptied first')"))
        target.Dispose()
        Dim done As String = Nothing, logShown As Boolean
        Dim user As New User(Sub(u)
                                 Dim f As Form = u.WaitFor("frmDBTransfert")
                                 Transfer(u, f)
                                 done = u.Answer("OK")
                                 u.Click(f, "cmdShowLog")
                                 ' The log button must start Notepad on the trace file of the tool
                                 ' source. NotepadShows polls for it and kills it.
                                 logShown = NotepadShows(New GBasicCS.GTrace(GBasicCS.TraceSourceEnum.Tool).TraceFilename)
                                 u.Close(f, "cmdCancel")
                             End Sub)
        Dim search As String = Environment.GetEnvironmentVariable("PATH")
        ' Notepad's launcher, beside the tests, is found through PATH
        Environment.SetEnvironmentVariable("PATH", AppDomain.CurrentDomain.BaseDirectory & ":" & search)
        Try
            host.ShowDBTransfert()
            user.Done()
            Assert.Equal("Done.", done)
            Assert.Equal("Company 1", Admin.Scalar(DatabaseFile("Target"), "SELECT Name FROM Config WHERE CompanyCode = '01'"))
            Assert.Equal(30, CInt(Admin.Scalar(DatabaseFile("Target"), "SELECT Days FROM PaymentDateCalculation WHERE Code = '30D'")))
            ' Zero rows means the old row was removed and the source added none to this table.
            Assert.Equal(0, CInt(Admin.Scalar(DatabaseFile("Target"), "SELECT COUNT(*) FROM LetterConfig")))
            Assert.True(logShown)
            ' the temporary data source is gone
            Assert.False(New GDsn().Find("_TMP"))
        Finally
            Environment.SetEnvironmentVariable("PATH", search)
            DeleteDatabase("Target")
        End Try
    End Sub

    <Fact>
    Public Sub DBTransfertStopsAtATableWhoseColumnsDiffer()
        Dim host As GGAdmin = Admin.Start()
        CreateDatabase("Target")
        Dim target As New GMDBDAO
        ' One extra column makes LetterConfig 4 columns wide against the source's 3, which must
        ' stop the transfer.
        Assert.True(target.Init(DatabaseFile("Target")) AndAlso target.ExecuteQuery("ALTER TABLE LetterConfig ADD COLUMN Signature varchar(50)"))
        target.Dispose()
        Dim failed As String = Nothing
        Dim user As New User(Sub(u)
                                 Dim f As Form = u.WaitFor("frmDBTransfert")
                                 Transfer(u, f)
                                 failed = u.Answer("OK")
                                 u.Close(f, "cmdCancel")
                             End Sub)
        Try
            host.ShowDBTransfert()
            user.Done()
            Assert.StartsWith("The tables have not the same number of columns.", failed)
            ' The message names both tables with their column counts: source 3, target 4.
            Assert.Contains("LetterConfig (3) ; LetterConfig (4)", failed)
            ' _TMP must be removed even when the transfer stops with an error.
            Assert.False(New GDsn().Find("_TMP"))
        Finally
            DeleteDatabase("Target")
        End Try
    End Sub

    ''' <summary>Whether Notepad's stand-in is started on the file within 5 seconds (it is then closed).</summary>
    Private Shared Function NotepadShows(ByVal file As String) As Boolean
        ' 50 rounds of 100 ms give the 5 seconds of the summary. The pause comes first, so the
        ' launch gets time to appear.
        For i As Integer = 1 To 50
            Thread.Sleep(100)
            For Each p As Process In Process.GetProcesses()
                Try
                    If System.IO.File.ReadAllText("/proc/" & p.Id & "/cmdline").Contains("Notepad.exe" & vbNullChar & file) Then
                        ' The process is killed so that no window or process outlives the test.
                        p.Kill()
                        Return True
                    End If
                Catch ex As IOException
                End Try
            Next
        Next
        Return False
    End Function

    <Fact>
    Public Sub EncryptionGivesTheScriptBackAndItsEncryptedFormCreatesTheDatabase()
        Dim host As GGAdmin = Admin.Start()
        Dim script As String = GSQLServer.GetScriptPath("GInvoicing.jpa")
        ' The .jpa extension is kept after the process id, e.g. "<temp>\encrypted-4321.jpa".
        Dim encrypted As String = Temp("encrypted") & ".jpa"
        Dim shownEncrypted As String = Nothing, shownDecrypted As String = Nothing
        Dim user As New User(Sub(u)
                                 Dim f As Form = u.WaitFor("frmEncryption")
                                 u.Click(f, "cmdSearch")
                                 u.Pick(script)
                                 u.Click(f, "cmdLoadFile")
                                 u.Click(f, "cmdEncrypt")
                                 ' The encrypted text is read before saving, for the check that
                                 ' the plain script's statements are no longer visible.
                                 shownEncrypted = u.GetText(f, "txtFile")
                                 u.Click(f, "cmdSaveAs")
                                 u.Pick(encrypted)
                                 u.Click(f, "cmdSearch")
                                 ' The saved file is loaded back, so decryption works on what was
                                 ' written to disk, not on the text box.
                                 u.Pick(encrypted)
                                 u.Click(f, "cmdLoadFile")
                                 u.Click(f, "cmdDecrypt")
                                 shownDecrypted = u.GetText(f, "txtFile")
                                 u.Close(f, "cmdCancel")
                             End Sub)
        Dim db As New GSQLServer
        Try
            host.ShowToolsEncryption()
            user.Done()
            ' Shown gives the script as the text box shows it, with CR LF endings, so a round trip
            ' must match it exactly.
            Assert.Equal(Shown(script), shownDecrypted)
            Assert.DoesNotContain("CREATE TABLE", shownEncrypted)
            ' the script in its encrypted form creates the database as the plain one does
            Assert.True(db.Connect(Server, GB.UserName, GB.Password))
            Assert.True(db.CreateDatabase("Encrypted", encrypted), GB.Error.ToString())
            ' The encrypted script must yield the same 6 tables as the plain one in the first
            ' test.
            Assert.Equal(6, CInt(Admin.Scalar(DatabaseFile("Encrypted"), "SELECT COUNT(*) FROM sqlite_master WHERE type = 'table'")))
        Finally
            DeleteDatabase("Encrypted")
            File.Delete(encrypted)
        End Try
    End Sub

    ''' <summary>
    ''' The user, on a thread of its own while the test thread shows a dialog: waits for the window
    ''' the dialog opens, fills its fields and clicks its buttons on the window's thread.
    ''' </summary>
    Private Class User

        ''' <summary>
        ''' The user's thread. Done joins it to wait for the end of the script.
        ''' </summary>
        Private ReadOnly mThread As Thread
        ''' <summary>
        ''' Written by the user thread when the script fails, read by Done on the test thread after
        ''' the join.
        ''' </summary>
        Private mFailure As Exception

        Public Sub New(ByVal script As Action(Of User))
            ' The thread starts in the constructor, before the test shows the dialog, so WaitFor
            ' is already polling. As a background thread, a hung user does not keep the process
            ' alive.
            mThread = New Thread(Sub() Play(script)) With {.IsBackground = True}
            mThread.Start()
        End Sub

        ''' <summary>Waits for the end of the user's part; its failure fails the test.</summary>
        Public Sub Done()
            ' 60 seconds covers all of the script's own timeouts. A thread still running then
            ' fails the test.
            Assert.True(mThread.Join(60000), "the user did not finish")
            ' The failure is rethrown on the test thread with the original as inner exception,
            ' keeping its stack.
            If mFailure IsNot Nothing Then Throw New Exception(mFailure.Message, mFailure)
        End Sub

        Private Sub Play(ByVal script As Action(Of User))
            Try
                ' The script runs first. The loop then gives every window 10 seconds (100 rounds
                ' of 100 ms) to close.
                script(Me)
                For i As Integer = 1 To 100
                    If Windows().Length = 0 Then Exit Sub
                    Thread.Sleep(100)
                Next
                ' A window still open after the script is a failure. It goes through the same
                ' Catch, which closes it.
                Throw New Exception("a window was left open: " & Windows()(0).Text)
            Catch ex As Exception
                mFailure = ex
                ' the windows still open are closed, so that the test thread goes on
                For i As Integer = 1 To 20
                    Dim all As Form() = Windows()
                    If all.Length = 0 Then Exit For
                    all(all.Length - 1).BeginInvoke(New MethodInvoker(AddressOf all(all.Length - 1).Close))
                    Thread.Sleep(200)
                Next
            End Try
        End Sub

        Private Shared Function Windows() As Form()
            Try
                ' The snapshot is taken from a thread other than the windows', so a window opening
                ' or closing meanwhile can make the enumeration throw InvalidOperationException.
                ' The call is then simply retried.
                Return Application.OpenForms.Cast(Of Form)().ToArray()
            Catch ex As InvalidOperationException
                Return Windows()
            End Try
        End Function

        ''' <summary>The window of that class once it is the last one opened; fails after 10 seconds.</summary>
        Public Function WaitFor(ByVal name As String) As Form
            ' 200 rounds of 50 ms give 10 seconds. Only the last opened form counts, and only once
            ' visible, so a window is not touched before it is shown.
            For i As Integer = 1 To 200
                Dim all As Form() = Windows()
                If all.Length > 0 AndAlso all(all.Length - 1).GetType().Name = name AndAlso all(all.Length - 1).Visible Then Return all(all.Length - 1)
                Thread.Sleep(50)
            Next
            ' The message lists the type names of the windows open at the end, e.g. "no window
            ' frmAskItems (last: frmDBCreate)".
            Throw New TimeoutException("no window " & name & " (last: " & String.Join(", ", Windows().Select(Function(w) w.GetType().Name)) & ")")
        End Function

        ''' <summary>The control of that name on the window, or its first control of type T (with that text).</summary>
        Public Function Find(Of T As Control)(ByVal f As Control, Optional ByVal name As String = Nothing, Optional ByVal text As String = Nothing) As T
            ' The search is depth first through nested controls. It returns the first match in
            ' control order, or Nothing. Every call in this file makes it on the window's thread.
            For Each c As Control In f.Controls
                If TypeOf c Is T AndAlso (name Is Nothing OrElse String.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase)) AndAlso
                    (text Is Nothing OrElse c.Text.Replace("&", "") = text) Then Return CType(c, T)
                Dim inner As T = Find(Of T)(c, name, text)
                If inner IsNot Nothing Then Return inner
            Next
            Return Nothing
        End Function

        ''' <summary>Runs job on the window's thread and waits for it.</summary>
        Public Function Run(Of R)(ByVal f As Form, ByVal job As Func(Of R)) As R
            ' Invoke blocks until the job has run on the window's thread and returns its result,
            ' cast to R.
            Return CType(f.Invoke(job), R)
        End Function

        Public Sub Run(ByVal f As Form, ByVal job As Action)
            f.Invoke(job)
        End Sub

        ''' <summary>Runs job on the window's thread without waiting (it opens another window).</summary>
        Public Sub Post(ByVal f As Form, ByVal job As Action)
            f.BeginInvoke(job)
            ' BeginInvoke returns at once. The pause gives the window's thread time to start the
            ' job before the next step.
            Thread.Sleep(100)
        End Sub

        Public Sub SetText(ByVal f As Form, ByVal name As String, ByVal text As String)
            ' On a combo box this sets the typed text, not a list selection.
            f.Invoke(New MethodInvoker(Sub() Find(Of Control)(f, name).Text = text))
        End Sub

        Public Function GetText(ByVal f As Form, ByVal name As String) As String
            Return Run(f, Function() Find(Of Control)(f, name).Text)
        End Function

        ''' <summary>
        ''' Clicks the button of that name (or with that text); the click runs on the window's thread,
        ''' what the user does next waits for it unless it opens another window.
        ''' </summary>
        Public Sub Click(ByVal f As Form, ByVal name As String, Optional ByVal text As String = Nothing)
            ' With a text given, the name is ignored and the button is looked up by its caption.
            ' The lookup runs on the window's thread and the click is posted by Press.
            Press(f, Run(f, Function() If(text Is Nothing, Find(Of Button)(f, name), Find(Of Button)(f, Nothing, text))))
        End Sub

        Private Sub Press(ByVal f As Form, ByVal b As Button)
            ' A missing button fails the test with the window's title.
            Assert.True(b IsNot Nothing, "no such button on " & f.Text)
            ' The click is posted, not invoked, so that a modal window opened by it does not block
            ' this thread.
            f.BeginInvoke(New MethodInvoker(AddressOf b.PerformClick))
            Thread.Sleep(100)
        End Sub

        ''' <summary>Clicks a button that closes the window, and waits until it is closed.</summary>
        Public Sub Close(ByVal f As Form, ByVal name As String, Optional ByVal text As String = Nothing)
            Click(f, name, text)
            ' Waiting for the close keeps the next step from finding this window still listed as
            ' the last one.
            Closed(f)
        End Sub

        Private Sub Closed(ByVal f As Form)
            For i As Integer = 1 To 200
                ' 200 rounds of 50 ms: the form must leave the open forms within 10 seconds.
                If Not Windows().Contains(f) Then Exit Sub
                Thread.Sleep(50)
            Next
            Throw New TimeoutException(f.Text & " did not close")
        End Sub

        ''' <summary>Answers the message box now shown with that button (OK, Yes, No ...); gives its text.</summary>
        Public Function Answer(ByVal button As String) As String
            ' MessageBoxForm is the window library's class for message boxes. Its text is read
            ' from a private field before the box is closed.
            Dim box As Form = WaitFor("MessageBoxForm")
            Answer = CStr(Value(box, "msgbox_text"))
            ' The button is found by its caption, so the answer must match a button the box shows.
            Close(box, Nothing, button)
        End Function

        ''' <summary>Picks path in the folder or file dialog now shown (as chosen in its tree or typed in), then OK.</summary>
        Public Sub Pick(ByVal path As String)
            ' DialogForm is the window library's form for file and folder dialogs. Its owner field
            ' leads to the dialog object.
            Dim f As Form = WaitFor("DialogForm")
            Dim dialog As Object = Value(f, "owner")
            Dim ok As Button = Nothing
            ' The path is set on the window's thread, and the OK button fetched there. A folder
            ' dialog takes a selected path; a file dialog takes the path as typed in its file name
            ' box.
            f.Invoke(New MethodInvoker(Sub()
                                           If TypeOf dialog Is FolderBrowserDialog Then
                                               CType(dialog, FolderBrowserDialog).SelectedPath = path
                                               ok = CType(Value(dialog, "okButton"), Button)
                                           Else
                                               CType(Value(dialog, "fileNameComboBox"), ComboBox).Text = path
                                               ok = CType(Value(dialog, "openSaveButton"), Button)
                                           End If
                                       End Sub))
            ' The button is posted like a click, and the dialog must then close within 10 seconds.
            Press(f, ok)
            Closed(f)
        End Sub

        ''' <summary>Calls a handler of the window that no button reaches (a list's drop-down ...).</summary>
        Public Sub Raise(ByVal f As Form, ByVal handler As String)
            ' The handler is looked up as a non-public instance method of the form's own class and
            ' called with the form as sender and empty event arguments.
            f.Invoke(New MethodInvoker(Sub() f.GetType().GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, New Object() {f, EventArgs.Empty})))
        End Sub

        ''' <summary>A field of an object of the window library (which keeps it private).</summary>
        Private Shared Function Value(ByVal o As Object, ByVal name As String) As Object
            Dim t As Type = o.GetType()
            Do
                ' Private fields are not returned for base classes, so each class of the chain is
                ' searched in turn, starting from the object's own type.
                Dim fi As FieldInfo = t.GetField(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance)
                If fi IsNot Nothing Then Return fi.GetValue(o)
                t = t.BaseType
            Loop
        End Function

    End Class

End Class
