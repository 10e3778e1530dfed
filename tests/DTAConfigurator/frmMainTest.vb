Imports System.Windows.Forms
Imports DTAConfigurator
Imports GAutomat

''' <summary>002's window: what the printer and key dispenser choices enable, and the Import button's log and list.</summary>
<Collection("Installation")>
Public Class frmMainTest

    ''' <summary>
    ''' Builds frmMain on the shared installation that Installation.Use prepares, shows it, and then
    ''' pumps the message queue twenty times. This lets queued window messages and load-time
    ''' handlers run before the test reads any control state.
    ''' </summary>
    Private Shared Function Shown() As frmMain
        Installation.Use()
        Dim f As New frmMain
        f.Show()
        For i As Integer = 1 To 20
            Application.DoEvents()
        Next
        Return f
    End Function

    ''' <summary>
    ''' Searches the whole control tree, since the True argument descends into panels and other
    ''' containers. Single throws unless exactly one control carries the name, so a renamed or
    ''' duplicated control fails the test instead of yielding the wrong control.
    ''' </summary>
    Private Shared Function Find(Of T As Control)(ByVal f As Form, ByVal name As String) As T
        Return CType(f.Controls.Find(name, True).Single(), T)
    End Function

    <Fact>
    Public Sub PrinterAndKeyDispenserChoicesEnableTheirFields()
        Using f As frmMain = Shown()
            ' The caption is the fixed prefix followed by the installation path held in
            ' GDTAConfigurator.GPath.
            Assert.Equal("DTA Configurator: " & GDTAConfigurator.GPath, f.Text)
            Dim printer As ComboBox = Find(Of ComboBox)(f, "cmbPrinter")
            Dim model As ComboBox = Find(Of ComboBox)(f, "cboKDModel")
            ' With the default printer selected, its panel is visible and the key dispenser model
            ' combo is enabled. The gate extension field stays disabled until a model of the SK
            ' kind is chosen.
            Assert.Equal(9, printer.Items.Count)
            Assert.Equal(GDeclaration.EAutPrinterType.Evolis, printer.SelectedItem)
            Assert.True(Find(Of Panel)(f, "panelEvolis").Visible)
            Assert.True(model.Enabled)
            Assert.False(Find(Of NumericUpDown)(f, "numKDGateExt").Enabled)
            model.SelectedItem = EvoKDModel.Evo_SK
            Assert.True(Find(Of NumericUpDown)(f, "numKDGateExt").Enabled)

            ' Each expected array lists, in order: the panel's visibility, whether rotate-print is
            ' enabled, whether the model combo is enabled, and whether the serial port field is
            ' enabled. The second printer type keeps only rotation, and the third keeps only the
            ' serial port.
            printer.SelectedItem = GDeclaration.EAutPrinterType.EvolisColibri
            Assert.Equal({False, True, False, False}, {Find(Of Panel)(f, "panelEvolis").Visible, Find(Of CheckBox)(f, "chkRotatePrint").Enabled, model.Enabled, Find(Of NumericUpDown)(f, "numSerialPort").Enabled})
            printer.SelectedItem = GDeclaration.EAutPrinterType.KamposIDCard
            Assert.Equal({False, False, False, True}, {Find(Of Panel)(f, "panelEvolis").Visible, Find(Of CheckBox)(f, "chkRotatePrint").Enabled, model.Enabled, Find(Of NumericUpDown)(f, "numSerialPort").Enabled})
        End Using
    End Sub

    <Fact>
    Public Sub ImportButtonLogsTheImportAndListsTheCatalogs()
        ' The Channel is opened first and its BaseURL is typed into the form, so both import
        ' attempts go to it.
        Using channel As New Channel, f As frmMain = Shown()
            Find(Of TextBox)(f, "txtBaseURL").Text = channel.BaseURL
            ' A wrong password makes the import fail. The channel's refusal text is then the last
            ' line of the log box, ending with CRLF.
            Find(Of TextBox)(f, "txtPassword").Text = "wrong"
            Find(Of Button)(f, "cmdImport").PerformClick()
            Dim log As TextBox = Find(Of TextBox)(f, "txtDisplay")
            Assert.EndsWith("Import FAILED: The sale channel refuses config: Wrong short name, user name or password." & vbCrLf, log.Text)
            ' After the password is corrected, the same button appends three lines to the log. The
            ' catalogs are listed as "code - label", and only the first one comes back checked.
            Find(Of TextBox)(f, "txtPassword").Text = "dta123"
            Find(Of Button)(f, "cmdImport").PerformClick()
            Assert.EndsWith("Import done." & vbCrLf & "3 catalogs found." & vbCrLf & "Import successful." & vbCrLf, log.Text)
            Dim list As CheckedListBox = Find(Of CheckedListBox)(f, "lstCatalogs")
            Assert.Equal({"C100 - Day tickets", "C200 - Season passes", "C300 - Pedestrian tickets"}, list.Items.Cast(Of Object).Select(Function(c) c.ToString()))
            Assert.Equal({"C100 - Day tickets"}, list.CheckedItems.Cast(Of Object).Select(Function(c) c.ToString()))
        End Using
    End Sub

    <Fact>
    Public Sub SettingsAreKeptBetweenRunsDefaultsIncluded()
        ' The generated settings class is reached by name and built with nonPublic set to True,
        ' because My.MySettings is declared Friend in its assembly.
        Dim settings As Type = GetType(frmMain).Assembly.GetType("DTAConfigurator.My.MySettings")
        Dim saved = CType(Activator.CreateInstance(settings, True), Configuration.ApplicationSettingsBase)
        ' Only one key is changed and saved. A second instance then reads the stored file: the
        ' saved key must come back as written, and the four untouched keys as their defaults.
        saved("Password") = "dta123"
        saved.Save()
        Dim read = CType(Activator.CreateInstance(settings, True), Configuration.ApplicationSettingsBase)
        Assert.Equal({"SKI", "dta", "dta123", "http://localhost:8085/salechannel/", "DTA1"}, {"ShortName", "UserName", "Password", "BaseURL", "PointOfSaleName"}.Select(Function(n) CStr(read(n))))
    End Sub

End Class
