Imports System.IO
Imports System.Windows.Forms
Imports GBasic
Imports GGImport

''' <summary>004 GUIGImport and its engine GGImport: login, main window and lists, import runs, the unattended start.</summary>
<Collection("Installation")>
Public Class ImportTest

    ''' <summary>
    ''' The engine is taken from a new GGImportGlobal when the class is constructed, which xUnit
    ''' does once per test.
    ''' </summary>
    Private ReadOnly GGIMP As GGImportEngine = New GGImportGlobal().GGIMP

    ''' <summary>The engine started as the unattended run starts it, for the sample company's ADMIN; gives GData's database, where the sample imports.</summary>
    Private Function Connect() As String
        ' The cashier has only its code set, with an empty cash desk and company 01 read from
        ' GData; InitAfterConnect takes these in place of a login.
        Installation.Use()
        Assert.True(GGIMP.Init(True))
        Dim cashier As New GData.GCashier
        Dim company As New GData.GCompany
        cashier.Code.Value = "ADMIN"
        Assert.True(GData.GD.FindCompany(New GBString("01"), company))
        GGIMP.InitAfterConnect(cashier, New GData.GCashDesk, company)
        ' The path returned is GData's database, where the sample import writes its tickets.
        Return GB.GPath & "/DB/GData.mdb"
    End Function

    ''' <summary>The ticket of company 01 of that code, as GData's own reader finds it (Nothing when it does not).</summary>
    Private Shared Function Ticket(ByVal code As String) As GData.GTicket
        Dim found As GData.GTicket = Nothing
        ' The ticket is returned through the last argument, which stays Nothing when no ticket is
        ' found.
        GData.GD.FindTicketWithoutKey(New GBString("01"), New GBString(code), 1, found)
        Return found
    End Function

    ''' <summary>Removes the tickets of the sample's Ticket.csv from GData.</summary>
    Private Shared Sub DeleteSampleTickets(ByVal db As String)
        ' These are the three codes written by the sample batch, so deleting them undoes a run of
        ' B1.
        Sql(db, "DELETE FROM Ticket WHERE Code IN ('HALF', 'WEEK', 'YEAR')")
    End Sub

    ''' <summary>
    ''' Adds an import batch B2 through the list's grid, reopens the list to read its Imports value
    ''' back from the database, then deletes it and checks that the list and the definitions
    ''' database both hold only the sample batch again.
    ''' </summary>
    <Fact>
    Public Sub LoginOpensTheImportDatabaseAndTheMainWindowItsListsWhereADefinitionIsAddedAndFoundAgain()
        Dim frm As Form = Login("GUIGImport", "ADMIN", "admin")
        Assert.Equal(DialogResult.OK, frm.DialogResult)
        Assert.True(GGIMP.IsConnected)
        Dim main As Form = MainWindow("GUIGImport")
        Try
            Dim mnuBatch As MenuItem = CType(Item(main, "mnuBatch"), MenuItem)
            Assert.Equal("Batches", mnuBatch.Text)
            mnuBatch.PerformClick()
            Dim list As GUI.frmDefinitionList = main.MdiChildren.OfType(Of GUI.frmDefinitionList)().Single()
            ' The values go into the grid's cells in order: code, label, imports.
            TypeNewRow(list, "B2", "Tickets again", "TICKET")
            Assert.True(list.Save(), GB.Error.ToString())
            list.Close()
            mnuBatch.PerformClick()
            list = main.MdiChildren.OfType(Of GUI.frmDefinitionList)().Single()
            Dim row As DataRow = list.Rows.Select("Code='B2'").Single()
            Assert.Equal("TICKET", row("Imports"))
            row.Delete()
            Assert.True(list.Save())
            Assert.Empty(list.Rows.Select("Code='B2'"))
            ' A count of 1 in the definitions database confirms that only the sample batch is left
            ' after the delete was saved.
            Assert.Equal(1L, CLng(Sql(GB.GPath & "/DB/01/GGImport.mdb", "SELECT COUNT(*) FROM ImportBatch")))
        Finally
            CloseMainWindow(main)
        End Try
    End Sub

    ''' <summary>The config dialog writes the background picture into GUIGImport.ini, and the main window shows it.</summary>
    <Fact>
    Public Sub TheConfigDialogWritesThePictureAndTheMainWindowShowsIt()
        ' The main window is opened first so the dialog's OK can update its background image.
        Login("GUIGImport", "ADMIN", "admin")
        Dim main As Form = MainWindow("GUIGImport")
        ' A unique temporary file name keeps runs from colliding; the 4 by 4 image only needs to
        ' be a readable PNG.
        Dim picture As String = Path.Combine(Path.GetTempPath(), "gbie-" & Guid.NewGuid().ToString("N") & ".png")
        Dim ini As New GConfig(GB.GPath & "\INI\GUIGImport.ini")
        Try
            Using bmp As New Drawing.Bitmap(4, 4)
                bmp.Save(picture, Drawing.Imaging.ImageFormat.Png)
            End Using
            ' frmConfig is created through reflection with nonPublic set, as the test reaches it
            ' from outside its assembly.
            Dim frm As Form = CType(Activator.CreateInstance(Reflection.Assembly.Load("GUIGImport").GetType("GUIGImport.frmConfig"), True), Form)
            frm.Show()
            Item(frm, "mskLogo").Text = picture
            ' OK writes the path into the ini file, updates the main window and hides the dialog.
            CType(Item(frm, "cmdOK"), Button).PerformClick()
            Dim value As String = ""
            Assert.True(ini.ReadString("Parameters", "Picture", "", value))
            Assert.Equal(picture, value)
            Assert.NotNull(main.BackgroundImage)
            Assert.False(frm.Visible)
        Finally
            ' The ini entry is reset to empty so later logins show no picture; the image reference
            ' is cleared before the file is deleted.
            ini.WriteString("Parameters", "Picture", "")
            CloseMainWindow(main)
            main.BackgroundImage = Nothing
            File.Delete(picture)
        End Try
    End Sub

    ''' <summary>A fixed-width import cuts each field at its start and length, and translates a field.</summary>
    <Fact>
    Public Sub AFixedWidthImportCutsEachFieldAtItsPlace()
        ' Connect returns GData's path; the definitions live in the company's GGImport database.
        Dim db As String = Connect()
        Dim definitions As String = GB.GPath & "/DB/01/GGImport.mdb"
        Dim source As String = GB.GPath & "/Import/Fixed.txt"
        ' "MONTH1M" traced: Code starts at 1 with length 5, giving "MONTH"; Usage starts at 6 with
        ' length 1, giving "1" as an integer; Label starts at 7 with length 1, giving "M", which
        ' translation LBL turns into "Month pass".
        File.WriteAllText(source, "MONTH1M" & vbLf)
        Sql(definitions, "INSERT INTO ImportDef VALUES ('FIX', 'Fixed', 'Import\Fixed.txt', 'FIXED', NULL, 'Ticket', 'GData')")
        Sql(definitions, "INSERT INTO ImportLine VALUES ('FIX', 1, 'Code', 1, 5, 'TEXT', NULL), ('FIX', 2, 'Usage', 6, 1, 'INTEGER', NULL), ('FIX', 3, 'Label', 7, 1, 'TEXT', 'LBL')")
        ' The Builder row supplies CompanyCode 01, which the fixed-width line does not carry.
        Sql(definitions, "INSERT INTO Builder VALUES ('FIX', 'CompanyCode', '01')")
        Sql(definitions, "INSERT INTO Translation VALUES ('LBL', 'M', 'Month pass')")
        Try
            Assert.True(GGIMP.RunAutomatic("FIX"), GB.Error.ToString())
            Assert.Equal("Month pass", Ticket("MONTH").Label.Value)
        Finally
            ' Cleanup removes the ticket first, then the definition rows in reverse order, then
            ' the source file.
            Sql(db, "DELETE FROM Ticket WHERE Code='MONTH'")
            Sql(definitions, "DELETE FROM Translation WHERE Code='LBL'")
            Sql(definitions, "DELETE FROM Builder WHERE ImportCode='FIX'")
            Sql(definitions, "DELETE FROM ImportLine WHERE ImportCode='FIX'")
            Sql(definitions, "DELETE FROM ImportDef WHERE Code='FIX'")
            File.Delete(source)
        End Try
    End Sub

    ''' <summary>A user without the right SImport is refused at login, and told why.</summary>
    <Fact>
    Public Sub AUserWithoutTheImportRightIsRefused()
        Installation.Use()
        Dim data As String = GB.GPath & "/DB/GData.mdb"
        ' The cashier is created with Administrator 0 and no rights, so the login must refuse it.
        Sql(data, "INSERT INTO Cashier (CompanyCode, Code, Name, Surname, Password, Administrator) VALUES ('01', 'CLERK', 'Clerk', '', 'clerk', 0)")
        Try
            Dim frm As Form = Nothing
            ' CloseNextBox returns the text of the refusal box, and the login form is still shown
            ' for another attempt.
            Assert.Contains("does not have the right SImport", CloseNextBox(Sub() frm = Login("GUIGImport", "CLERK", "clerk")))
            Assert.True(frm.Visible)
            frm.Close()
        Finally
            Sql(data, "DELETE FROM Cashier WHERE Code='CLERK'")
        End Try
    End Sub

    ''' <summary>On a company that needs a dongle, a user who is not an administrator is refused: the stand-in finds no key.</summary>
    <Fact>
    Public Sub ADongleCompanyRefusesAUserWhoIsNotAnAdministratorWithoutTheKey()
        Installation.Use()
        Dim data As String = GB.GPath & "/DB/GData.mdb"
        Sql(data, "INSERT INTO Cashier (CompanyCode, Code, Name, Surname, Password, Administrator) VALUES ('01', 'CLERK', 'Clerk', '', 'clerk', 0)")
        ' Here the clerk does hold SImport, so the dongle check is the only thing left to refuse
        ' the login.
        Sql(data, "INSERT INTO CashierRight (CompanyCode, CashierCode, RightCode) VALUES ('01', 'CLERK', 'SImport')")
        Sql(data, "UPDATE Company SET WithDongle=1 WHERE Code='01'")
        Try
            Dim frm As Form = Nothing
            Assert.Contains("No licence key (dongle) found for company 1", CloseNextBox(Sub() frm = Login("GUIGImport", "CLERK", "clerk")))
            ' This time the login form ends with Cancel instead of staying open.
            Assert.Equal(DialogResult.Cancel, frm.DialogResult)
        Finally
            ' The company flag is reset first, then the right and the cashier are deleted.
            Sql(data, "UPDATE Company SET WithDongle=0 WHERE Code='01'")
            Sql(data, "DELETE FROM CashierRight WHERE CashierCode='CLERK'")
            Sql(data, "DELETE FROM Cashier WHERE Code='CLERK'")
        End Try
    End Sub

    ''' <summary>
    ''' A wrong password shows a message box; the form stays visible and the test closes it itself.
    ''' </summary>
    <Fact>
    Public Sub AWrongPasswordIsShownAndTheLoginStaysOpen()
        Dim frm As Form = Nothing
        Dim text As String = CloseNextBox(Sub() frm = Login("GUIGImport", "ADMIN", "wrong"))
        Assert.Contains("Wrong password", text)
        Assert.True(frm.Visible)
        frm.Close()
    End Sub

    ''' <summary>The sample batch adds the tickets of its file to GData, the company code built; importing them again fails on the table's key and rolls back.</summary>
    <Fact>
    Public Sub TheSampleBatchAddsItsTicketsToGDataAndAnImportAgainIsRolledBack()
        Dim db As String = Connect()
        ' The count before the run is the baseline, so the sample's three rows are checked as an
        ' increase.
        Dim before As Long = CLng(Sql(db, "SELECT COUNT(*) FROM Ticket"))
        Try
            Assert.True(GGIMP.RunAutomatic("B1"), GB.Error.ToString())
            Assert.Equal(before + 3, CLng(Sql(db, "SELECT COUNT(*) FROM Ticket")))
            Assert.Equal("Week pass", Ticket("WEEK").Label.Value)
            ' The engine also writes the outcome line to its log under G7Path.
            Assert.Contains("Import B1: 3 rows written.", File.ReadAllText(GB.G7Path & "/log/GUIGGImport.log"))
            ' Deleting HALF gives the second run a row it could add; Ticket("HALF") being Nothing
            ' afterwards shows that no row of the failing run stayed.
            Sql(db, "DELETE FROM Ticket WHERE Code='HALF'")
            Assert.False(GGIMP.RunAutomatic("B1"))
            ' GB.Error holds the database's message for the duplicate key.
            Assert.Contains("UNIQUE constraint failed", GB.Error.ToString())
            Assert.Null(Ticket("HALF"))
        Finally
            DeleteSampleTickets(db)
        End Try
    End Sub

    <Fact>
    Public Sub TheBatchListRunsTheSelectedBatchAndShowsTheOutcome()
        ' Same import as the batch run above, started from the list's Run button instead of
        ' RunAutomatic.
        Dim db As String = Connect()
        Dim before As Long = CLng(Sql(db, "SELECT COUNT(*) FROM Ticket"))
        GGIMP.ShowBatchList()
        Dim list As GUI.frmDefinitionList = Application.OpenForms.OfType(Of GUI.frmDefinitionList)().Single()
        Try
            Dim grid As DataGridView = list.Controls.OfType(Of DataGridView)().Single()
            grid.CurrentCell = grid.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells(0).Value) = "B1").Cells(0)
            Dim cmdRun As Button = list.Controls.OfType(Of FlowLayoutPanel)().Single().Controls.OfType(Of Button)().Single(Function(b) b.Text = "Run")
            ' CloseNextBox clicks Run and returns the outcome box's text.
            Assert.Equal("Import B1: 3 rows written.", CloseNextBox(AddressOf cmdRun.PerformClick))
            Assert.Equal(before + 3, CLng(Sql(db, "SELECT COUNT(*) FROM Ticket")))
        Finally
            list.Close()
            DeleteSampleTickets(db)
        End Try
    End Sub

    <Fact>
    Public Sub ARecordThatDoesNotConvertRollsTheImportBackAndIsReported()
        Dim db As String = Connect()
        Dim source As String = GB.GPath & "/Import/Ticket.csv"
        Dim sample As String = File.ReadAllText(source)
        Dim before As Long = CLng(Sql(db, "SELECT COUNT(*) FROM Ticket"))
        ' The file is replaced with two lines: the first converts, and the second has "one" in its
        ' integer field.
        File.WriteAllText(source, "HALF;1;Half-day pass" & vbLf & "WEEK;one;Week pass" & vbLf)
        Try
            Assert.False(GGIMP.RunAutomatic("B1"))
            ' Line and field numbers are counted from 1.
            Assert.Contains("Line 2, field 2: 'one' is not a integer.", GB.Error.ToString())
            Assert.Equal(before, CLng(Sql(db, "SELECT COUNT(*) FROM Ticket")))
        Finally
            ' The sample file is restored from the text read before the run.
            File.WriteAllText(source, sample)
        End Try
    End Sub

    <Fact>
    Public Sub AnUnknownCodeIsRefused()
        Connect()
        ' An import code that has no definition makes RunAutomatic return False, and the reason is
        ' left in GB.Error.
        Assert.False(GGIMP.RunAutomatic("NONE"))
        Assert.Contains("Unknown import NONE", GB.Error.ToString())
    End Sub

    ''' <summary>The unattended start stops at the lock key check: the stand-in finds no key, so no import runs.</summary>
    <Fact>
    Public Sub TheUnattendedStartStopsWithoutALockKey()
        Dim folder As String = NewInstallation()
        Try
            ' Starts the import as a separate process with company 01 and batch B1 on an
            ' installation of its own.
            RunProgram("GUIGImport.exe", "01,B1", folder)
            ' No WEEK ticket and no log file show that the run stopped before any import began.
            Assert.Equal(0L, CLng(Sql(folder & "/Data/Current/DB/GData.mdb", "SELECT COUNT(*) FROM Ticket WHERE Code='WEEK'")))
            Assert.False(File.Exists(folder & "/G7/log/GUIGGImport.log"))
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

End Class
