Imports System.IO
Imports System.Net
Imports System.Text
Imports GBasic

Namespace GAutomat

    ''' <summary>
    ''' Configures a ticket vending machine from its online sale channel. The machine's model is the
    ''' database DTAModel.mdb in GPath (GLOCALPATH\Automat): the sale channel and point of sale it was
    ''' imported from (with the channel's stamp of that import), the point of sale's settings, the device
    ''' configuration and the catalogs with their enabled-for-sale flag.
    ''' The channel answers over HTTP at its BaseURL, in plain text: &lt;BaseURL&gt;config, catalogs, stamp
    ''' (GET) and enabled (POST, one catalog id a line), each with the query shortName, userName,
    ''' password, pointOfSale and workingClient; config gives Key=Value lines, catalogs Id;Name;Enabled lines.
    ''' </summary>
    Public NotInheritable Class GDTAConfigurator

        Public Enum GetCatalogInfosStatusEnum
            success
            connectionFailed
            authenticationFailed
            failed
        End Enum

        Public Enum CheckImportNeededEnum
            ImportNeeded
            ImportNotNeeded
            ConnectionFailed
            AuthenticationFailed
            Failed
        End Enum

        ''' <summary>Progress of Import, ChangeDeviceConfig and CheckImportNeeded, one line each.</summary>
        Public Shared Event ImportEvent(ByVal message As String)

        Private Shared mLastError As String = ""
        Private Shared mLastStatus As HttpStatusCode

        Private Sub New()
        End Sub

        ''' <summary>The folder of the machine's model.</summary>
        Public Shared ReadOnly Property GPath() As String
            Get
                Return GG7.GetPath("GLOCALPATH") & "\Automat"
            End Get
        End Property

        Public Shared Function GetLastError() As String
            Return mLastError
        End Function

        ''' <summary>
        ''' Reads the point of sale's settings and catalogs from the sale channel, then stores them in the
        ''' model (emptied first when resetModel; otherwise the channel's catalogs replace those of the same id)
        ''' with the channel, the deposit choice and the device configuration.
        ''' </summary>
        Public Shared Function Import(ByVal resetModel As Boolean, ByVal dev As DeviceConfig, ByVal cfg As SaleChannelConfig, ByVal deposit As Boolean) As Boolean
            mLastError = ""
            RaiseEvent ImportEvent("Connecting to " & cfg.BaseURL & " as " & cfg.UserName & " of " & cfg.ShortName & ", point of sale " & cfg.PointOfSaleName)
            Dim settings As String = Ask(cfg, "config")
            If settings Is Nothing Then Return False
            Dim catalogs() As Catalog = ReadCatalogs(cfg)
            If catalogs Is Nothing Then Return False
            Dim stamp As String = Ask(cfg, "stamp")
            If stamp Is Nothing Then Return False
            RaiseEvent ImportEvent(String.Format("{0} settings and {1} catalogs read.", Lines(settings).Length, catalogs.Length))

            Dim db As GMDBDAO = Model()
            If db Is Nothing Then Return False
            Try
                ' one transaction of the model: a failed import leaves it as it was (Dispose rolls back what is not committed)
                If Not Checked(db.BeginTransaction()) Then Return False
                If resetModel Then
                    If Not Empty(db) Then Return False
                    RaiseEvent ImportEvent("Model reset.")
                End If
                If Not Run(db, "DELETE FROM SaleChannel") OrElse _
                   Not Run(db, "INSERT INTO SaleChannel (ShortName, UserName, [Password], BaseURL, PointOfSaleName, WorkingClient, EncodeAtReader, ReadSerialNumberOnly, Deposit, Stamp) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9)", _
                           cfg.ShortName, cfg.UserName, cfg.Password, cfg.BaseURL, cfg.PointOfSaleName, cfg.WorkingClient, Flag(cfg.EncodeAtReader), Flag(cfg.ReadSerialNumberOnly), Flag(deposit), stamp.Trim()) OrElse _
                   Not Run(db, "DELETE FROM PointOfSaleConfig") Then Return False
                For Each line As String In Lines(settings)
                    Dim i As Integer = line.IndexOf("="c)
                    If i > 0 AndAlso Not Run(db, "INSERT INTO PointOfSaleConfig (Name, [Value]) VALUES (@p0, @p1)", line.Substring(0, i), line.Substring(i + 1)) Then Return False
                Next
                RaiseEvent ImportEvent("Point of sale " & cfg.PointOfSaleName & " stored" & If(deposit, ", with deposit.", ", without deposit."))
                For Each c As Catalog In catalogs
                    If Not Run(db, "DELETE FROM Catalog WHERE Id = @p0", c.Id) OrElse _
                       Not Run(db, "INSERT INTO Catalog (Id, Name, SaleEnabled) VALUES (@p0, @p1, @p2)", c.Id, c.Name, Flag(c.SaleEnabled)) Then Return False
                    RaiseEvent ImportEvent("Catalog " & c.ToString() & " imported" & If(c.SaleEnabled, " (enabled for sale).", "."))
                Next
                If Not StoreDeviceConfig(db, dev, cfg.ReadSerialNumberOnly) OrElse Not Checked(db.EndTransaction(True)) Then Return False
            Finally
                db.Dispose()
            End Try
            RaiseEvent ImportEvent("Import done.")
            Return True
        End Function

        ''' <summary>The catalogs of the point of sale at the sale channel, with their enabled-for-sale flag.</summary>
        Public Shared Function GetCatalogInfos(ByVal cfg As SaleChannelConfig, ByRef catalogs() As Catalog) As GetCatalogInfosStatusEnum
            mLastError = ""
            catalogs = ReadCatalogs(cfg)
            If catalogs IsNot Nothing Then Return GetCatalogInfosStatusEnum.success
            If mLastStatus = 0 Then Return GetCatalogInfosStatusEnum.connectionFailed
            If mLastStatus = HttpStatusCode.Unauthorized Then Return GetCatalogInfosStatusEnum.authenticationFailed
            Return GetCatalogInfosStatusEnum.failed
        End Function

        ''' <summary>Makes the model fresh and empty.</summary>
        Public Shared Function CreateModel() As Boolean
            mLastError = ""
            Dim db As GMDBDAO = Model()
            If db Is Nothing Then Return False
            Try
                Return Empty(db)
            Finally
                db.Dispose()
            End Try
        End Function

        ''' <summary>Stores the device configuration in the model (in place of the one before).</summary>
        Public Shared Function ChangeDeviceConfig(ByVal dev As DeviceConfig, ByVal readSerialNumberOnly As Boolean) As Boolean
            mLastError = ""
            Dim db As GMDBDAO = Model()
            If db Is Nothing Then Return False
            Try
                Return StoreDeviceConfig(db, dev, readSerialNumberOnly)
            Finally
                db.Dispose()
            End Try
        End Function

        Private Shared Function StoreDeviceConfig(ByVal db As GMDBDAO, ByVal dev As DeviceConfig, ByVal readSerialNumberOnly As Boolean) As Boolean
            If Not Run(db, "DELETE FROM DeviceConfig") OrElse _
               Not Run(db, "INSERT INTO DeviceConfig (PrinterType, SerialPort, RotatePrint, Stack1, Stack2, KDModel, KDGateExt, ReadSerialNumberOnly) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7)", _
                       CInt(dev.PrinterType), dev.SerialPort, Flag(dev.RotatePrint), CInt(dev.Stack1), CInt(dev.Stack2), CInt(dev.KDModel), dev.KDGateExt, Flag(readSerialNumberOnly)) Then Return False
            RaiseEvent ImportEvent(String.Format("Printer {0} on serial port {1}{2}.", dev.PrinterType, dev.SerialPort, If(dev.RotatePrint, ", printing rotated", "")))
            RaiseEvent ImportEvent(String.Format("Stacks: {0}, {1}; key dispenser {2}, gate extension {3}.", dev.Stack1, dev.Stack2, dev.KDModel, dev.KDGateExt))
            RaiseEvent ImportEvent("Device configuration stored" & If(readSerialNumberOnly, " (read serial number only).", "."))
            Return True
        End Function

        ''' <summary>Whether the sale channel's configuration of the imported point of sale changed since the import.</summary>
        Public Shared Function CheckImportNeeded() As CheckImportNeededEnum
            mLastError = ""
            Dim cfg As SaleChannelConfig = Nothing
            Dim stamp As String = ""
            If Not ImportedChannel(cfg, stamp) Then Return CheckImportNeededEnum.Failed
            If cfg Is Nothing Then
                RaiseEvent ImportEvent("Nothing imported yet.")
                Return CheckImportNeededEnum.ImportNeeded
            End If
            RaiseEvent ImportEvent("Asking " & cfg.BaseURL & " for point of sale " & cfg.PointOfSaleName)
            Dim now As String = Ask(cfg, "stamp")
            If now IsNot Nothing Then Return If(now.Trim() = stamp, CheckImportNeededEnum.ImportNotNeeded, CheckImportNeededEnum.ImportNeeded)
            If mLastStatus = 0 Then Return CheckImportNeededEnum.ConnectionFailed
            If mLastStatus = HttpStatusCode.Unauthorized Then Return CheckImportNeededEnum.AuthenticationFailed
            Return CheckImportNeededEnum.Failed
        End Function

        ''' <summary>The model's catalogs by id; Nothing when the model cannot be read.</summary>
        Public Shared Function GetCatalogs() As Catalog()
            mLastError = ""
            Dim db As GMDBDAO = Model()
            If db Is Nothing Then Return Nothing
            Try
                Dim rows As DataTable = db.Query("SELECT Id, Name, SaleEnabled FROM Catalog ORDER BY Id")
                If rows Is Nothing Then
                    mLastError = GBGlobal.GB.Error.message.Message
                    Return Nothing
                End If
                Dim list As New List(Of Catalog)
                For Each row As DataRow In rows.Rows
                    list.Add(New Catalog(CStr(row("Id")), CStr(row("Name")), CInt(row("SaleEnabled")) <> 0))
                Next
                Return list.ToArray()
            Finally
                db.Dispose()
            End Try
        End Function

        ''' <summary>Enables for sale exactly the catalogs given, at the sale channel of the import and in the model.</summary>
        Public Shared Function SetCatalogsEnabledForSale(ByVal ids() As String) As Boolean
            mLastError = ""
            Dim cfg As SaleChannelConfig = Nothing
            If Not ImportedChannel(cfg, "") Then Return False
            If cfg Is Nothing Then
                mLastError = "Nothing imported yet: import from the sale channel first."
                Return False
            End If
            If Ask(cfg, "enabled", String.Join(vbLf, ids)) Is Nothing Then Return False
            Dim db As GMDBDAO = Model()
            If db Is Nothing Then Return False
            Try
                If Not Run(db, "UPDATE Catalog SET SaleEnabled = 0") Then Return False
                For Each id As String In ids
                    If Not Run(db, "UPDATE Catalog SET SaleEnabled = 1 WHERE Id = @p0", id) Then Return False
                Next
            Finally
                db.Dispose()
            End Try
            Return True
        End Function

        ' ---- the model

        Private Shared Function Model() As GMDBDAO
            Dim file As String = GPath & "\DTAModel.mdb"
            Dim db As New GMDBDAO
            If IO.File.Exists(SqlStandIn.SqliteDb.NativePath(file)) AndAlso db.Init(file) Then Return db
            mLastError = "The model " & file & " cannot be opened."
            Return Nothing
        End Function

        Private Shared Function Run(ByVal db As GMDBDAO, ByVal sql As String, ByVal ParamArray values As Object()) As Boolean
            If db.Execute(sql, values) Then Return True
            mLastError = GBGlobal.GB.Error.message.Message
            Return False
        End Function

        ''' <summary>ok; when not, the last error is the framework's.</summary>
        Private Shared Function Checked(ByVal ok As Boolean) As Boolean
            If Not ok Then mLastError = GBGlobal.GB.Error.message.Message
            Return ok
        End Function

        Private Shared Function Empty(ByVal db As GMDBDAO) As Boolean
            For Each table As String In {"SaleChannel", "PointOfSaleConfig", "DeviceConfig", "Catalog"}
                If Not Run(db, "DELETE FROM " & table) Then Return False
            Next
            Return True
        End Function

        ''' <summary>The channel of the last import and its stamp (cfg Nothing when none); False when the model cannot be read.</summary>
        Private Shared Function ImportedChannel(ByRef cfg As SaleChannelConfig, ByRef stamp As String) As Boolean
            Dim db As GMDBDAO = Model()
            If db Is Nothing Then Return False
            Try
                Dim rows As DataTable = db.Query("SELECT * FROM SaleChannel")
                If rows Is Nothing Then
                    mLastError = GBGlobal.GB.Error.message.Message
                    Return False
                End If
                If rows.Rows.Count = 0 Then Return True
                Dim r As DataRow = rows.Rows(0)
                cfg = New SaleChannelConfig(CStr(r("ShortName")), CStr(r("UserName")), CStr(r("Password")), CStr(r("BaseURL")), CInt(r("EncodeAtReader")) <> 0, _
                                            CStr(r("PointOfSaleName")), CStr(r("WorkingClient")), CInt(r("ReadSerialNumberOnly")) <> 0)
                stamp = CStr(r("Stamp"))
                Return True
            Finally
                db.Dispose()
            End Try
        End Function

        Private Shared Function Flag(ByVal value As Boolean) As Integer
            Return If(value, 1, 0)
        End Function

        ' ---- the sale channel

        ''' <summary>The point of sale's catalogs at the channel; Nothing when it fails.</summary>
        Private Shared Function ReadCatalogs(ByVal cfg As SaleChannelConfig) As Catalog()
            Dim text As String = Ask(cfg, "catalogs")
            If text Is Nothing Then Return Nothing
            Dim list As New List(Of Catalog)
            For Each line As String In Lines(text)
                Dim f() As String = line.Split(";"c)
                If f.Length >= 3 Then list.Add(New Catalog(f(0), f(1), f(2) = "1"))
            Next
            Return list.ToArray()
        End Function

        ''' <summary>
        ''' Asks the channel (GET, or POST of body); its answer, or Nothing with the last error and status
        ''' (0 when the server did not answer).
        ''' </summary>
        Private Shared Function Ask(ByVal cfg As SaleChannelConfig, ByVal what As String, Optional ByVal body As String = Nothing) As String
            Dim url As String = cfg.BaseURL & If(cfg.BaseURL.EndsWith("/"), "", "/") & what & _
                "?shortName=" & Uri.EscapeDataString(cfg.ShortName) & "&userName=" & Uri.EscapeDataString(cfg.UserName) & _
                "&password=" & Uri.EscapeDataString(cfg.Password) & "&pointOfSale=" & Uri.EscapeDataString(cfg.PointOfSaleName) & _
                "&workingClient=" & Uri.EscapeDataString(cfg.WorkingClient)
            mLastStatus = 0
            Try
                Using client As New WebClient
                    client.Encoding = Encoding.UTF8
                    If body Is Nothing Then Return client.DownloadString(url)
                    Return client.UploadString(url, "POST", body)
                End Using
            Catch ex As WebException
                Dim answer As HttpWebResponse = TryCast(ex.Response, HttpWebResponse)
                If answer Is Nothing Then
                    mLastError = "The sale channel at " & cfg.BaseURL & " does not answer: " & ex.Message
                Else
                    mLastStatus = answer.StatusCode
                    Using reader As New StreamReader(answer.GetResponseStream(), Encoding.UTF8)
                        mLastError = "The sale channel refuses " & what & ": " & reader.ReadToEnd().Trim()
                    End Using
                End If
            Catch ex As Exception
                mLastError = "The sale channel at " & cfg.BaseURL & " cannot be asked: " & ex.Message
            End Try
            Return Nothing
        End Function

        Private Shared Function Lines(ByVal text As String) As String()
            Return text.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        End Function

    End Class

End Namespace
