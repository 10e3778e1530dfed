' Describes each supported printer or reader model with its serial or USB connection settings,
' picture size, page rate and input sources, and keeps one shared catalogue of these descriptions.
' Init must run first. It builds every entry through the private constructor or the USB factory
' and appends it to the shared list, and nothing else fills that list. GetAllPrinterTypes and
' GetKnownPrinterType read the catalogue and can leave out the EPTNone placeholder. Instance
' members answer capability questions from the type code or its source list, and equality is
' decided by the code alone.
Imports UpgradeSupport.GBasicGBGlobal_definst
Imports GKDLibCS
Imports GDeclaration
Imports GBasicCS
Imports GGlobal

''' <summary>
''' Represents a type of printer.
''' </summary>
Public Class GPrinterType

    ''' <summary>
    ''' Used only by MakeNewUSB, which fills the fields itself; every field keeps its default until
    ''' then.
    ''' </summary>
    Private Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Builds a non-USB catalogue entry. The driver GUID, vendor and product fields are left at
    ''' their defaults, because only MakeNewUSB assigns them.
    ''' </summary>
    Private Sub New(ByVal Code As EPrinterType, ByVal Speed As Integer, ByVal LongWord As Short, ByVal Parity As Char, _
                    ByVal StopBit As Short, ByVal ConnectType As EConnectType, _
                    ByVal PictureType As EPictureType, ByVal PictureHeight As Short, _
                    ByVal PictureWidth As Short, ByVal AvailConnectTypes As EConnectType, ByVal ppm As Double, _
                    ByVal printerSources As PrinterSource())
        _Code = Code
        ' The label is looked up once in message group 3, keyed by the type code, and stored;
        ' Label and ToString return this stored text.
        _Label = MMessage.FindMessage(3, Code)
        _Speed = Speed
        _LongWord = LongWord
        _Parity = Parity
        _StopBit = StopBit
        _ConnectType = ConnectType
        _PictureType = PictureType
        _PictureHeight = PictureHeight
        _PictureWidth = PictureWidth
        _AvailConnectTypes = AvailConnectTypes
        _PrinterSources = printerSources
        _ppm = ppm
    End Sub

    ''' <summary>
    ''' Simply forwards to CanCodeKeycard, so editing that code list changes the result of both
    ''' properties.
    ''' </summary>
    Public ReadOnly Property CanReadPermission() As Boolean
        Get
            Return CanCodeKeycard
        End Get
    End Property

    ''' <summary>
    ''' Decided only by the type code. A code found in neither case list reaches the end of the
    ''' getter and returns Boolean's default, False, the same result as the explicit False list.
    ''' </summary>
    Public ReadOnly Property CanCodeKeycard() As Boolean
        Get
            Select Case Me._Code

                Case EPrinterType.EPTSD360, EPrinterType.EPTSD360_3, EPrinterType.EPTSD370_TX_3, _
                    EPrinterType.EPTEvolisSB, EPrinterType.EPTKeyDuo, EPrinterType.EPTCoUnlimited1S, _
                    EPrinterType.EPTCoUnlimited3S, EPrinterType.EPTCoUnlimitedLeporello, EPrinterType.EPTCOUnlimitedBasicOPOS, _
                    EPrinterType.EPTKeyDetectorGate, EPrinterType.EPTMobileReaderGate, EPrinterType.EPTSD805
                    Return True

                Case EPrinterType.EPTBCScanner, EPrinterType.EPTSD550, EPrinterType.EPTIER411, _
                    EPrinterType.EPTINTERMECF4, EPrinterType.EPTEpsonTM88, EPrinterType.EPTEvolisSBT, EPrinterType.EPTWinPrinter, _
                    EPrinterType.EPTINTERMECPF4_USB, EPrinterType.EPTVirtualPrinter, EPrinterType.EPTVirtualDTA
                    Return False

            End Select
        End Get
    End Property

    ''' <summary>
    ''' Builds a USB catalogue entry. ConnectType and AvailConnectTypes are both forced to USB and
    ''' parity to "N". Speed, LongWord and StopBit stay 0 unless the caller overwrites them
    ''' afterwards, as Init does for the PIXOLight entry.
    ''' </summary>
    Private Shared Function MakeNewUSB(ByVal driverGuid As Guid, ByVal vendorId As UInt16, ByVal productId As UInt16, _
                                        ByVal Code As EPrinterType, _
                                        ByVal PictureType As EPictureType, _
                                        ByVal PictureHeight As Short, ByVal PictureWidth As Short, _
                                        ByVal ppm As Double, _
                                        ByVal printerSources As PrinterSource()) As GPrinterType
        Dim printerType As GPrinterType
        printerType = New GPrinterType
        'init USB parameters
        With printerType
            Dim printerTypeAsShort As Short
            ' The code is converted to its numeric Short value before it is used as the message
            ' key for the label.
            printerTypeAsShort = Code
            ._DriverGuid = driverGuid
            ._VendorId = vendorId
            ._ProductId = productId
            ._Code = Code
            ._Label = MMessage.FindMessage(3, printerTypeAsShort)
            ._ConnectType = EConnectType.ECUSB
            ._PictureType = PictureType
            ._PictureHeight = PictureHeight
            ._PictureWidth = PictureWidth
            ._AvailConnectTypes = EConnectType.ECUSB
            ._PrinterSources = printerSources
            ._Parity = "N"c
            ._ppm = ppm
        End With
        Return printerType
    End Function

    Public Shared ReadOnly Property PrinterAllPrintersLabel() As String
        Get
            ' Reads the same message group 3 used for type labels, but with a fixed key instead of
            ' a type code, so the result does not depend on any catalogue entry.
            Return MMessage.FindMessage(3, 255)
        End Get
    End Property

    Public ReadOnly Property Code() As EPrinterType
        Get
            Return _Code
        End Get
    End Property

    Public ReadOnly Property Label() As String
        Get
            Return _Label
        End Get
    End Property

    Public ReadOnly Property Speed() As Integer
        Get
            Return _Speed
        End Get
    End Property

    Public ReadOnly Property LongWord() As Short
        Get
            Return _LongWord
        End Get
    End Property

    Public ReadOnly Property Parity() As Char
        Get
            Return _Parity
        End Get
    End Property

    Public ReadOnly Property StopBit() As Short
        Get
            Return _StopBit
        End Get
    End Property

    Public ReadOnly Property ConnectType() As EConnectType
        Get
            Return _ConnectType
        End Get
    End Property

    Public ReadOnly Property PictureType() As EPictureType
        Get
            Return _PictureType
        End Get
    End Property

    Public ReadOnly Property PictureHeight() As Short
        Get
            Return _PictureHeight
        End Get
    End Property

    Public ReadOnly Property PictureWidth() As Short
        Get
            Return _PictureWidth
        End Get
    End Property

    Public ReadOnly Property AvailConnectTypes() As EConnectType
        Get
            Return _AvailConnectTypes
        End Get
    End Property

    ''' <summary>
    ''' DriverGuid, VendorId and ProductId are meaningful only for entries built through MakeNewUSB.
    ''' </summary>
    Public ReadOnly Property DriverGuid() As System.Guid
        Get
            Return _DriverGuid
        End Get
    End Property
    Public ReadOnly Property VendorId() As UInt16
        Get
            Return _VendorId
        End Get
    End Property

    Public ReadOnly Property ProductId() As UInt16
        Get
            Return _ProductId
        End Get
    End Property

    Public ReadOnly Property ppm() As Double
        Get
            Return Me._ppm
        End Get
    End Property

    ''' <summary>
    ''' Projects each PrinterSource to its Value into a new array in catalogue order, so callers may
    ''' change the result freely.
    ''' </summary>
    Public ReadOnly Property PaperSources() As EPaperSource()
        Get
            Dim result As New List(Of EPaperSource)
            For Each source As PrinterSource In _PrinterSources
                result.Add(source.Value)
            Next
            Return result.ToArray
        End Get
    End Property

    Public ReadOnly Property PrinterSources() As PrinterSource()
        Get
            ' Returns a shallow copy of the array. Callers cannot reorder or replace the
            ' catalogue's own list, but the PrinterSource elements are shared.
            Return DirectCast(_PrinterSources.Clone, PrinterSource())
        End Get
    End Property

    ''' <summary>
    ''' If kind is Nothing, the answer is True whenever the type has at least one source.
    ''' </summary>
    Public Function IsMediaKindSupported(ByVal kind As MediaKind) As Boolean
        Return GetAllPrinterSourcesForMediaKind(kind).Length > 0
    End Function

    Public Function GetAllPrinterSourcesForMediaKind(ByVal kind As MediaKind) As PrinterSource()
        Dim result As New List(Of PrinterSource)
        For Each source As PrinterSource In _PrinterSources
            ' A Nothing kind acts as a wildcard and keeps every source; otherwise each source
            ' decides compatibility itself.
            If kind Is Nothing OrElse source.IsMediaKindCompatible(kind) Then
                result.Add(source)
            End If
        Next
        Return result.ToArray
    End Function

    ''' <summary>
    ''' Maps a type code to a firmware folder under GB.G7Path\Firmwares. It returns Nothing for
    ''' codes without a folder name, when the folder does not exist, or when the existence check
    ''' throws.
    ''' </summary>
    Public Function GetFirmwareUpdateDirectory() As String
        Dim sDirName As String

        Select Case Me.Code
            Case EPrinterType.EPTKeyDuo
                sDirName = "KDDuo"
            Case EPrinterType.EPTCoUnlimited1S, EPrinterType.EPTCoUnlimited3S, EPrinterType.EPTCoUnlimitedLeporello, _
                EPrinterType.EPTCOUnlimitedBasicOPOS
                sDirName = "CO460"
            Case EPrinterType.EPTSD370_TX_3
                sDirName = "COx70"
            Case EPrinterType.EPTKeyDetectorGate
                sDirName = "KDGate"
            Case EPrinterType.EPTMobileReaderGate
                sDirName = "MobileReaderGate"
            Case EPrinterType.EPTSD805
                sDirName = "SD805"
            Case Else
                Return Nothing
        End Select

        ' For example, EPTKeyDuo gives Path.Combine(GB.G7Path, "Firmwares\KDDuo"), and all four
        ' CoUnlimited codes share the CO460 folder.
        Dim sDirPath As String = IO.Path.Combine(GB.G7Path, "Firmwares\" + sDirName)


        ' Errors from the directory check are swallowed, so callers must handle a Nothing result
        ' rather than an exception.
        Try
            If IO.Directory.Exists(sDirPath) = False Then Return Nothing
            Return sDirPath
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Searches a copy of the catalogue that leaves out EPTNone, so asking for EPTNone, or for any
    ''' code before Init has run, returns Nothing. If a code were added twice, the first entry would
    ''' win.
    ''' </summary>
    Public Shared Function GetKnownPrinterType(ByVal value As GDeclaration.EPrinterType) As GPrinterType
        For Each type As GPrinterType In GetAllPrinterTypes(True)
            If type.Code = value Then
                Return type
            End If
        Next
        Return Nothing
    End Function

    Public Shared Function GetAllPrinterTypes(ByVal skipUndefined As Boolean) As GPrinterType()
        ' length is the highest index, not the count. With the 27 entries Init adds, skipUndefined
        ' True gives 27 - 1 - 1 = 25, so 26 slots hold every entry except EPTNone.
        Dim length As Integer = _printerTypes.Count - 1
        If skipUndefined Then
            length = length - 1
        End If
        ' With an empty catalogue and skipUndefined False, length is -1 and this declares a
        ' zero-length array, which is then returned unchanged.
        Dim result(length) As GPrinterType
        Dim index As Integer = 0
        For Each printerType As GPrinterType In _printerTypes
            ' The placeholder is dropped only when skipping is requested; every other entry is
            ' copied in catalogue order.
            If Not (skipUndefined And printerType.Code = Gdeclaration.EPrinterType.EPTNone) Then
                result(index) = printerType
                index = index + 1
            End If
        Next
        ' Trims to the number of slots actually filled. In the 27-entry example the size is
        ' already 26, so nothing is removed.
        ReDim Preserve result(index - 1)
        Return result
    End Function

    ''' <summary>
    ''' Appends without checking for duplicates, so the order of calls in Init is the order callers
    ''' see.
    ''' </summary>
    Private Shared Sub AddNewPrinterType(ByVal printerType As GPrinterType)
        _printerTypes.Add(printerType)
    End Sub

    ''' <summary>
    ''' Fills the shared catalogue. Each positional constructor call reads as: code, speed, word
    ''' length, parity, stop bits, connect type, picture type, picture height, picture width,
    ''' available connect types, ppm, then sources. Init never clears the list first.
    ''' </summary>
    Public Shared Sub Init()
        Dim newtype As GPrinterType
        ' GetAllPrinterTypes sizes its result on EPTNone being in the catalogue exactly once, and
        ' trims any slots left unused.
        AddNewPrinterType(New GPrinterType(EPrinterType.EPTNone, 9600I, 8S, "N"c, 1S, EConnectType.EC232C, _
            EPictureType.Monochrone, 250S, 210S, EConnectType.EC232C, 0, New PrinterSource() {PrinterSource.Paper}))
        AddNewPrinterType(New GPrinterType(EPrinterType.EPTThomson, 9600I, 8S, "N"c, 1S, EConnectType.EC232C, _
            EPictureType.Logotype, 250S, 210S, EConnectType.EC232C, 0, New PrinterSource() {PrinterSource.Paper}))
        AddNewPrinterType(New GPrinterType(EPrinterType.EPTIER411, 19200I, 8S, "N"c, 1S, EConnectType.EC232C, _
            EPictureType.Logotype, 250S, 210S, EConnectType.EC232C, 0, New PrinterSource() {PrinterSource.Paper}))
        'EPTINTERMECF4
        AddNewPrinterType(New GPrinterType(EPrinterType.EPTINTERMECF4, 38400I, 8S, "N"c, 1S, EConnectType.EC232C, _
            EPictureType.Logotype, 250S, 210S, EConnectType.EC232C, 0, New PrinterSource() {PrinterSource.Paper}))
        AddNewPrinterType(New GPrinterType(EPrinterType.EPTSD360, 19200I, 7S, "E"c, 1S, EConnectType.EC232C, _
            EPictureType.Monochrone, 0S, 0S, EConnectType.EC232C, 0, New PrinterSource() {PrinterSource.Paper}))
        ' The Onit entry is the first to give a nonzero ppm and more than one input source; every
        ' entry before it has ppm 0 and only Paper.
        AddNewPrinterType(New GPrinterType(EPrinterType.EPTOnit, 9600I, 7S, "E"c, 1S, EConnectType.EC422, _
            EPictureType.Logotype, 250S, 210S, EConnectType.EC422, 8, _
            New PrinterSource() {PrinterSource.KeyCardStack, PrinterSource.FrontKeyCard, PrinterSource.OnitContactLess, PrinterSource.FrontPaper, PrinterSource.PaperBack}))
        AddNewPrinterType(New GPrinterType(EPrinterType.EPTSD370_MX, 9600I, 7S, "E"c, 1S, EConnectType.EC232C, _
            EPictureType.Monochrone, 250S, 210S, EConnectType.EC232C, 0, New PrinterSource() {PrinterSource.Paper}))
        AddNewPrinterType(New GPrinterType(EPrinterType.EPTSD370_TX, 19200I, 7S, "E"c, 1S, EConnectType.EC232C, _
            EPictureType.Monochrone, 0S, 0S, EConnectType.EC232C, 0, New PrinterSource() {PrinterSource.Paper}))
        AddNewPrinterType(New GPrinterType(EPrinterType.EPTSD360_3, 9600I, 7S, "E"c, 1S, EConnectType.EC422, _
            EPictureType.Logotype, 250S, 210S, EConnectType.EC422, 8, New PrinterSource() _
            {PrinterSource.KeycardStack1, PrinterSource.KeycardStack2, PrinterSource.KeycardStack3, PrinterSource.PaperStack1, PrinterSource.PaperStack2, PrinterSource.PaperStack3, _
            PrinterSource.KeyCardStack1_2, PrinterSource.KeyCardStack1_3, PrinterSource.KeyCardStack2_3, PrinterSource.KeyCardStack1_2_3, _
            PrinterSource.PaperStack1_2, PrinterSource.PaperStack1_3, PrinterSource.PaperStack2_3, PrinterSource.PaperStack1_2_3, _
            PrinterSource.OnitContactLess, PrinterSource.FrontPaper, PrinterSource.FrontKeyCard}))
        AddNewPrinterType(New GPrinterType(EPrinterType.EPTSD370_TX_3, 9600I, 7S, "E"c, 1S, EConnectType.EC422, _
            EPictureType.Logotype, 375S, 315S, EConnectType.EC422, 12, New PrinterSource() _
            {PrinterSource.KeycardStack1, PrinterSource.KeycardStack2, PrinterSource.KeycardStack3, PrinterSource.PaperStack1, PrinterSource.PaperStack2, PrinterSource.PaperStack3, _
             PrinterSource.KeyCardStack1_2, PrinterSource.KeyCardStack1_3, PrinterSource.KeyCardStack2_3, PrinterSource.KeyCardStack1_2_3, _
             PrinterSource.PaperStack1_2, PrinterSource.PaperStack1_3, PrinterSource.PaperStack2_3, PrinterSource.PaperStack1_2_3, _
             PrinterSource.OnitContactLess, PrinterSource.FrontKeyCard, PrinterSource.FrontPaper, _
             PrinterSource.KeyCardStack, PrinterSource.PaperBack}))
        AddNewPrinterType(New GPrinterType(EPrinterType.EPTKeyDuo, 9600I, 7S, "E"c, 1S, EConnectType.EC422, _
            EPictureType.LogoSD360, 375S, 315S, EConnectType.EC422, 12, New PrinterSource() _
            {PrinterSource.KeycardStack1, PrinterSource.KeycardStack2, PrinterSource.KeyCardStack1_2, _
            PrinterSource.PaperStack1, PrinterSource.PaperStack2, PrinterSource.PaperStack1_2, PrinterSource.OnitContactLess}))
        AddNewPrinterType(New GPrinterType(EPrinterType.EPTEvolisSB, 9600I, 7S, "E"c, 1S, EConnectType.EC422, _
            EPictureType.LogoSD360, 375S, 315S, EConnectType.EC422, 12, _
            New PrinterSource() {PrinterSource.Paper}))
        ' The available connect types are the sum of two enum values, while the active connect
        ' type is only EC232C.
        AddNewPrinterType(New GPrinterType(EPrinterType.EPTBCScanner, 19200I, 8S, "N"c, 1S, EConnectType.EC232C, _
            EPictureType.Monochrone, 0S, 0S, CType(EConnectType.EC232C + EConnectType.EC422, EConnectType), 0, _
            New PrinterSource() {PrinterSource.Paper}))
        ' The connect values are given as a raw number cast to EConnectType, used both as the
        ' active and the available connection.
        AddNewPrinterType(New GPrinterType(EPrinterType.EPTGarsalix, 9600I, 8S, "N"c, 1S, CType(128, EConnectType), _
           EPictureType.LogoSD360, 375S, 315S, CType(128, EConnectType), 0, _
           New PrinterSource() {PrinterSource.Paper}))
        AddNewPrinterType(New GPrinterType(EPrinterType.EPTOnlyOnit, 19200I, 8S, "N"c, 1S, EConnectType.EC232C, _
            EPictureType.Monochrone, 0S, 0S, EConnectType.EC232C, 0, _
            New PrinterSource() {PrinterSource.OnitContactLess}))
        AddNewPrinterType(New GPrinterType(EPrinterType.EPTLinio256, 19200I, 8S, "N"c, 1S, EConnectType.EC496, _
            EPictureType.Monochrone, 0S, 0S, EConnectType.EC496, 0, _
            New PrinterSource() {PrinterSource.Paper}))
        AddNewPrinterType(New GPrinterType(EPrinterType.EPTSD550, 19200I, 8S, "N"c, 1S, EConnectType.EC544, _
            EPictureType.Monochrone, 0S, 0S, EConnectType.EC544, 0, _
            New PrinterSource() {PrinterSource.Disk}))
        ' This driver GUID is fetched once and used only by the PIXOLight entry; each 805 entry
        ' below fetches its own driver GUID.
        Dim usbPrintGuid As Guid = GBasicCS.USBDevInfo.GetUSBPrintDriverGuid()
        'PIXOLIGHT
        newtype = MakeNewUSB(usbPrintGuid, 1662, 6, EPrinterType.EPTPIXOLight, EPictureType.Logotype, _
            250, 210, 8, New PrinterSource() {PrinterSource.Paper})
        ' These assignments overwrite fields that MakeNewUSB left at 0 or set to USB only. They
        ' must happen before the entry is added, and they work only because the code is inside the
        ' class.
        With newtype
            ._Speed = 115200 'INFO: useless for USB
            ._LongWord = 8
            ._Parity = "N"c
            ._StopBit = 1
            ._AvailConnectTypes = CType(10, EConnectType)
        End With
        ' The four 805 entries added after this one share one driver GUID and the same vendor and
        ' product IDs, so those values alone do not tell them apart; only their codes and source
        ' lists differ.
        AddNewPrinterType(newtype)
        'ONIT SD805
        AddNewPrinterType(MakeNewUSB(GBasicCS.USBDevInfo.GetSkiDataDriverGuid(), 5137, 1, EPrinterType.EPTSD805, EPictureType.Logotype, _
            375, 315, 12, New PrinterSource() _
            {PrinterSource.PaperBack, PrinterSource.KeyCardStack, PrinterSource.OnitContactLess, PrinterSource.FrontKeyCard, PrinterSource.FrontPaper}))
        'key 805
        AddNewPrinterType(MakeNewUSB(GBasicCS.USBDevInfo.GetSkiDataDriverGuid(), 5137, 1, EPrinterType.EPTKey805, EPictureType.Logotype, _
            375, 315, 12, New PrinterSource() _
            {PrinterSource.KeycardStack1, PrinterSource.KeycardStack2, PrinterSource.KeycardStack3, _
             PrinterSource.KeyCardStack1_2, PrinterSource.KeyCardStack1_2_3, _
             PrinterSource.PaperStack1, PrinterSource.PaperStack2, PrinterSource.PaperStack3, _
             PrinterSource.PaperStack1_2, PrinterSource.PaperStack1_2_3, _
             PrinterSource.OnitContactLess, PrinterSource.FrontKeyCard, PrinterSource.FrontPaper}))
        ' Like the Garsalix entry, this passes raw numbers cast to EConnectType for both
        ' connection fields.
        AddNewPrinterType(New GPrinterType(EPrinterType.EPTKeyDetectorGate, 9600I, 7S, "E"c, 1S, CType(1, EConnectType), _
            EPictureType.LogoSD360, 375S, 315S, CType(1, EConnectType), 0, New PrinterSource() _
            {PrinterSource.Disk}))
        'ONIT DUO 805
        AddNewPrinterType(MakeNewUSB(GBasicCS.USBDevInfo.GetSkiDataDriverGuid(), 5137, 1, EPrinterType.EPTDuo805, EPictureType.Logotype, _
            375, 315, 12, New PrinterSource() _
            {PrinterSource.Paper1, PrinterSource.Paper2, PrinterSource.OnitContactLess, PrinterSource.FrontKeyCard, PrinterSource.FrontPaper}))
        'ONIT LIGHT
        AddNewPrinterType(MakeNewUSB(GBasicCS.USBDevInfo.GetSkiDataDriverGuid(), 5137, 1, EPrinterType.EPTLight805, EPictureType.Logotype, _
            375, 315, 12, New PrinterSource() _
            {PrinterSource.OnitContactLess, PrinterSource.FrontKeyCard, PrinterSource.FrontPaper}))

        ' This also uses a raw cast for both connection fields, and it is a non-USB entry that
        ' still lists several sources.
        AddNewPrinterType(New GPrinterType(EPrinterType.EPTMobileReaderGate, 9600I, 7S, "E"c, 1S, CType(0, EConnectType), _
            EPictureType.LogoSD360, 375S, 315S, CType(0, EConnectType), 0, New PrinterSource() _
            {PrinterSource.PaperBack, PrinterSource.KeyCardStack, PrinterSource.Paper}))
        ' The three CoUnlimited entries share identical settings and a single contactless source,
        ' and differ only in their code.
        AddNewPrinterType(New GPrinterType(EPrinterType.EPTCoUnlimited1S, 115200I, 8S, "N"c, 1S, EConnectType.EC232C, _
            EPictureType.Monochrone, 0S, 0S, EConnectType.EC232C, 0, New PrinterSource() _
            {PrinterSource.OnitContactLess}))
        AddNewPrinterType(New GPrinterType(EPrinterType.EPTCoUnlimited3S, 115200I, 8S, "N"c, 1S, EConnectType.EC232C, _
            EPictureType.Monochrone, 0S, 0S, EConnectType.EC232C, 0, New PrinterSource() _
            {PrinterSource.OnitContactLess}))
        AddNewPrinterType(New GPrinterType(EPrinterType.EPTCOUnlimitedLeporello, 115200I, 8S, "N"c, 1S, EConnectType.EC232C, _
            EPictureType.Monochrone, 0S, 0S, EConnectType.EC232C, 0, _
            New PrinterSource() {PrinterSource.OnitContactLess}))
    End Sub

    ''' <summary>
    ''' Returns the stored localized label, so the object shows that label wherever it is turned
    ''' into text.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Me._Label
    End Function

    ''' <summary>
    ''' Two instances are equal when their codes match, whatever their other fields hold.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim other As GPrinterType = TryCast(obj, GPrinterType)
        If other Is Nothing Then
            Return False
        Else
            Return other.Code = Me.Code
        End If
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' Uses the code's numeric value, which matches Equals because equal codes give equal
        ' hashes.
        Return Me.Code
    End Function

    ''' <summary>
    ''' The identity of the entry; Equals, GetHashCode, the lookups and every code-based Select Case
    ''' depend on it.
    ''' </summary>
    Private _Code As GDeclaration.EPrinterType
    Private _Label As String
    Private _Speed As Integer
    Private _LongWord As Short
    Private _Parity As Char
    Private _StopBit As Short
    Private _ConnectType As EConnectType
    Private _PictureType As EPictureType
    Private _PictureHeight As Short
    Private _PictureWidth As Short
    Private _AvailConnectTypes As EConnectType
    ''' <summary>
    ''' The page rate passed at construction; it is 0 for most serial entries and 8 or 12 for the
    ''' multi-source ones.
    ''' </summary>
    Private _ppm As Double
    Private _DriverGuid As System.Guid
    Private _VendorId As UInt16
    Private _ProductId As UInt16
    ''' <summary>
    ''' Set on every construction path in Init; PaperSources, PrinterSources and the media-kind
    ''' queries all read it.
    ''' </summary>
    Private _PrinterSources As PrinterSource()

    ''' <summary>
    ''' The shared catalogue that Init fills through AddNewPrinterType; it stays empty until Init
    ''' runs.
    ''' </summary>
    Private Shared _printerTypes As New List(Of GPrinterType)
End Class
