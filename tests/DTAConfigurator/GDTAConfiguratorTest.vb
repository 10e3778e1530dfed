Imports System.IO
Imports GAutomat

''' <summary>
''' As part of the Installation collection, these tests run serially with the BrilaRix ones that
''' share the installation.
''' </summary>
<Collection("Installation")>
Public Class GDTAConfiguratorTest

    ''' <summary>
    ''' These device settings are passed to every import; after an import, DeviceConfig's
    ''' PrinterType column holds Evolis.
    ''' </summary>
    Private Shared ReadOnly Evolis As New DeviceConfig(GDeclaration.EAutPrinterType.Evolis, 1, True, MediaType.Banknotes, MediaType.Coins, EvoKDModel.Evo_NT_SP, 1)

    Private Shared Function Ids(ByVal catalogs() As Catalog, Optional ByVal enabledOnly As Boolean = False) As String()
        ' With enabledOnly False every id is kept, and with True only the SaleEnabled ones, in the
        ' catalogs' own order.
        Return catalogs.Where(Function(c) c.SaleEnabled OrElse Not enabledOnly).Select(Function(c) c.Id).ToArray()
    End Function

    Private Shared Function ModelRows(ByVal sql As String) As DataTable
        ' The model database is opened with the Jet dialect, queried once and closed; the
        ' DataTable is returned after the Using closes it.
        Using db = SqlStandIn.SqliteDb.Open(SqlStandIn.SqliteDb.NativePath(GDTAConfigurator.GPath & "\DTAModel.mdb"), SqlStandIn.Dialect.Jet)
            Return db.Query(sql)
        End Using
    End Function

    <Fact>
    Public Sub ImportStoresTheChannelsCatalogsAndTheDevices()
        Using channel As New Channel
            Dim log As New List(Of String)
            ' The handler is removed in Finally, so later imports don't keep adding to this test's
            ' log.
            Dim handler As GDTAConfigurator.ImportEventEventHandler = Sub(m) log.Add(m)
            AddHandler GDTAConfigurator.ImportEvent, handler
            Try
                Assert.True(GDTAConfigurator.Import(True, Evolis, channel.Config(), True), GDTAConfigurator.GetLastError())
            Finally
                RemoveHandler GDTAConfigurator.ImportEvent, handler
            End Try
            Assert.Contains("Catalog C200 - Season passes imported.", log)
            ' "Import done." must be the last message raised, after the per-catalog messages.
            Assert.Equal("Import done.", log.Last())
            Dim catalogs() As Catalog = GDTAConfigurator.GetCatalogs()
            Assert.Equal({"C100", "C200", "C300"}, Ids(catalogs))
            ' The channel gives three catalogs, of which only C100 is enabled for sale.
            Assert.Equal({"C100"}, Ids(catalogs, True))
            ' The import also writes the channel's currency, the SaleChannel Deposit and the
            ' device settings into the model.
            Assert.Equal("EUR", ModelRows("SELECT [Value] FROM PointOfSaleConfig WHERE Name = 'Currency'").Rows(0)(0))
            Assert.Equal(1L, ModelRows("SELECT Deposit FROM SaleChannel").Rows(0)(0))
            Assert.Equal(CLng(GDeclaration.EAutPrinterType.Evolis), ModelRows("SELECT PrinterType FROM DeviceConfig").Rows(0)(0))
        End Using
    End Sub

    <Fact>
    Public Sub ImportWithAWrongPasswordFailsWithTheChannelsMessage()
        Using channel As New Channel
            Assert.False(GDTAConfigurator.Import(False, Evolis, channel.Config("wrong"), False))
            ' The error text is the channel's own message for rejected credentials.
            Assert.Contains("Wrong short name, user name or password.", GDTAConfigurator.GetLastError())
        End Using
    End Sub

    <Fact>
    Public Sub GetCatalogInfosGivesTheChannelsCatalogsOrWhyNot()
        Dim catalogs() As Catalog = Nothing
        ' The channel is declared outside Using, so its Config and BaseURL stay usable once
        ' Dispose has stopped the server.
        Dim channel As New Channel
        Using channel
            Assert.Equal(GDTAConfigurator.GetCatalogInfosStatusEnum.success, GDTAConfigurator.GetCatalogInfos(channel.Config(), catalogs))
            Assert.Equal({"C100", "C200", "C300"}, Ids(catalogs))
            Assert.Equal({"C100"}, Ids(catalogs, True))
        End Using
        ' the server stopped
        Assert.Equal(GDTAConfigurator.GetCatalogInfosStatusEnum.connectionFailed, GDTAConfigurator.GetCatalogInfos(channel.Config(), catalogs))
        ' Once the server is stopped, the error names the base URL that did not answer.
        Assert.StartsWith("The sale channel at " & channel.BaseURL & " does not answer", GDTAConfigurator.GetLastError())
    End Sub

    <Fact>
    Public Sub CreateModelEmptiesTheModel()
        Using channel As New Channel
            Assert.True(GDTAConfigurator.Import(False, Evolis, channel.Config(), False), GDTAConfigurator.GetLastError())
        End Using
        ' CreateModel leaves no catalogs and no device rows, so CheckImportNeeded asks for an
        ' import again.
        Assert.True(GDTAConfigurator.CreateModel(), GDTAConfigurator.GetLastError())
        Assert.Empty(GDTAConfigurator.GetCatalogs())
        Assert.Equal(0, ModelRows("SELECT * FROM DeviceConfig").Rows.Count)
        Assert.Equal(GDTAConfigurator.CheckImportNeededEnum.ImportNeeded, GDTAConfigurator.CheckImportNeeded())
    End Sub

    <Fact>
    Public Sub ChangeDeviceConfigStoresTheDevices()
        Dim kampos As New DeviceConfig(GDeclaration.EAutPrinterType.KamposIDCard, 3, False, MediaType.Coins, MediaType.Coins, EvoKDModel.Evo_SK, 2)
        Assert.True(GDTAConfigurator.ChangeDeviceConfig(kampos, True), GDTAConfigurator.GetLastError())
        ' Single also checks that exactly one device row is left after the change.
        Dim row As DataRow = ModelRows("SELECT * FROM DeviceConfig").Rows.Cast(Of DataRow).Single()
        Assert.Equal({CLng(GDeclaration.EAutPrinterType.KamposIDCard), 3L, 0L, 1L, 1L, 1L, 2L, 1L}, row.ItemArray.Select(Function(v) CLng(v)))
    End Sub

    <Fact>
    Public Sub CheckImportNeededAfterAChangeAtTheChannel()
        Using channel As New Channel
            Try
                Assert.True(GDTAConfigurator.Import(True, Evolis, channel.Config(), False), GDTAConfigurator.GetLastError())
                Assert.Equal(GDTAConfigurator.CheckImportNeededEnum.ImportNotNeeded, GDTAConfigurator.CheckImportNeeded())
                ' A catalog added in the channel's folder makes the model out of date; Rebuild in
                ' Finally restores the installation's files.
                File.AppendAllText(Path.Combine(channel.Folder, "SKI", "DTA1", "catalogs.txt"), "C400;Evening tickets" & vbLf)
                Assert.Equal(GDTAConfigurator.CheckImportNeededEnum.ImportNeeded, GDTAConfigurator.CheckImportNeeded())
            Finally
                Installation.Rebuild()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub AFailedImportLeavesTheModelAsItWas()
        Using channel As New Channel
            Try
                Assert.True(GDTAConfigurator.Import(True, Evolis, channel.Config(), False), GDTAConfigurator.GetLastError())
                ' The snapshot joins every row of the four model tables into one string, so any
                ' change in them shows up as a difference.
                Dim model As Func(Of String) = Function() String.Join("|", {"SaleChannel", "PointOfSaleConfig", "DeviceConfig", "Catalog"}.SelectMany(Function(t) ModelRows("SELECT * FROM " & t).Rows.Cast(Of DataRow).Select(Function(r) String.Join(";", r.ItemArray))))
                Dim before As String = model()
                File.AppendAllText(Path.Combine(channel.Folder, "SKI", "DTA1", "catalogs.txt"), "C400;Evening tickets" & vbLf)
                ' A second Currency line makes the import fail on PointOfSaleConfig's unique Name,
                ' after the new catalog was also read.
                File.AppendAllText(Path.Combine(channel.Folder, "SKI", "DTA1", "config.txt"), "Currency=CHF" & vbLf)
                Assert.False(GDTAConfigurator.Import(True, Evolis, channel.Config(), False))
                Assert.Contains("UNIQUE constraint failed: PointOfSaleConfig.Name", GDTAConfigurator.GetLastError())
                ' Neither C400 nor any other row reached the model, so the failed import kept it
                ' whole.
                Assert.Equal(before, model())
                ' The change at the channel is still pending, so an import is still needed.
                Assert.Equal(GDTAConfigurator.CheckImportNeededEnum.ImportNeeded, GDTAConfigurator.CheckImportNeeded())
            Finally
                Installation.Rebuild()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub SetCatalogsEnabledForSaleAtTheChannelAndInTheModel()
        Using channel As New Channel
            Try
                Assert.True(GDTAConfigurator.Import(True, Evolis, channel.Config(), False), GDTAConfigurator.GetLastError())
                Assert.True(GDTAConfigurator.SetCatalogsEnabledForSale({"C200", "C300"}), GDTAConfigurator.GetLastError())
                ' C100 is no longer enabled; the model and the channel's own answer agree on C200
                ' and C300.
                Assert.Equal({"C200", "C300"}, Ids(GDTAConfigurator.GetCatalogs(), True))
                Dim catalogs() As Catalog = Nothing
                Assert.Equal(GDTAConfigurator.GetCatalogInfosStatusEnum.success, GDTAConfigurator.GetCatalogInfos(channel.Config(), catalogs))
                Assert.Equal({"C200", "C300"}, Ids(catalogs, True))
            Finally
                Installation.Rebuild()
            End Try
        End Using
    End Sub

End Class
