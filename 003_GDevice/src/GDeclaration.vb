Option Strict Off
Option Explicit On

''' <summary>
''' The device layer's enums, reached as GDeclaration.X or unqualified inside GDevice. Requests
''' are written to XML with the member names, the ini files and the message file GMGDevice.mdb
''' with the numbers: both are part of the files' format.
''' </summary>
Public Module GDeclaration

    ''' <summary>A paper source of a printer (a PrinterSource): ini PaperSource_n and support lines.</summary>
    Public Enum EPaperSource
        EPSNone = 0
        EPSPaper = 1
        EPSPaper1 = 2
        EPSPaper2 = 3
        EPSPaperBack = 4
        EPSFrontPaper = 5
        EPSFrontKeyCard = 6
        EPSKeyCardStack = 7
        EPSKeycardStack1 = 8
        EPSKeycardStack2 = 9
        EPSKeycardStack3 = 10
        EPSKeyCardStack1_2 = 11
        EPSKeyCardStack1_3 = 12
        EPSKeyCardStack2_3 = 13
        EPSKeyCardStack1_2_3 = 14
        EPSPaperStack1 = 15
        EPSPaperStack2 = 16
        EPSPaperStack3 = 17
        EPSPaperStack1_2 = 18
        EPSPaperStack1_3 = 19
        EPSPaperStack2_3 = 20
        EPSPaperStack1_2_3 = 21
        EPSOnitContactLess = 22
        EPSDisk = 23
    End Enum

    ''' <summary>The printer models (ini Type; label: message group 3, whose number 255 is "all printers").</summary>
    Public Enum EPrinterType
        EPTNone = 0
        EPTThomson = 1
        EPTIER411 = 2
        EPTINTERMECF4 = 3
        EPTSD360 = 4
        EPTOnit = 5
        EPTSD370_MX = 6
        EPTSD370_TX = 7
        EPTSD360_3 = 8
        EPTSD370_TX_3 = 9
        EPTKeyDuo = 10
        EPTEvolisSB = 11
        EPTBCScanner = 12
        EPTGarsalix = 13
        EPTOnlyOnit = 14
        EPTLinio256 = 15
        EPTSD550 = 16
        EPTPIXOLight = 17
        EPTSD805 = 18
        EPTKey805 = 19
        EPTKeyDetectorGate = 20
        EPTDuo805 = 21
        EPTLight805 = 22
        EPTMobileReaderGate = 23
        EPTCoUnlimited1S = 24
        EPTCoUnlimited3S = 25
        EPTCoUnlimitedLeporello = 26
        EPTCOUnlimitedBasicOPOS = 27
        EPTEpsonTM88 = 28
        EPTEvolisSBT = 29
        EPTWinPrinter = 30
        EPTINTERMECPF4_USB = 31
        EPTVirtualPrinter = 32
        EPTVirtualDTA = 33
    End Enum

    ''' <summary>The reader models (ini Type; label: message group 6).</summary>
    Public Enum EReaderType
        ERDBarCode = 1
        ERDTC42 = 2
        ERDPrinter = 3
    End Enum

    ''' <summary>How a device is connected: flags, printers and readers naming the serial lines each their own way.</summary>
    Public Enum EConnectType
        EC232C = 2
        ECRS232 = 2
        EC496 = 4
        ECUSB = 8
        EC422 = 16
        ECRS422 = 16
        EC544 = 32
        EFiscal = 64
    End Enum

    Public Enum ECardSupportType
        ECSTNone = 0
        ECSTFullSupport = 1
        ECSTNoPlasticCard = 2
    End Enum

    Public Enum EPictureType
        Monochrone = 0
        Logotype = 1
        LogoSD360 = 2
    End Enum

    ''' <summary>Where a request stands (label: message group 0).</summary>
    Public Enum ERequestStatus
        ERSNone = 0
        ERSWait = 1
        ERSContinuous = 2
        ERSUsed = 3
        ERSSaleCancel = 4
        ERSSaleRetry = 5
        ERSSuccess = 6
        ERSSDCodeOK = 7
        ERSSDCancelError = 8
        ERSSDCodeError = 9
        ERSSDControlTicketNotFound = 10
        ERSSDExist = 11
        ERSSDEndValidityDateNotFOund = 12
        ERSWrongKeycard = 13
        ERSStuffingPaper = 14
        ERSReceiveError = 15
        ERSLowPaper = 16
        ERSTechDefault = 17
        ERSFieldOut = 18
        ERSHeadUp = 19
        ERSLowRibbon = 20
        ERSSetupLost = 21
        ERSPrinterNotFound = 22
        ERSCanceled = 23
    End Enum

    Public Enum ERequestType
        ERTNone = 0
        ERTPrint = 1
    End Enum

    Public Enum ERTRequestMoneticType
        ERTMNone = 0
    End Enum

    Public Enum EFieldType
        EFTNone = 0
    End Enum

    ''' <summary>A customer display's model (label: message group mGDeviceMessageType.EGDeviceMessageTypeDisplayType).</summary>
    Public Enum EDisplayType
        EDTCitizen = 1
        EDTEpson = 2
        EDTKC350 = 3
    End Enum

    ''' <summary>The chip of a card, first part of its serial number (label: message group ...ChipID).</summary>
    Public Enum EChipType
        eCTPourBoissons = 3
    End Enum

    ''' <summary>Text style of a ticket field; bit 1 is white on black (GRField.MakePrintTextParam).</summary>
    <Flags()> Public Enum EFieldStyle
        EFSBold = 2
        EFSItalic = 4
        EFSUnderLine = 8
    End Enum

    ''' <summary>Printer errors (message group ...ErrorMessageCode); the "wait" ones are shown while waiting only.</summary>
    Public Enum EError
        EErrorPrinterErrorWait = 4
        EErrorPrinterPaperOutWait = 5
        EErrorPrinterPaperPartialWait = 6
    End Enum

    ''' <summary>Message groups of the request queue (the wait dialog) and of the print task.</summary>
    Public Enum EGDevDomain
        EGDevMRequest = 14
        GTskPrinting = 15
    End Enum

    Public Enum SupportTypeEnum
        Print = 0
        Cancel = 1
    End Enum

    ''' <summary>Message groups: the print task's start failure, the media kinds' names.</summary>
    Public Enum EGDevMessage
        EStartTskPrinting = 15
        EMedia = 16
    End Enum

    ''' <summary>Message groups of the lists the engine makes.</summary>
    Public Enum mGDeviceMessageType
        EGDeviceMessageTypeDisplayType = 1
        EGDeviceMessageTypeRequestType = 2
        EGDeviceMessageTypePaperSource = 4
        EGDeviceMessageTypeChipID = 5
        EGDeviceMessageTypefab_code = 7
        EGDeviceMessageTypeErrorMessageCode = 8
    End Enum

    Public Enum MediaKindEnum
        Paper = 1
        KeyTicket = 2
        Keycard = 3
        SwatchGloves = 4
    End Enum

    Public Enum FirmwareDownloadStateEnum
        None = 0
    End Enum

End Module
