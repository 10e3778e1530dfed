Imports System.IO
Imports System.Windows.Forms
Imports GBasic
Imports GGImport

''' <summary>004 GUIGImport and its engine GGImport: login, main window and lists, import runs, the unattended start.</summary>
<Collection("Installation")>
Public Class ImportTest

    Private ReadOnly GGIMP As GGImportEngine = New GGImportGlobal().GGIMP

    ''' <summary>The engine started as the unattended run starts it, for the sample company's ADMIN.</summary>
    Private Function Connect() As String
        Installation.Use()
        Assert.True(GGIMP.Init(True))
        Dim cashier As New GData.GCashier
        Dim company As New GData.GCompany
        cashier.Code.Value = "ADMIN"
        Assert.True(GData.GD.FindCompany(New GBString("01"), company))
        GGIMP.InitAfterConnect(cashier, New GData.GCashDesk, company)
        Return GB.GPath & "/DB/01/GGImport.mdb"
    End Function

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
            list.Rows.Rows.Add("B2", "Tariffs again", "TARIFF")
            Assert.True(list.Save(), GB.Error.ToString())
            list.Close()
            mnuBatch.PerformClick()
            list = main.MdiChildren.OfType(Of GUI.frmDefinitionList)().Single()
            Dim row As DataRow = list.Rows.Select("Code='B2'").Single()
            Assert.Equal("TARIFF", row("Imports"))
            row.Delete()
            Assert.True(list.Save())
            Assert.Empty(list.Rows.Select("Code='B2'"))
        Finally
            CloseMainWindow(main)
        End Try
    End Sub

    ''' <summary>The config dialog writes the background picture into GUIGImport.ini, and the main window shows it.</summary>
    <Fact>
    Public Sub TheConfigDialogWritesThePictureAndTheMainWindowShowsIt()
        Login("GUIGImport", "ADMIN", "admin")
        Dim main As Form = MainWindow("GUIGImport")
        Dim picture As String = Path.Combine(Path.GetTempPath(), "gbie-" & Guid.NewGuid().ToString("N") & ".png")
        Dim ini As New GConfig(GB.GPath & "\INI\GUIGImport.ini")
        Try
            Using bmp As New Drawing.Bitmap(4, 4)
                bmp.Save(picture, Drawing.Imaging.ImageFormat.Png)
            End Using
            Dim frm As Form = CType(Activator.CreateInstance(Reflection.Assembly.Load("GUIGImport").GetType("GUIGImport.frmConfig"), True), Form)
            frm.Show()
            Item(frm, "mskLogo").Text = picture
            CType(Item(frm, "cmdOK"), Button).PerformClick()
            Dim value As String = ""
            Assert.True(ini.ReadString("Parameters", "Picture", "", value))
            Assert.Equal(picture, value)
            Assert.NotNull(main.BackgroundImage)
            Assert.False(frm.Visible)
        Finally
            ini.WriteString("Parameters", "Picture", "")
            CloseMainWindow(main)
            main.BackgroundImage = Nothing
            File.Delete(picture)
        End Try
    End Sub

    ''' <summary>A fixed-width import cuts each field at its start and length.</summary>
    <Fact>
    Public Sub AFixedWidthImportCutsEachFieldAtItsPlace()
        Dim db As String = Connect()
        Dim source As String = GB.GPath & "/Import/Fixed.txt"
        File.WriteAllText(source, "SEASONCHILD 0120.5C" & vbLf)
        Sql(db, "INSERT INTO ImportDef VALUES ('FIX', 'Fixed', 'Import\Fixed.txt', 'FIXED', NULL, 'Tariff')")
        Sql(db, "INSERT INTO ImportLine VALUES ('FIX', 1, 'TicketCode', 1, 6, 'TEXT', NULL), ('FIX', 2, 'PriceGroupCode', 7, 6, 'TEXT', NULL), ('FIX', 3, 'Price', 13, 6, 'NUMBER', NULL), ('FIX', 4, 'Category', 19, 1, 'TEXT', 'CAT')")
        Try
            Assert.True(GGIMP.RunAutomatic("FIX"), GB.Error.ToString())
            Assert.Equal(120.5, CDbl(Sql(db, "SELECT Price FROM Tariff WHERE TicketCode='SEASON' AND PriceGroupCode='CHILD' AND Category='Child'")))
        Finally
            Sql(db, "DELETE FROM ImportLine WHERE ImportCode='FIX'")
            Sql(db, "DELETE FROM ImportDef WHERE Code='FIX'")
            File.Delete(source)
        End Try
    End Sub

    ''' <summary>A user without the right SImport is refused at login, and told why.</summary>
    <Fact>
    Public Sub AUserWithoutTheImportRightIsRefused()
        Installation.Use()
        Dim data As String = GB.GPath & "/DB/GData.mdb"
        Sql(data, "INSERT INTO Cashier (CompanyCode, Code, Name, Surname, Password, Administrator) VALUES ('01', 'CLERK', 'Clerk', '', 'clerk', 0)")
        Try
            Dim frm As Form = Nothing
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
        Sql(data, "INSERT INTO CashierRight (CompanyCode, CashierCode, RightCode) VALUES ('01', 'CLERK', 'SImport')")
        Sql(data, "UPDATE Company SET WithDongle=1 WHERE Code='01'")
        Try
            Dim frm As Form = Nothing
            Assert.Contains("No licence key (dongle) found for company 1", CloseNextBox(Sub() frm = Login("GUIGImport", "CLERK", "clerk")))
            Assert.Equal(DialogResult.Cancel, frm.DialogResult)
        Finally
            Sql(data, "UPDATE Company SET WithDongle=0 WHERE Code='01'")
            Sql(data, "DELETE FROM CashierRight WHERE CashierCode='CLERK'")
            Sql(data, "DELETE FROM Cashier WHERE Code='CLERK'")
        End Try
    End Sub

    <Fact>
    Public Sub AWrongPasswordIsShownAndTheLoginStaysOpen()
        Dim frm As Form = Nothing
        Dim text As String = CloseNextBox(Sub() frm = Login("GUIGImport", "ADMIN", "wrong"))
        Assert.Contains("Wrong password", text)
        Assert.True(frm.Visible)
        frm.Close()
    End Sub

    <Fact>
    Public Sub TheSampleBatchWritesItsRowsTranslatedAndBuiltAndLogsIt()
        Dim db As String = Connect()
        Dim before As Long = CLng(Sql(db, "SELECT COUNT(*) FROM Tariff"))
        Assert.True(GGIMP.RunAutomatic("B1"), GB.Error.ToString())
        Assert.Equal(before + 3, CLng(Sql(db, "SELECT COUNT(*) FROM Tariff")))
        Assert.Equal("Adult", Sql(db, "SELECT Category FROM Tariff WHERE Label='WEEK ADULT'"))
        Assert.Equal(30.0, CDbl(Sql(db, "SELECT Price FROM Tariff WHERE Label='DAY CHILD' AND Category='Child'")))
        Assert.Contains("Import B1: 3 rows written.", File.ReadAllText(GB.G7Path & "/log/GUIGGImport.log"))
    End Sub

    <Fact>
    Public Sub TheBatchListRunsTheSelectedBatchAndShowsTheOutcome()
        Dim db As String = Connect()
        Dim before As Long = CLng(Sql(db, "SELECT COUNT(*) FROM Tariff"))
        GGIMP.ShowBatchList()
        Dim list As GUI.frmDefinitionList = Application.OpenForms.OfType(Of GUI.frmDefinitionList)().Single()
        Try
            Dim grid As DataGridView = list.Controls.OfType(Of DataGridView)().Single()
            grid.CurrentCell = grid.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells(0).Value) = "B1").Cells(0)
            Dim cmdRun As Button = list.Controls.OfType(Of FlowLayoutPanel)().Single().Controls.OfType(Of Button)().Single(Function(b) b.Text = "Run")
            Assert.Equal("Import B1: 3 rows written.", CloseNextBox(AddressOf cmdRun.PerformClick))
            Assert.Equal(before + 3, CLng(Sql(db, "SELECT COUNT(*) FROM Tariff")))
        Finally
            list.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ARecordThatDoesNotConvertRollsTheImportBackAndIsReported()
        Dim db As String = Connect()
        Dim source As String = GB.GPath & "/Import/Tariff.csv"
        Dim sample As String = File.ReadAllText(source)
        Dim before As Long = CLng(Sql(db, "SELECT COUNT(*) FROM Tariff"))
        File.WriteAllText(source, "DAY;ADULT;45.50;A" & vbLf & "DAY;CHILD;thirty;C" & vbLf)
        Try
            Assert.False(GGIMP.RunAutomatic("B1"))
            Assert.Contains("Line 2, field 3: 'thirty' is not a number.", GB.Error.ToString())
            Assert.Equal(before, CLng(Sql(db, "SELECT COUNT(*) FROM Tariff")))
        Finally
            File.WriteAllText(source, sample)
        End Try
    End Sub

    <Fact>
    Public Sub AnUnknownCodeIsRefused()
        Connect()
        Assert.False(GGIMP.RunAutomatic("NONE"))
        Assert.Contains("Unknown import NONE", GB.Error.ToString())
    End Sub

    ''' <summary>The unattended start stops at the lock key check: the stand-in finds no key, so no import runs.</summary>
    <Fact>
    Public Sub TheUnattendedStartStopsWithoutALockKey()
        Dim folder As String = NewInstallation()
        Try
            RunProgram("GUIGImport.exe", "01,B1", folder)
            Assert.Equal(0L, CLng(Sql(folder & "/Data/Current/DB/01/GGImport.mdb", "SELECT COUNT(*) FROM Tariff")))
            Assert.False(File.Exists(folder & "/G7/log/GUIGGImport.log"))
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

End Class
