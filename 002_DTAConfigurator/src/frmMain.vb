' A Windows Forms front end that collects sale-channel and device settings from its controls and
' hands them to GDTAConfigurator for import, catalog listing, device config changes, model reset,
' import checks and enabling catalogs for sale. Each button handler builds its config objects from
' the current control values, shows a wait cursor during the call, and then writes either a
' success line or the library's last error text to the display box. The catalog checklist is
' filled from GetCatalogInfos or GetCatalogs, with each item's check mark taken from SaleEnabled.
' The checked items are later sent back as the enabled set.
Imports GAutomat


Public Class frmMain
    
    ''' <summary>
    ''' Appends a CRLF so each message lands on its own line in the display box.
    ''' </summary>
    Public Sub Display(ByVal msg As String)
        txtDisplay.AppendText(msg + vbCrLf)
    End Sub
    ''' <summary>
    ''' Formatting overload; for example, Display("{0} catalogs found.", 3) writes "3 catalogs
    ''' found.".
    ''' </summary>
    Private Sub Display(ByVal format As String, ByVal ParamArray params() As Object)
        Display(String.Format(format, params))
    End Sub
    Private Sub ClearDisplay()
        txtDisplay.ResetText()
    End Sub

    ''' <summary>
    ''' Forwards each ImportEvent message from the library into the display box, so progress shows
    ''' alongside the final result.
    ''' </summary>
    Private Sub HandleImportEvent(ByVal message As String)
        Display(message)
    End Sub

    Private Sub cmdImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImport.Click
        ' Built straight from the text boxes and check boxes as entered; nothing is validated
        ' here.
        Dim config As SaleChannelConfig = New SaleChannelConfig(txtShortName.Text, txtUserName.Text, _
            txtPassword.Text, txtBaseURL.Text, chkEncodeAtReader.Checked, txtPointOfSaleName.Text, _
            txtWorkingClient.Text, chkReadSerialNumberOnly.Checked)
        Me.Cursor = Cursors.WaitCursor

        lstCatalogs.Items.Clear()
        ' The handler is attached just before the call and removed right after it, so messages
        ' appear only for this import and repeated clicks do not stack duplicate handlers.
        AddHandler GDTAConfigurator.ImportEvent, AddressOf HandleImportEvent
        Dim result As Boolean = GDTAConfigurator.Import(chkResetModel.Checked, GetDeviceConfig(), config, _
            chkDeposit.Checked)
        RemoveHandler GDTAConfigurator.ImportEvent, AddressOf HandleImportEvent
        ' The catalogs are reloaded only after a successful import; on failure the list stays
        ' empty from the Clear above.
        If result Then GetCatalogs()

        Me.Cursor = Cursors.Default
        If result Then
            Display("Import successful.")
        Else
            Display("Import FAILED: " + GDTAConfigurator.GetLastError())
        End If
    End Sub
    Private Sub cmdGetCatalogInfos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGetCatalogInfos.Click
        Dim config As SaleChannelConfig = New SaleChannelConfig(txtShortName.Text, txtUserName.Text, _
            txtPassword.Text, txtBaseURL.Text, chkEncodeAtReader.Checked, txtPointOfSaleName.Text, _
            txtWorkingClient.Text, chkReadSerialNumberOnly.Checked)
        Me.Cursor = Cursors.WaitCursor

        lstCatalogs.Items.Clear()
        Dim catalogs() As Catalog = Nothing
        ' The catalogs array is filled by the call and is read only when the status is success.
        Dim status As GDTAConfigurator.GetCatalogInfosStatusEnum = GDTAConfigurator.GetCatalogInfos(config, catalogs)

        Me.Cursor = Cursors.Default
        If status <> GDTAConfigurator.GetCatalogInfosStatusEnum.success Then
            Display("GetCatalogInfos FAILED: " + status.ToString() + " - " + _
                GDTAConfigurator.GetLastError())
            Exit Sub
        End If

        Display("{0} catalogs found.", catalogs.Length)
        lstCatalogs.Items.Clear()
        For Each catalog As Catalog In catalogs
            ' Items.Add returns the new item's index, which is needed to set that item's check
            ' state from SaleEnabled.
            Dim idx = lstCatalogs.Items.Add(catalog)
            lstCatalogs.SetItemChecked(idx, catalog.SaleEnabled)
        Next
    End Sub

    ''' <summary>
    ''' DirectCast needs each combo's SelectedItem to be the matching enum value; frmMain_Shown
    ''' fills the combos and sets a selected index so a value is present.
    ''' </summary>
    Private Function GetDeviceConfig() As DeviceConfig
        Dim media1, media2 As MediaType
        Dim printerType As GDeclaration.EAutPrinterType = Me.cmbPrinter.SelectedItem

        media1 = DirectCast(Me.cboStack1.SelectedItem, MediaType)
        media2 = DirectCast(Me.cboStack2.SelectedItem, MediaType)

        Dim kdModel As EvoKDModel = DirectCast(Me.cboKDModel.SelectedItem, EvoKDModel)

        ' The serial port and gate extension values are passed even when their controls are
        ' disabled; enabling only limits editing.
        Return New DeviceConfig(printerType, Me.numSerialPort.Value, chkRotatePrint.Checked, media1, media2, kdModel, Me.numKDGateExt.Value)
    End Function
    Private Sub cmdResetModel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdResetModel.Click
        Me.Cursor = Cursors.WaitCursor
        Dim result As Boolean = GDTAConfigurator.CreateModel()
        Me.Cursor = Cursors.Default

        If result Then
            Display("Reset successful.")
        Else
            Display("Reset FAILED: " + GDTAConfigurator.GetLastError())
        End If
    End Sub
    ''' <summary>
    ''' Setting SelectedIndex fires the SelectedIndexChanged handlers, so the default choices also
    ''' set which controls start enabled. The stacks default to Banknotes for stack 1 and Coins for
    ''' stack 2.
    ''' </summary>
    Private Sub frmMain_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Me.cboStack1.Items.Add(MediaType.Banknotes)
        Me.cboStack1.Items.Add(MediaType.Coins)
        Me.cboStack1.SelectedIndex = 0

        Me.cboStack2.Items.Add(MediaType.Banknotes)
        Me.cboStack2.Items.Add(MediaType.Coins)
        Me.cboStack2.SelectedIndex = 1

        Me.chkRotatePrint.Checked = True

        Me.cmbPrinter.Items.Add(GDeclaration.EAutPrinterType.Evolis)
        Me.cmbPrinter.Items.Add(GDeclaration.EAutPrinterType.EvolisColibri)
        Me.cmbPrinter.Items.Add(GDeclaration.EAutPrinterType.EvoANZ)
        Me.cmbPrinter.Items.Add(GDeclaration.EAutPrinterType.KamposIDCard)
        Me.cmbPrinter.Items.Add(GDeclaration.EAutPrinterType.InternalEvolis)
        Me.cmbPrinter.Items.Add(GDeclaration.EAutPrinterType.Kampos)
        Me.cmbPrinter.Items.Add(GDeclaration.EAutPrinterType.KamposPaper)
        Me.cmbPrinter.Items.Add(GDeclaration.EAutPrinterType.EvoOki)
        Me.cmbPrinter.Items.Add(GDeclaration.EAutPrinterType.NotSpecified)
        ' Index 0 is Evolis, so the change handler shows the Evolis panel and enables rotate
        ' print, the KD model and the serial port.
        Me.cmbPrinter.SelectedIndex = 0

        Me.cboKDModel.Items.Add(EvoKDModel.Evo_NT_SP)
        Me.cboKDModel.Items.Add(EvoKDModel.Evo_SK)
        ' Index 0 is Evo_NT_SP, which leaves the gate extension field disabled.
        Me.cboKDModel.SelectedIndex = 0

        Me.Text = "DTA Configurator: " + GDTAConfigurator.GPath
    End Sub

    Private Sub cmdMakeDeviceConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMakeDeviceConfig.Click
        Me.Cursor = Cursors.WaitCursor
        AddHandler GDTAConfigurator.ImportEvent, AddressOf HandleImportEvent
        ' The read-serial-number-only flag is passed here as well, the same one used by the
        ' sale-channel config.
        Dim result As Boolean = GDTAConfigurator.ChangeDeviceConfig(GetDeviceConfig(), chkReadSerialNumberOnly.Checked)
        RemoveHandler GDTAConfigurator.ImportEvent, AddressOf HandleImportEvent
        Me.Cursor = Cursors.Default
        If result Then
            Display("MakeDeviceConfig successful.")
        Else
            Display("MakeDeviceConfig FAILED: " + GDTAConfigurator.GetLastError())
        End If
    End Sub

    Private Sub cmdCheckImportNeeded_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCheckImportNeeded.Click
        Me.Cursor = Cursors.WaitCursor
        AddHandler GDTAConfigurator.ImportEvent, AddressOf HandleImportEvent
        Dim res As GDTAConfigurator.CheckImportNeededEnum = GDTAConfigurator.CheckImportNeeded()
        RemoveHandler GDTAConfigurator.ImportEvent, AddressOf HandleImportEvent
        Me.Cursor = Cursors.Default

        ' ImportNeeded and ImportNotNeeded get fixed text; every other result shows its enum name
        ' plus the library's last error.
        Select Case res
            Case GDTAConfigurator.CheckImportNeededEnum.ImportNeeded
                Display("CheckImportNeeded: Yes (catalogs have changed)")
            Case GDTAConfigurator.CheckImportNeededEnum.ImportNotNeeded
                Display("CheckImportNeeded: No (catalogs are up to date)")
            Case Else
                Display("CheckImportNeeded: " + res.ToString() + " - " + GDTAConfigurator.GetLastError())
        End Select
    End Sub

    ''' <summary>
    ''' Enables controls by printer type. Evolis enables the panel, rotate print, the KD model and
    ''' the serial port. EvolisColibri enables only rotate print. KamposIDCard and InternalEvolis
    ''' enable only the serial port. The remaining types enable none of them.
    ''' </summary>
    Private Sub cmbPrinter_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPrinter.SelectedIndexChanged
        Dim type As GDeclaration.EAutPrinterType = Me.cmbPrinter.SelectedItem

        Me.panelEvolis.Visible = (type = GDeclaration.EAutPrinterType.Evolis)

        If type = GDeclaration.EAutPrinterType.Evolis Or type = GDeclaration.EAutPrinterType.EvolisColibri Then
            Me.chkRotatePrint.Enabled = True
        Else
            Me.chkRotatePrint.Enabled = False
        End If

        Me.cboKDModel.Enabled = (type = GDeclaration.EAutPrinterType.Evolis)

        Select Case type
            Case GDeclaration.EAutPrinterType.Evolis, _
                GDeclaration.EAutPrinterType.KamposIDCard, _
                GDeclaration.EAutPrinterType.InternalEvolis
                Me.numSerialPort.Enabled = True
            Case Else
                Me.numSerialPort.Enabled = False
        End Select
    End Sub
    Private Sub cboKDModel_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboKDModel.SelectedIndexChanged
        Dim kdModel As EvoKDModel = DirectCast(Me.cboKDModel.SelectedItem, EvoKDModel)
        ' The gate extension value can be edited only for Evo_SK.
        Me.numKDGateExt.Enabled = (kdModel = EvoKDModel.Evo_SK)
    End Sub
    Private Sub cmdGetCatalogs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGetCatalogs.Click
        Me.GetCatalogs()
    End Sub
    ''' <summary>
    ''' A Nothing result from GetCatalogs signals failure; in that case the current list is left as
    ''' it is and only the error is shown.
    ''' </summary>
    Private Sub GetCatalogs()
        Dim catalogs() As Catalog = GDTAConfigurator.GetCatalogs()
        If catalogs Is Nothing Then
            Display("Error GetCatalogs: " + GDTAConfigurator.GetLastError())
            Exit Sub
        End If

        Display("{0} catalogs found.", catalogs.Length)
        lstCatalogs.Items.Clear()
        For Each catalog As Catalog In catalogs
            Dim idx = lstCatalogs.Items.Add(catalog)
            lstCatalogs.SetItemChecked(idx, catalog.SaleEnabled)
        Next
    End Sub
    ''' <summary>
    ''' Collects the Id of every checked catalog. If nothing is checked, an empty array is still
    ''' sent.
    ''' </summary>
    Private Sub cmdUpdateCatalogs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpdateCatalogs.Click
        Dim list As New List(Of String)
        For Each catalog As Catalog In lstCatalogs.CheckedItems
            list.Add(catalog.Id)
        Next

        If Not GDTAConfigurator.SetCatalogsEnabledForSale(list.ToArray()) Then
            Display("SetCatalogsEnabledForSale Error: " + GDTAConfigurator.GetLastError())
        Else
            Display("done")
        End If
    End Sub
End Class
