' Loads, holds and saves the device setup behind GDevice.ini. Init resolves the ini (a per-season
' copy when a season is active), reads the version, opens the message database and the device
' database, then builds printers, supports, readers, camera, payment terminal, display, invoicing
' printer, cash drawer and fiscal device from Config. Save writes all of that back as a fresh ini
' file. Most other methods pass straight through to the shared MDB, MMessage, MRequest, MPhoto and
' MDisplay objects. Shared helpers build and parse chip serial numbers and map field styles to
' font styles.
Option Strict Off
Option Explicit On

Imports GBasic

Public Class GGDevice

    ''' <summary>
    ''' Shared, so every instance and the shared TraceWithRequest write to the same print-engine
    ''' trace source.
    ''' </summary>
    Public Shared TracePrintEngine As New GBasicCS.GTrace(GBasicCS.TraceSourceEnum.printengine)

    ''' <summary>
    ''' Copied from the global error object by Init and Save; Save reports a failure to open the ini
    ''' through it.
    ''' </summary>
    Public [Error] As GError

    ''' <summary>
    ''' Read from [Database] Message in Init (default Message\GMGDevice.mdb), resolved against
    ''' G7Path to open MMessage, and written back by Save.
    ''' </summary>
    Public PathMessage As String
    ''' <summary>
    ''' Read from [Database] GDevice in Init (default "GDevice"). ConnectDB hands it to MDB.Init, so
    ''' it must be set before connecting. Save writes it back.
    ''' </summary>
    Public DSN As String

    Public Const PathPrint = "PRINT"
    ''' <summary>
    ''' Resolved against the local path by CountRequestWait. Init creates the same folder as
    ''' "Print\Wait"; the two spellings differ only in case.
    ''' </summary>
    Public Const PathWait = "PRINT\WAIT"
    Public Const PathInProcess = "PRINT\INPROCESS"
    Public Const PathPhoto = "PRINT\PHOTO"

    ''' <summary>
    ''' Filled from [Geski] Version in Init, which fails when the key cannot be read. Save writes it
    ''' back unchanged.
    ''' </summary>
    Private GVersion As String

    Public Config As GConfig

    ''' <summary>
    ''' Invoicing printer name. FindIWinPrinterInConfig sets it only when the configured name
    ''' matches an installed printer. AddNewIWinPrinter sets it without that check. Save writes it
    ''' under [WinPrinters].
    ''' </summary>
    Private mvarIWinPrinterName As String
    ''' <summary>
    ''' Cached by TouchScreenIsUsed and AddNewTouchScreen. Save writes it with CStr, which gives
    ''' "True" or "False".
    ''' </summary>
    Private mvarTouchScreen As Boolean
    Private PrinterCode As Short
    Private DistantePrinterCode As Short
    Private NumberofDistantPrinter As Short
    Private ReaderCode As Short

    ''' <summary>
    ''' Created and configured near the end of Init. Save appends its SaveConfig text, so it must
    ''' exist before Save runs.
    ''' </summary>
    Public FiscalDevice As GFiscalDevice

    Public ReadOnly Property BaseType() As GBasic.GDeclaration.EDBDriverType
        Get
            ' Without a database object, such as after DisconnectDB, the property returns 0
            ' instead of a driver type.
            If Not MDB Is Nothing Then _
                Return MDB.BaseType
            Return 0
        End Get
    End Property

    Public Function GetDisplayTypeLabel(ByVal displayType As GDeclaration.EDisplayType) As String
        Return MMessage.FindMessage(mGDeviceMessageType.EGDeviceMessageTypeDisplayType, displayType)
    End Function

    'Requests
    Public Function GetRequest(ByRef File As String, ByRef Request As GRequest) As Boolean
        GetRequest = MRequest.FindRequest(File, Request)
    End Function

    Public Function GetStatus(ByVal StatCode As GDeclaration.ERequestStatus) As String
        GetStatus = GRequest.GetStatus(StatCode)
    End Function

    Public Function GetRequestType(ByVal RequestType As GDeclaration.ERequestType) As String
        ' Negative codes are replaced by ERTNone before the Short conversion, so the lookup always
        ' gets a known request type.
        If RequestType < 0 Then RequestType = GDeclaration.ERequestType.ERTNone
        GetRequestType = MMessage.FindMessage(mGDeviceMessageType.EGDeviceMessageTypeRequestType, CShort(RequestType))
    End Function

    Private Enum mError
        EFindReader = 1
    End Enum

    ''' <summary>
    ''' Disconnects first so a repeated call does not keep the previous connection. It then builds a
    ''' new GMDB and returns whether Init succeeded with the current DSN.
    ''' </summary>
    Public Function ConnectDB() As Boolean

        DisconnectDB()
        MDB = New GMDB
        ConnectDB = MDB.Init(DSN)

    End Function

    Public Sub DisconnectDB()

        ' Disposes and clears the object, so BaseType falls back to 0 until ConnectDB runs again.
        If Not MDB Is Nothing Then
            MDB.Dispose()
            MDB = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Only creates Config, MDB and MMessage; none of them is initialised until Init runs. The MDB
    ''' made here is replaced when Init calls ConnectDB.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()

        Config = New GConfig
        MDB = New GMDB
        MMessage = New GMMessage

    End Sub
    Public Sub New()

        Class_Initialize_Renamed()

    End Sub

    ''' <summary>
    ''' All ByRef arguments go straight through, so MRequest can fill the codes and the Request
    ''' object for the caller.
    ''' </summary>
    Public Function FindRequestInProcess(ByRef CashDeskCode As GBasic.GBString, ByRef NumRequest As GBasic.GBString, ByRef LocalPrinterCode As Short, ByRef DistantPrinterCode As Short, ByRef Request As GRequest) As Boolean

        FindRequestInProcess = MRequest.FindRequestInProcess(CashDeskCode, NumRequest, LocalPrinterCode, DistantPrinterCode, Request)

    End Function
    Public Function FindRequestInWait(ByRef CashDeskCode As GBasic.GBString, ByRef NumRequest As GBasic.GBString, ByRef LocalPrinterCode As Short, ByRef DistantPrinterCode As Short, ByRef Request As GRequest) As Boolean

        FindRequestInWait = MRequest.FindRequestInWait(CashDeskCode, NumRequest, LocalPrinterCode, DistantPrinterCode, Request)

    End Function


    Public Function FindRequest(ByRef Path As String, ByRef Request As GRequest) As Boolean

        FindRequest = MRequest.FindRequest(Path, Request)
    End Function

    Public Function FindRequestWait(ByVal Request As GRequest) As Boolean

        FindRequestWait = MRequest.FindRequestWait(Request)

    End Function

    ''' <summary>
    ''' Counts files under the local path plus PRINT\WAIT that match the pattern; the default "*.*"
    ''' counts every file.
    ''' </summary>
    Public Function CountRequestWait(Optional ByRef pattern As String = "*.*") As Integer

        Dim Dir As New GDirectory

        Dir.Root = GBasicGBGlobal_definst.GB.ConcatDirectoryFile(GBasicGBGlobal_definst.GB.GLocalPath, PathWait)
        CountRequestWait = Dir.NumberOfFiles(pattern)

    End Function

    ''' <summary>
    ''' Same as CountRequestWait, for the PRINT\INPROCESS folder.
    ''' </summary>
    Public Function CountRequestInProcess(Optional ByRef pattern As String = "*.*") As Integer

        Dim Dir As New GDirectory

        Dir.Root = GBasicGBGlobal_definst.GB.ConcatDirectoryFile(GBasicGBGlobal_definst.GB.GLocalPath, PathInProcess)
        CountRequestInProcess = Dir.NumberOfFiles(pattern)

    End Function

    ''' <summary>
    ''' Guarded by InitOk, so after one success any later call returns True without reloading
    ''' anything. Every early Exit Function leaves the result at its default of False and leaves
    ''' InitOk unset, so a later call retries from the start. Config must be initialised before the
    ''' version, message path and DSN are read, and those must be read before the message and device
    ''' databases are opened.
    ''' </summary>
    Public Function Init() As Boolean

        Dim IniFile As String
        If Not InitOk Then
            With GBasicGBGlobal_definst.GB
                ' A failed global initialisation ends Init with False before any file or database
                ' is touched.
                If Not (.Init()) Then Exit Function
                [Error] = GBasicGBGlobal_definst.GB.Error
                'Determine if Local Ini Exist
                If GBasicGBGlobal_definst.GB.ActiveSeasonCode <> "" Then
                    Dim Dir As New GDirectory
                    Dim File As New GBasicFile
                    Dim GenericFile As New GBasicFile

                    'Check Dir for the active season exist
                    Dir.Root = GBasicGBGlobal_definst.GB.ConcatDirectoryFile(GBasicGBGlobal_definst.GB.GLocalPath, "LocalIni")
                    Dir.Root = GBasicGBGlobal_definst.GB.ConcatDirectoryFile(Dir.Root, GBasicGBGlobal_definst.GB.ActiveSeasonCode)
                    If Not Dir.IsAccessible() Then
                        Dir.Create()
                    End If
                    'Check File for the active season exist
                    File.Path = GBasicGBGlobal_definst.GB.ConcatDirectoryFile(Dir.Root, "GDevice.ini")
                    If Not File.IsAccessible() Then
                        'Take the generic one and copy it
                        GenericFile.Path = GBasicGBGlobal_definst.GB.ConcatDirectoryFile(GBasicGBGlobal_definst.GB.GLocalPath, "LocalIni\GDevice.Ini")
                        ' Copied only when the season file is not accessible, so an existing
                        ' season file is never overwritten.
                        GenericFile.Copy(File.Path)
                    End If
                    'File
                    IniFile = File.Path
                Else
                    'File
                    IniFile = GBasicGBGlobal_definst.GB.ConcatDirectoryFile(GBasicGBGlobal_definst.GB.GLocalPath, "LocalIni\GDevice.ini")
                End If
                'Ini
                Config.Init(IniFile)
                'Version
                If Not Config.ReadString("Geski", "Version", "", GVersion) Then
                    ' A missing Version key is reported as an unreadable GDevice.ini and stops
                    ' Init.
                    GBasicGBGlobal_definst.GB.ErrorInitMessage(GGBasic.MessageForInit(GGBasic.EInitMessages.EInitCannotReadFile) & " GDevice.ini", Me.GetType().Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
                    Exit Function
                End If

                'Message
                Config.ReadString("Database", "Message", "Message\GMGDevice.mdb", PathMessage)
                ' The message database path is resolved against G7Path, not the local path that
                ' the ini uses.
                If Not MMessage.Init(GBasicGBGlobal_definst.GB.ConcatDirectoryFile(GBasicGBGlobal_definst.GB.G7Path, PathMessage)) Then
                    GBasicGBGlobal_definst.GB.ErrorInitMessage(GGBasic.MessageForInit(GGBasic.EInitMessages.EInitCannotInitMessage) & " GDevice", Me.GetType().Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
                    Exit Function
                End If

                'Database
                Config.ReadString("Database", "GDevice", "GDevice", DSN)
                ' A connection failure is reported as an unreadable GDevice.mdb and stops Init.
                If Not ConnectDB() Then
                    GBasicGBGlobal_definst.GB.ErrorInitMessage(GGBasic.MessageForInit(GGBasic.EInitMessages.EInitCannotReadFile) & " GDevice.mdb", Me.GetType().Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
                    Exit Function
                End If
                'Printer
                Call GPrinterType.Init()

                'Reader
                Call GReaderType.Init()

                'Dir
                Try
                    ' CreateDirectory does nothing for a folder that already exists, so this block
                    ' is safe to repeat. Print\Out has no matching path constant in this class.
                    IO.Directory.CreateDirectory(IO.Path.Combine(GBasicGBGlobal_definst.GB.GLocalPath, "Print\InProcess"))
                    IO.Directory.CreateDirectory(IO.Path.Combine(GBasicGBGlobal_definst.GB.GLocalPath, "Print\Out"))
                    IO.Directory.CreateDirectory(IO.Path.Combine(GBasicGBGlobal_definst.GB.GLocalPath, "Print\Wait"))
                    IO.Directory.CreateDirectory(IO.Path.Combine(GBasicGBGlobal_definst.GB.GLocalPath, "Print\Photo"))
                Catch ex As Exception
                    GBasicGBGlobal_definst.GB.ErrorInitMessage("CreateDirectory Error: " & ex.ToString, Me.GetType().Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
                    ' This is the only failure path that sets Init to False explicitly; the others
                    ' rely on the default value.
                    Init = False
                    Exit Function
                End Try

                'Printers
                GPrinter.LoadPrinters(Config)
                GDSupport.LoadSupports(Config, GDeclaration.SupportTypeEnum.Print)
                GDSupport.LoadSupports(Config, GDeclaration.SupportTypeEnum.Cancel)

                'Readers
                GReader.LoadAllReaders(Config)
                GDSupportView.LoadViewSupports(Config)

                'Camera
                Call MPhoto.LoadCameraConfig()

                'Payment Terminal
                Call GPT.LoadPT()

                'Display
                Call MDisplay.FindDisplayInConfig()

                'Pos Invoicing printer
                FindIWinPrinterInConfig()

                'Cash drawer
                GCashDrawer.LoadCashDrawer()

                'Fiscal
                FiscalDevice = New GFiscalDevice
                FiscalDevice.LoadConfig(Config)

                ' Set only after every step has passed, so a partial load is retried on the next
                ' call.
                InitOk = True

            End With
        End If

        Init = True

    End Function

    ''' <summary>
    ''' Clears the four collections that Init loaded. InitOk is not cleared, so calling Init
    ''' afterwards does not rebuild them.
    ''' </summary>
    Public Sub ResetPrintersAndReaders()

        GDSupport.Reset()
        GDSupportView.Reset()
        GReader.Reset()
        GPrinter.Reset()

    End Sub

    ''' <summary>
    ''' Rebuilds the whole ini from memory and overwrites the file, so any key not written here is
    ''' lost. Sections appear in a fixed order: Geski, Database, Device, printers, print and cancel
    ''' supports, readers, view supports, camera, payment terminal, display, WinPrinters, touch
    ''' screen, then cash drawer and fiscal text. Only a failure to open the file returns False;
    ''' later exceptions are not caught here.
    ''' </summary>
    Public Function Save() As Boolean

        Dim CameraConfig As GCamera
        Dim Camera As Boolean
        Dim Col As New Collection
        Dim Companies As System.Collections.Specialized.StringCollection
        Dim DisplayConfig As GDisplay
        Dim NumberOfCompanies As Integer
        Dim PathDirectory As String

        Dim PTDevice As GPT

        Save = True

        [Error] = GBasicGBGlobal_definst.GB.Error

        ' Targets the same LocalIni\<season> folder that Init reads from. The lowercase "Localini"
        ' spelling only differs in case.
        PathDirectory = GBasicGBGlobal_definst.GB.ConcatDirectoryFile(GBasicGBGlobal_definst.GB.GLocalPath, "Localini\" + GBasicGBGlobal_definst.GB.ActiveSeasonCode)
        PathDirectory = GBasicGBGlobal_definst.GB.ConcatDirectoryFile(PathDirectory, "GDevice.ini")

        Dim File As System.IO.StreamWriter

        Try
            ' Append False truncates the existing file. Encoding.Unicode writes UTF-16 with a byte
            ' order mark.
            File = New System.IO.StreamWriter(PathDirectory, False, System.Text.Encoding.Unicode)
        Catch ex As Exception
            [Error].InitWithString(ex.Message, , "GGDevice", "Save", "GDevice.ini")
            Return False
        End Try

        'company
        Companies = GDSupport.GetCompanies()
        For Each supportview As GDSupportView In GDSupportView.GetAll
            If Not Companies.Contains(supportview.CompanyCode) Then _
                Companies.Add(supportview.CompanyCode)
        Next

        'Geski
        Dim TextLine = "[Geski]" & vbCrLf
        TextLine = TextLine & "Version=" & GVersion & vbCrLf
        ' Each block already ends in vbCrLf, so WriteLine leaves a blank line between sections.
        File.WriteLine(TextLine)

        'Database
        TextLine = "[Database]" & vbCrLf
        TextLine = TextLine & "GDevice=" & DSN & vbCrLf
        ' DriverType is always written with an empty value.
        TextLine = TextLine & "DriverType=" & vbCrLf
        TextLine = TextLine & "Message=" & PathMessage & vbCrLf
        File.WriteLine(TextLine)
        'Device
        TextLine = "[Device]" & vbCrLf
        ' Counts the merged company list, which matches the number of Company sections
        ' SaveSupports writes.
        NumberOfCompanies = Companies.Count
        TextLine = TextLine & "NumberOfCompany=" & NumberOfCompanies & vbCrLf
        TextLine = TextLine & "NumberOfPrinter=" & GPrinter.GetAllPrinters.Length.ToString() & vbCrLf
        TextLine = TextLine & "NumberOfReader=" & GReader.GetAllReaders.Length.ToString() & vbCrLf
        File.WriteLine(TextLine)

        '[Printer]
        For Each Printer As GPrinter In GPrinter.GetAllPrinters()
            ' The section is named after the local code; local printer 2 becomes [Printer2].
            TextLine = "[Printer" & Printer.LocalPrinterCode & "]" & vbCrLf
            TextLine = TextLine & "Type=" & Printer.PrinterTypeCode & vbCrLf
            ' A printer whose Connection differs from the local path is treated as distant and
            ' keeps only Connection, the distant printer code and Name. Local printers keep Name,
            ' Param, dx, dy and cut instead.
            If Printer.Connection <> GBasicGBGlobal_definst.GB.GLocalPath Then
                TextLine = TextLine & "Connection=" & Printer.Connection & vbCrLf
                TextLine = TextLine & "Printer=" & Printer.DistantPrinterCode & vbCrLf
                TextLine = TextLine & "Name=" & Printer.PrinterName & vbCrLf
            Else
                'Printer Name
                TextLine = TextLine & "Name=" & Printer.PrinterName & vbCrLf
                TextLine = TextLine & "Param=" & Printer.Param & vbCrLf
                TextLine = TextLine & "dx=" & Printer.dx & vbCrLf
                TextLine = TextLine & "dy=" & Printer.dy & vbCrLf
                TextLine = TextLine & "cut=" & Printer.cut
            End If
            File.WriteLine(TextLine)
            ' Writes one PaperSource_ line for each source of the printer type that has papers on
            ' this printer. The value lists company-paper pairs separated by commas; papers for
            ' company 1 paper 3 and company 2 paper 5 give "1-3,2-5". Sources with no papers write
            ' no line.
            For Each source As PrinterSource In Printer.PrinterType.PrinterSources
                TextLine = ""
                ' Papers is indexed from 1 to Count.
                For i As Integer = 1 To Printer.Papers.Count
                    If Printer.Papers(i).PaperSourceCode = source.Value Then
                        If TextLine = "" Then
                            TextLine = "PaperSource_" & source.ToSQL() & "="
                        Else
                            TextLine &= ","
                        End If
                        TextLine = TextLine & Printer.Papers(i).CompanyCode.Value & "-" & Printer.Papers(i).PaperCode.Value
                    End If
                Next
                If TextLine <> "" Then
                    File.WriteLine(TextLine)
                    TextLine = ""
                End If
            Next
            TextLine = vbCrLf
            File.WriteLine(TextLine)
        Next

        'PrintSupport
        SaveSupports(Companies, File, GDeclaration.SupportTypeEnum.Print)

        'CancelSupport
        SaveSupports(Companies, File, GDeclaration.SupportTypeEnum.Cancel)

        '[Reader]
        For Each Reader As GReader In GReader.GetAllReaders
            ' Sections are named after the reader code, for example [Reader1].
            TextLine = "[Reader" & Reader.ReaderCode & "]" & vbCrLf
            TextLine = TextLine & "Type=" & Reader.ReaderType.Code & vbCrLf
            TextLine = TextLine & "Name=" & Reader.ReaderName & vbCrLf
            TextLine = TextLine & "Param=" & Reader.Param & vbCrLf
            TextLine = TextLine & "TimeOut=" & Reader.TimeOut & vbCrLf
            If Reader.Swalling Then
                TextLine = TextLine & "Swalling=1" & vbCrLf
            Else
                TextLine = TextLine & "Swalling=0"
            End If
            File.WriteLine(TextLine)
            TextLine = vbCrLf
            File.WriteLine(TextLine)
        Next
        'ViewReader
        SaveSupportsView(Companies, File)

        'Camera
        CameraConfig = New GCamera
        ' The Camera section is written only when FindCamera reports a camera.
        Camera = MPhoto.FindCamera(CameraConfig)
        If Camera Then
            TextLine = "[Camera]" & vbCrLf & _
                                "ExistCamera=1" & vbCrLf & _
                                "NumDriver=" & CameraConfig.NumDriver
            File.WriteLine(TextLine)
        End If
        'PT
        PTDevice = GPT.FindPT()
        ' Booleans are written as -CShort(value). VB converts True to -1, so True is stored as 1
        ' and False as 0.
        TextLine = "[PaymentTerminal]" & vbCrLf & _
            "Automatic=" & -CShort(PTDevice.Automatic) & vbCrLf & _
            "PTType_Code=" & PTDevice.PTCode & vbCrLf & _
            "Param=" & PTDevice.Param & vbCrLf & _
            "Wait=" & -CShort(PTDevice.wait) & vbCrLf & _
            "Question=" & PTDevice.Question & vbCrLf & _
            "NbPayments=" & PTDevice.PaymentLinks.Length & vbCrLf

        ' Payment keys are numbered from 1 while the array is 0-based. Entry 0 becomes
        ' "Payment1=<G7Type>,<PTMode>", which matches NbPayments.
        For ip As Integer = 0 To PTDevice.PaymentLinks.Length - 1
            TextLine = TextLine & "Payment" & (ip + 1) & "=" & PTDevice.PaymentLinks(ip).G7Type & "," & PTDevice.PaymentLinks(ip).PTMode & vbCrLf
        Next
        File.WriteLine(TextLine)
        'Display
        DisplayConfig = New GDisplay
        ' The result of FindDisplay is ignored, so the Display section is always written, using
        ' whatever values the new GDisplay holds if no display is found.
        Call MDisplay.FindDisplay(DisplayConfig)
        TextLine = "[Display]" & vbCrLf & _
                      "ExistDisplay=" & -CShort(DisplayConfig.ExistDisplay) & vbCrLf & _
                      "DisplayType_Code=" & DisplayConfig.DisplayType.Code & vbCrLf & _
                      "DisplayType_Label=" & DisplayConfig.DisplayType.Label.Value & vbCrLf & _
                      "Param=" & DisplayConfig.Param & vbCrLf & _
                      "Message=" & DisplayConfig.Message & vbCrLf
        File.WriteLine(TextLine)
        'Win Printers
        TextLine = "[WinPrinters]" & vbCrLf & _
                      "Invoicing=" & mvarIWinPrinterName & ",," & vbCrLf
        File.WriteLine(TextLine)

        'Touch screen
        TextLine = "[TouchScreen]" & vbCrLf & _
                    "Used=" & CStr(mvarTouchScreen) & vbCrLf
        ' Cash Drawer
        TextLine = TextLine & GCashDrawer.SaveCashDrawer()
        ' Fiscal
        TextLine = TextLine & FiscalDevice.SaveConfig()
        File.WriteLine(TextLine)

        File.Flush()
        ' Close flushes and releases the file.
        File.Close()
        File.Dispose()

    End Function

    ''' <summary>
    ''' Writes one section per company, numbered from 1 in list order: [Company1], [Company2], and
    ''' so on, or [CancelCompanyN] for cancel supports. Each support of that company becomes
    ''' "SupportCode=PrinterCode,PaperSource". A company with no supports of this type still gets a
    ''' section holding only its Company line.
    ''' </summary>
    Private Sub SaveSupports(ByVal Companies As System.Collections.Specialized.StringCollection, ByVal [File] As System.IO.StreamWriter, ByVal type As GDeclaration.SupportTypeEnum)

        Dim count As Integer = 1
        Dim i As System.Collections.Specialized.StringEnumerator = Companies.GetEnumerator()
        While i.MoveNext()
            Dim company As String = i.Current()
            ' The section prefix is the only part of the output that changes with the support
            ' type.
            Dim supportName As String = IIf(type = GDeclaration.SupportTypeEnum.Cancel, "CancelCompany", "Company")
            Dim TextLine = "[" & supportName & count & "]" & vbCrLf
            TextLine = TextLine & "Company=" & company & vbCrLf

            Dim supports As System.Collections.Generic.List(Of GDSupport) = New System.Collections.Generic.List(Of GDSupport)(GDSupport.GetAll(type))
            For Each supp As GDSupport In supports
                If supp.CompanyCode = company Then
                    TextLine = TextLine & supp.SupportCode & "=" & CStr(supp.PrinterCode)
                    TextLine = TextLine & "," & CStr(supp.PaperSource) & vbCrLf
                End If
            Next
            [File].WriteLine(TextLine)

            count += 1
        End While

    End Sub

    ''' <summary>
    ''' Same layout as SaveSupports, but the sections are [ViewCompanyN] and each line carries the
    ''' view support's reader code instead of a printer code.
    ''' </summary>
    Private Sub SaveSupportsView(ByVal Companies As System.Collections.Specialized.StringCollection, ByVal [File] As System.IO.StreamWriter)

        Dim count As Integer = 1
        Dim i As System.Collections.Specialized.StringEnumerator = Companies.GetEnumerator()
        While i.MoveNext()
            Dim company As String = i.Current()
            Dim TextLine = "[ViewCompany" & count & "]" & vbCrLf
            TextLine = TextLine & "Company=" & company & vbCrLf

            Dim supports As System.Collections.Generic.List(Of GDSupportView) = New System.Collections.Generic.List(Of GDSupportView)(GDSupportView.GetAll())
            For Each supp As GDSupportView In supports
                If supp.CompanyCode = company Then
                    TextLine = TextLine & supp.SupportCode & "=" & CStr(supp.ReaderCode)
                    TextLine = TextLine & "," & CStr(supp.PaperSource) & vbCrLf
                End If
            Next
            [File].WriteLine(TextLine)

            count += 1
        End While

    End Sub

    ''' <summary>
    ''' Builds a private GConfig from the given file. It returns that file's printers without
    ''' touching this instance's Config or the loaded printer collections.
    ''' </summary>
    Public Shared Function FindAllDistantPrinters(ByVal filename As String) As GPrinter()

        Dim Config As New GConfig
        Config.Init(filename)
        Return GPrinter.GetAllPrintersFromConfig(Config).ToArray

    End Function

    Public Function BeginTransaction() As Boolean
        BeginTransaction = MDB.BeginTransaction()
    End Function

    Public Function EndTransaction(ByRef result As Boolean) As Boolean

        ' The result flag goes straight to MDB.EndTransaction, which decides whether the
        ' transaction is committed or rolled back.
        EndTransaction = MDB.EndTransaction(result)

    End Function

    Public Function ExecuteQueryWithResult(ByRef Query As String, ByRef result As GMDBResultSet, ByRef nbr As Integer) As Boolean

        ExecuteQueryWithResult = MDB.ExecuteQueryWithResult(Query, result, nbr)

    End Function


    Public Function StartPausePrint(ByRef LocalPrinterCode As Short) As Boolean

        StartPausePrint = MRequest.StartPausePrint(LocalPrinterCode)

    End Function


    Public Function StopPausePrint(ByRef LocalPrinterCode As Short) As Boolean

        StopPausePrint = MRequest.StopPausePrint(LocalPrinterCode)

    End Function


    Public Function GetPausePrint() As Boolean

        GetPausePrint = MRequest.GetPausePrint()

    End Function

    Public Sub CancelRequest(ByRef Critere As String)

        Call MRequest.CancelRequest(Critere)

    End Sub
    Public Sub DeletePhoto(ByRef Critere As String)

        Call MRequest.DeletePhoto(Critere)

    End Sub

    ''' <summary>
    ''' Looks the paper up by key in the collection. Any error raised by the lookup, such as a
    ''' missing key, jumps to L0, which returns False and clears Paper.
    ''' </summary>
    Public Function FindPapers(ByRef key As String, ByRef Papers As GCollectionGDevPaper, ByRef Paper As GDevPaper) As Boolean

        On Error GoTo L0

        Paper = Papers(key)
        FindPapers = True
        Exit Function

L0:
        FindPapers = False
        Paper = Nothing

    End Function

    ''' <summary>
    ''' Walks every paper-source message with FindFirstMessage and then FindNextMessage until the
    ''' lookup returns False. Each message becomes an item whose code is the message code as text
    ''' and whose label is the message text.
    ''' </summary>
    Public Function MakeItemListPaperSource() As GItemList

        Dim Bool As Boolean
        Dim Item As GItem
        Dim Message As New GMessage
        Dim ItemList As New GItemList(False)

        'Paper source
        Bool = MMessage.FindFirstMessage(mGDeviceMessageType.EGDeviceMessageTypePaperSource, Message)
        Do While Bool
            Item = New GItem
            Item.Code = Message.Code.ToString()
            Item.Label = Message.Message
            ItemList.Add(Item)
            Bool = MMessage.FindNextMessage(Message)
        Loop

        MakeItemListPaperSource = ItemList

    End Function

    Public Function FindPaperSourceLabel(ByVal PaperSource As GDeclaration.EPaperSource) As String

        FindPaperSourceLabel = GGlobal.MMessage.FindMessage(mGDeviceMessageType.EGDeviceMessageTypePaperSource, PaperSource)

    End Function

    Public Function FindCamera(ByRef Camera As GCamera) As Boolean

        FindCamera = MPhoto.FindCamera(Camera)

    End Function

    Public Sub DeleteCamera()

        Call MPhoto.DeleteCamera()

    End Sub

    Public Sub AddNewCamera(ByVal NumDriver As Integer)

        Call MPhoto.AddNewCamera(NumDriver)

    End Sub

    Public Function FindDisplay(ByVal Display As GDisplay) As Boolean

        FindDisplay = MDisplay.FindDisplay(Display)

    End Function

    Public Sub AddNewDisplay(ByVal Display As GDisplay)

        Call MDisplay.AddNewDisplay(Display)

    End Sub

    Public Sub AddNewIWinPrinter(ByVal IWinPrinterName As String)

        ' Nothing is checked against installed printers here. The name is only written to disk by
        ' a later Save.
        mvarIWinPrinterName = IWinPrinterName

    End Sub

    Public Function FindIWinPrinter() As String

        FindIWinPrinter = mvarIWinPrinterName

    End Function

    ''' <summary>
    ''' Clears the name first, so a missing key, an empty value or a printer that is not installed
    ''' all leave it empty. Only the first comma field counts: "Invoice,," splits into "Invoice",
    ''' "", "", and "Invoice" is kept if an installed printer matches it ignoring case. The stored
    ''' spelling is the one from the config, not the installed printer's.
    ''' </summary>
    Private Sub FindIWinPrinterInConfig()

        Dim sPrinter As String
        Dim aPrinters() As String
        Dim sPrinterName As String

        sPrinter = ""
        mvarIWinPrinterName = ""

        If Not Config.ReadString("WinPrinters", "Invoicing", "", sPrinter) Then Exit Sub

        aPrinters = Split(sPrinter, ",")
        ' An empty value splits into a single empty element, which is rejected here.
        If aPrinters.GetUpperBound(0) = 0 AndAlso aPrinters(0) = "" Then Exit Sub

        'Test printer exist
        sPrinterName = aPrinters(0)
        For Each sTestPrinterName As String In Drawing.Printing.PrinterSettings.InstalledPrinters
            If String.Compare(sPrinterName, sTestPrinterName, True) = 0 Then
                mvarIWinPrinterName = sPrinterName
                Exit Sub
            End If
        Next

    End Sub

    ''' <summary>
    ''' Re-reads the config on every call and refreshes the cached flag. It returns False when the
    ''' read fails.
    ''' </summary>
    Public Function TouchScreenIsUsed() As Boolean

        If Not Config.ReadBoolean("TouchScreen", "Used", False, mvarTouchScreen) Then
            Exit Function
        End If
        TouchScreenIsUsed = mvarTouchScreen

    End Function

    Public Sub AddNewTouchScreen(ByVal used As Boolean)

        ' Skipped entirely when Config is Nothing. Otherwise the cache and the config entry are
        ' updated together.
        If Not Config Is Nothing Then
            mvarTouchScreen = used
            Config.WriteBoolean("TouchScreen", "Used", used)
        End If

    End Sub

    ''' <summary>
    ''' Succeeds only when exactly one row matches both codes; zero rows or duplicates return False.
    ''' The output object is created when the caller passes Nothing. The result set is closed
    ''' whether or not a row was found.
    ''' </summary>
    Public Function FindLastTicketNumber(ByVal CompanyCode As GBasic.GBString, ByVal CashDeskCode As GBasic.GBString, ByRef LastTicketNumber As GLastTicketNumber) As Boolean

        Dim bRet As Boolean

        Dim rs As GMDBResultSet = Nothing
        Dim q As String
        Dim nRes As Integer

        q = "SELECT * FROM LastTicketNumber"
        q = q & " WHERE CompanyCode=" & CompanyCode.VBtoSQL()
        q = q & " AND CashDeskCode=" & CashDeskCode.VBtoSQL()

        bRet = MDB.ExecuteQueryWithResult(q, rs, nRes)
        bRet = bRet And nRes = 1

        If bRet Then
            If LastTicketNumber Is Nothing Then
                LastTicketNumber = New GLastTicketNumber
            End If
            LastTicketNumber.CompanyCode.SQLToVB(rs.rdoColumns("CompanyCode").Value)
            LastTicketNumber.CashDeskCode.SQLToVB(rs.rdoColumns("CashDeskCode").Value)
            LastTicketNumber.TicketNumber.SQLToVB(rs.rdoColumns("TicketNumber").Value)
        End If
        If Not rs Is Nothing Then _
            rs.Close()

        FindLastTicketNumber = bRet

    End Function

    ''' <summary>
    ''' Updates the existing row when FindLastTicketNumber finds exactly one. Otherwise, or when the
    ''' update fails, it inserts a new row. FirstDate is set only on insert, and both dates use the
    ''' same Now value.
    ''' </summary>
    Public Function SaveLastTicketNumber(ByVal CompanyCode As GBasic.GBString, ByVal CashDeskCode As GBasic.GBString, ByVal LastTicketNumber As Integer) As Boolean

        Dim bRet As Boolean
        Dim q As String

        Dim Ldate As New GBasic.GBDate
        Ldate.Value = Now

        Dim AllTickets As New GLastTicketNumber

        bRet = FindLastTicketNumber(CompanyCode, CashDeskCode, AllTickets)

        If bRet Then

            q = "UPDATE LastTicketNumber SET TicketNumber=" & LastTicketNumber
            q = q & ", LastDate=" & Ldate.DateTimeVBtoSQL(MDB.BaseType)
            q = q & " WHERE CompanyCode=" & CompanyCode.VBtoSQL()
            q = q & " AND CashDeskCode=" & CashDeskCode.VBtoSQL()

            bRet = MDB.ExecuteQuery(q)

        End If

        If Not bRet Then

            q = "INSERT INTO LastTicketNumber (CompanyCode, CashDeskCode, TicketNumber,"
            q = q & " FirstDate, LastDate) VALUES ("
            q = q & CompanyCode.VBtoSQL() & ", "
            q = q & CashDeskCode.VBtoSQL() & ", "
            q = q & LastTicketNumber & ", "
            q = q & Ldate.DateTimeVBtoSQL(MDB.BaseType) & ", "
            q = q & Ldate.DateTimeVBtoSQL(MDB.BaseType) & ")"

            bRet = MDB.ExecuteQuery(q)

        End If

        SaveLastTicketNumber = bRet

    End Function


    ''' <summary>
    ''' Keeps labels without the code prefix.
    ''' </summary>
    Public Function MakeItemListChips(ByVal bPrintableOnly As Boolean) As GItemList
        Return MakeItemListChips(bPrintableOnly, False)
    End Function


    Public Function MakeItemListChips(ByVal bPrintableOnly As Boolean, ByVal withCode As Boolean) As GItemList
        Dim Bool As Boolean
        Dim Item As GItem
        Dim Message As New GMessage
        Dim ItemList As New GItemList(False)

        Bool = MMessage.FindFirstMessage(mGDeviceMessageType.EGDeviceMessageTypeChipID, Message)
        Do While Bool
            ' When bPrintableOnly is True, only the eCTPourBoissons chip type is left out. When it
            ' is False, every chip message is listed.
            If Not bPrintableOnly Or Not Message.Code = GDeclaration.EChipType.eCTPourBoissons Then
                Item = New GItem
                Item.Code = Message.Code.ToString()
                If withCode Then
                    ' PadLeft(2) aligns one- and two-digit codes: code "5" gives " 5 Label" and
                    ' "12" gives "12 Label".
                    Item.Label = Item.Code.PadLeft(2) + " " + Message.Message
                Else
                    Item.Label = Message.Message
                End If
                ItemList.Add(Item)
            End If
            Bool = MMessage.FindNextMessage(Message)
        Loop

        MakeItemListChips = ItemList

    End Function

    ''' <summary>
    ''' Same walk as the chip list, over the manufacturer messages, with no filtering.
    ''' </summary>
    Public Function MakeItemListManufacturers(ByVal withCode As Boolean) As GItemList
        Dim Bool As Boolean
        Dim Item As GItem
        Dim Message As New GMessage
        Dim ItemList As New GItemList(False)

        Bool = MMessage.FindFirstMessage(mGDeviceMessageType.EGDeviceMessageTypefab_code, Message)
        Do While Bool
            Item = New GItem
            Item.Code = Message.Code.ToString()
            If withCode Then
                Item.Label = Item.Code.PadLeft(2) + " " + Message.Message
            Else
                Item.Label = Message.Message
            End If
            ItemList.Add(Item)
            Bool = MMessage.FindNextMessage(Message)
        Loop

        MakeItemListManufacturers = ItemList

    End Function

    Public Shared Function CalculateCheckDigit(ByVal ChipID As GDeclaration.EChipType, ByVal SerialNumber As String) As Integer
        ' The check digit comes from GGBasic.LuhnCheck, fed with the chip type's numeric value as
        ' text and the serial number.
        Return GBasic.GGBasic.LuhnCheck(CInt(ChipID).ToString(), SerialNumber)
    End Function

    Public Shared Function MakeSerialNumberWithoutCheckDigit(ByVal ChipID As GDeclaration.EChipType, ByVal SerialNumber As String) As String
        ' Builds "<chip>-<serial>"; chip type 3 with serial "12345" gives "3-12345".
        Return CInt(ChipID).ToString() & "-" & SerialNumber
    End Function

    Public Shared Function MakeSerialNumberWithCheckDigit(ByVal ChipID As GDeclaration.EChipType, ByVal SerialNumber As String) As String
        ' Appends the check digit as a third dash field, giving "3-12345-<digit>".
        Return CInt(ChipID).ToString() & "-" & SerialNumber & "-" & CalculateCheckDigit(ChipID, SerialNumber).ToString()
    End Function


    ''' <summary>
    ''' Drops everything up to the last underscore. It then reads the chip type before the first
    ''' dash and the serial up to the next dash. "X_3-12345-7" becomes "3-12345-7", giving ChipId 3
    ''' and serial "12345". The check digit is dropped, not verified. The method returns False for
    ''' Nothing, for a value without a dash, and for a chip part that will not convert.
    ''' </summary>
    Public Shared Function ExtractChipIdAndSerialNumber(ByVal Value As String, ByRef ChipId As GDeclaration.EChipType, ByRef SerialNumber As String) As Boolean
        If Value Is Nothing Then Return False

        ' skip prefix in ChipId_SerialeNumber_CheckDigit
        Dim i As Integer = Value.LastIndexOf("_"c)
        If i >= 0 Then
            Value = Value.Substring(i + 1)
        End If

        Dim posDash As Integer = Value.IndexOf("-")
        If posDash < 0 Then Return False
        Try
            ChipId = CType(Value.Substring(0, posDash), GDeclaration.EChipType)
        Catch ex As Exception
            Return False
        End Try
        Dim SerAndChk As String = Value.Substring(posDash + 1)
        posDash = SerAndChk.IndexOf("-")
        If posDash >= 0 Then ' cut check digit
            SerialNumber = SerAndChk.Substring(0, posDash)
        Else
            SerialNumber = SerAndChk
        End If
        Return True
    End Function

    ''' <summary>
    ''' Each of the bold, italic and underline bits is mapped on its own and the results are
    ''' combined with Or. Bold plus italic gives Bold Or Italic, and no flags give Regular. Other
    ''' bits are ignored.
    ''' </summary>
    Public Shared Function ConvertGDevStyleToFontStyle(ByVal gdevStyle As GDeclaration.EFieldStyle) As System.Drawing.FontStyle
        Dim ret As System.Drawing.FontStyle = Drawing.FontStyle.Regular
        If (gdevStyle And GDeclaration.EFieldStyle.EFSBold) <> 0 Then
            ret = ret Or Drawing.FontStyle.Bold
        End If
        If (gdevStyle And GDeclaration.EFieldStyle.EFSItalic) <> 0 Then
            ret = ret Or Drawing.FontStyle.Italic
        End If
        If (gdevStyle And GDeclaration.EFieldStyle.EFSUnderLine) <> 0 Then
            ret = ret Or Drawing.FontStyle.Underline
        End If
        Return ret
    End Function

    Public Shared Sub TraceWithRequest(ByVal level As GBasicCS.TraceLevel, ByVal msg As String, ByVal req As GRequest)
        ' The request is wrapped in GSerializeRequest so that PrintObject can write its contents
        ' to the shared print-engine trace.
        Dim s As New GSerializeRequest(req)
        TracePrintEngine.PrintObject(level, msg, s)
    End Sub

    ''' <summary>
    ''' Lists every printer error message except the three wait states: error wait, paper-out wait
    ''' and partial-paper wait. Each item holds the code as text, an empty second value and the
    ''' message text.
    ''' </summary>
    Public Function MakeErrorItemList() As GItemList

        Dim bRet As Boolean
        Dim ErrorList As New GItemList(False)
        Dim ErrorItem As GItem
        Dim msg As New GMessage

        bRet = MMessage.FindFirstMessage(mGDeviceMessageType.EGDeviceMessageTypeErrorMessageCode, msg)
        Do While bRet
            If msg.Code <> GDeclaration.EError.EErrorPrinterErrorWait _
                    AndAlso msg.Code <> GDeclaration.EError.EErrorPrinterPaperOutWait _
                    AndAlso msg.Code <> GDeclaration.EError.EErrorPrinterPaperPartialWait Then
                ErrorItem = New GItem(msg.Code.ToString(), "", msg.Message)
                ErrorList.Add(ErrorItem)
            End If
            bRet = MMessage.FindNextMessage(msg)
        Loop

        MakeErrorItemList = ErrorList

    End Function


End Class
