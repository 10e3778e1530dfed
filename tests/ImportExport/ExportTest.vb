Imports System.IO
Imports System.Windows.Forms
Imports GBasic
Imports GGExport

''' <summary>005 GUIGExport and its engine GGExport: login, main window and lists, a batch run, the unattended runs.</summary>
<Collection("Installation")>
Public Class ExportTest

    ''' <summary>
    ''' Logs in as ADMIN, opens the limit list from the main window's menu, adds a DAY row, edits it
    ''' in place, then reopens the list to check that both the typed and the edited values were
    ''' stored, and deletes the row so later tests on the shared installation see only the sample
    ''' definitions.
    ''' </summary>
    <Fact>
    Public Sub LoginOpensTheExportDatabaseAndTheMainWindowItsListsWhereADefinitionIsAddedAndFoundAgain()
        ' Login fills and confirms the login form; a DialogResult of OK is how a successful login
        ' shows, after which GGEXP reports a connection.
        Dim frm As Form = Login("GUIGExport", "ADMIN", "admin")
        Assert.Equal(DialogResult.OK, frm.DialogResult)
        Assert.True(GGEXP.IsConnected)
        Dim main As Form = MainWindow("GUIGExport")
        Try
            Dim mnuLimit As MenuItem = CType(Item(main, "mnuLimit"), MenuItem)
            ' The menu item opens the list as an MDI child of the main window; Single fails if no
            ' list or more than one is open.
            mnuLimit.PerformClick()
            Dim list As GUI.frmDefinitionList = main.MdiChildren.OfType(Of GUI.frmDefinitionList)().Single()
            ' TypeNewRow sets the four cells in grid order, then moves the current cell to row 0,
            ' so the new row is left and its values reach the list's rows before Save.
            TypeNewRow(list, "DAY", "Day passes", "TicketCode", "DAY")
            Assert.True(list.Save(), GB.Error.ToString())
            ' a change saved without leaving its row
            Dim grid As DataGridView = list.Controls.OfType(Of DataGridView)().Single()
            ' The DAY row is made current and its label changed without leaving the row, so this
            ' Save must pick up a cell value that is still being edited.
            grid.CurrentCell = grid.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells(0).Value) = "DAY").Cells(1)
            grid.CurrentCell.Value = "Day passes only"
            Assert.True(list.Save(), GB.Error.ToString())
            ' Closing and reopening the list reads the rows again from the database, so the
            ' asserts below check what Save wrote rather than the grid's own cells.
            list.Close()
            mnuLimit.PerformClick()
            list = main.MdiChildren.OfType(Of GUI.frmDefinitionList)().Single()
            Dim row As DataRow = list.Rows.Select("Code='DAY'").Single()
            Assert.Equal("TicketCode", row("ColumnName"))
            Assert.Equal("Day passes only", row("Label"))
            row.Delete()
            Assert.True(list.Save())
        Finally
            ' CloseMainWindow closes without the closing question, which would otherwise block the
            ' test in its message box.
            CloseMainWindow(main)
        End Try
    End Sub

    ''' <summary>Without the right SEUpdate a list is only shown: read-only, Save disabled.</summary>
    <Fact>
    Public Sub WithoutTheRightToUpdateAListIsReadOnly()
        ' The engine is started directly rather than through the login form, so the cashier can be
        ' swapped before connecting.
        Installation.Use()
        Assert.True(GGEXP.Init(True))
        Dim admin As GData.GCashier = GGEXP.Cashier
        ' A new GCashier carries only the company code set below; the asserts rely on it holding
        ' no SEUpdate right. The admin cashier is kept so the shared engine gets it back in
        ' Finally.
        GGEXP.Cashier = New GData.GCashier
        GGEXP.Cashier.CompanyCode.Value = "01"
        Try
            Assert.True(GGEXP.ConnectDBUnderCompany())
            GGEXP.ShowNumCounterList()
            Dim list As GUI.frmDefinitionList = Application.OpenForms.OfType(Of GUI.frmDefinitionList)().Single()
            Dim grid As DataGridView = list.Controls.OfType(Of DataGridView)().Single()
            Assert.True(grid.ReadOnly)
            Assert.False(grid.AllowUserToAddRows)
            Assert.False(list.Controls.OfType(Of FlowLayoutPanel)().Single().Controls.OfType(Of Button)().Single(Function(b) b.Text = "Save").Enabled)
            ' The sample counter N1 is still loaded as the first row: the list is shown, only not
            ' editable.
            Assert.Equal("N1", list.Rows.Rows(0)("Code"))
            list.Close()
        Finally
            GGEXP.Cashier = admin
        End Try
    End Sub

    ''' <summary>
    ''' The sample batch from the day after its last run to yesterday: the accounting's sales of those days,
    ''' formatted and translated, in the file its counter numbers; the counter and last run advance.
    ''' </summary>
    <Fact>
    Public Sub TheSampleBatchWritesItsFileAndAdvancesItsCounterAndLastRun()
        Installation.Use()
        Assert.True(GGEXP.Init(True))
        GGEXP.Cashier.CompanyCode.Value = "01"
        Assert.True(GGEXP.ConnectDBUnderCompany())
        Dim batch As New GBatch
        Assert.True(batch.Find(New GBString("01"), New GBString("EXP1")))
        ' Both flags must hold for SetDefaultRunningDates to matter: the range runs from the day
        ' after LastRun to yesterday.
        Assert.True(batch.AllowAutomatic.Value And batch.NeedDates)
        GGEXP.SetDefaultRunningDates(batch)
        Assert.True(batch.Run(), GB.Error.ToString())
        ' Each line is date;code;amount. Three rows fall in the range, two of them on 20250115.
        Assert.Equal(New String() {"20250115;D01;40.00", "20250115;D01;0.00", "20251220;D01;60.00"}, File.ReadAllLines(GB.GPath & "/Export/Sales1.txt"))
        Dim db As String = GB.GPath & "/DB/01/GGExport.mdb"
        ' Only one counter value is used for the single file written by this run.
        Assert.Equal(1L, CLng(Sql(db, "SELECT Value FROM NumCounter WHERE Code='N1'")))
        ' LastRun moves to the end of the range, yesterday.
        Assert.Equal(Today.AddDays(-1), CDate(Sql(db, "SELECT LastRun FROM ExportBatch WHERE Code='EXP1'")))
    End Sub

    ''' <summary>The batch list runs the selected batch on demand for the dates asked, and shows the outcome.</summary>
    <Fact>
    Public Sub TheBatchListRunsTheSelectedBatchForTheDatesAsked()
        Installation.Use()
        Assert.True(GGEXP.Init(True))
        GGEXP.Cashier.CompanyCode.Value = "01"
        Assert.True(GGEXP.ConnectDBUnderCompany())
        Dim db As String = GB.GPath & "/DB/01/GGExport.mdb"
        ' LastRun and the counter are read before the run so Finally can write them back.
        Dim lastRun As Object = Sql(db, "SELECT LastRun FROM ExportBatch WHERE Code='EXP1'")
        Dim counter As Object = Sql(db, "SELECT Value FROM NumCounter WHERE Code='N1'")
        GGEXP.ShowBatchList()
        Dim list As GUI.frmDefinitionList = Application.OpenForms.OfType(Of GUI.frmDefinitionList)().Single()
        Try
            Dim grid As DataGridView = list.Controls.OfType(Of DataGridView)().Single()
            grid.CurrentCell = grid.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells(0).Value) = "EXP1").Cells(0)
            Dim cmdRun As Button = list.Controls.OfType(Of FlowLayoutPanel)().Single().Controls.OfType(Of Button)().Single(Function(b) b.Text = "Run")
            ' The answering thread starts before the click and fills the start and end date boxes
            ' in the order they appear, both with 15 January 2025 in the current culture's short
            ' date form.
            AnswerInputBoxes(New Date(2025, 1, 15).ToShortDateString(), New Date(2025, 1, 15).ToShortDateString())
            ' CloseNextBox performs the click and returns the text of the outcome box; one day
            ' gives the two 20250115 rows.
            Assert.Equal("Batch EXP1 run: 2 rows written.", CloseNextBox(AddressOf cmdRun.PerformClick))
            ' On demand, LastRun becomes the end date asked rather than yesterday.
            Assert.Equal(New Date(2025, 1, 15), CDate(Sql(db, "SELECT LastRun FROM ExportBatch WHERE Code='EXP1'")))
        Finally
            list.Close()
            ' the batch as it was, for the other runs of this installation
            Sql(db, "UPDATE ExportBatch SET LastRun='" & CStr(lastRun) & "' WHERE Code='EXP1'")
            Sql(db, "UPDATE NumCounter SET Value=" & CStr(counter) & " WHERE Code='N1'")
        End Try
    End Sub

    ''' <summary>An export without a separator writes each field cut or padded to its width; without dates, limit or counter, every row.</summary>
    <Fact>
    Public Sub AFixedWidthExportPadsEachFieldToItsWidth()
        Installation.Use()
        Assert.True(GGEXP.Init(True))
        GGEXP.Cashier.CompanyCode.Value = "01"
        Assert.True(GGEXP.ConnectDBUnderCompany())
        Dim db As String = GB.GPath & "/DB/01/GGExport.mdb"
        ' The three NULLs leave the definition without dates, limit or counter, so every row of
        ' the source is exported.
        Sql(db, "INSERT INTO ExportDef VALUES ('FIX', 'Fixed', 'Export\Fixed.txt', 'SALE', NULL, NULL, NULL)")
        ' Field widths are 4, 1 and 7; Amount is formatted with 0.00 and TicketCode goes through
        ' translation TCK.
        Sql(db, "INSERT INTO ExportLine VALUES ('FIX', 1, 'TicketCode', 4, NULL, 'TCK'), ('FIX', 2, 'OperationType', 1, NULL, NULL), ('FIX', 3, 'Amount', 7, '0.00', NULL)")
        Sql(db, "INSERT INTO ExportBatch VALUES ('FIXB', 'Fixed', 0, 0, NULL, 'FIX')")
        Try
            Dim batch As New GBatch
            Assert.True(batch.Find(New GBString("01"), New GBString("FIXB")))
            Assert.True(batch.Run(), GB.Error.ToString())
            ' Each line is 12 characters, 4 + 1 + 7. For the second line: "D01 " fills the first
            ' field, "4" the second, and "-20.00" is padded by one space to 7.
            Assert.Equal(New String() {"D01 040.00  ", "D01 4-20.00 ", "D01 00.00   ", "D01 060.00  "}, File.ReadAllLines(GB.GPath & "/Export/Fixed.txt"))
        Finally
            ' The rows are removed in the reverse of their insertion order, batch before lines
            ' before definition.
            Sql(db, "DELETE FROM ExportBatch WHERE Code='FIXB'")
            Sql(db, "DELETE FROM ExportLine WHERE ExportCode='FIX'")
            Sql(db, "DELETE FROM ExportDef WHERE Code='FIX'")
        End Try
    End Sub

    ''' <summary>
    ''' Runs the program as a separate process with the command line company,batch on a fresh
    ''' installation; the three lines match the rows of the sample batch.
    ''' </summary>
    <Fact>
    Public Sub TheUnattendedRunWritesTheFile()
        Dim folder As String = NewInstallation()
        Try
            RunProgram("GUIGExport.exe", "01,EXP1", folder)
            Assert.Equal(3, File.ReadAllLines(folder & "/Data/Current/Export/Sales1.txt").Length)
        Finally
            ' The whole temporary installation is removed, whatever the run did.
            Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub TheUnattendedRunRefusesABatchNotAllowedToRunAutomatically()
        Dim folder As String = NewInstallation()
        Try
            RunProgram("GUIGExport.exe", "01,MAN", folder)
            ' No Export folder at all shows that nothing was written for the MAN batch.
            Assert.False(Directory.Exists(folder & "/Data/Current/Export"))
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub TheUnattendedRunStopsAndLogsWhenTheActiveSeasonIsNotTheCurrentOne()
        Dim folder As String = NewInstallation()
        Try
            ' Every Season row of the new installation's admin database is given Status 3, so no
            ' season keeps its setup status.
            Sql(folder & "/Local/Admin/BrilaRix.mdb", "UPDATE Season SET Status=3")
            RunProgram("GUIGExport.exe", "01,EXP1", folder)
            Assert.False(Directory.Exists(folder & "/Data/Current/Export"))
            ' Besides writing nothing, the run must leave its stop message in the log file.
            Assert.Contains("le traitement d'export EXP1 est stoppé", File.ReadAllText(folder & "/G7/log/GUIGGExport.log"))
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

End Class
