' Holds serial port settings and the printer configuration of this device. GSerialPortSettings
' parses a comma-separated string and applies it to a SerialPort. GPrinter instances live in a
' shared list that LoadPrinters fills from the PrinterN configuration sections and that AddNew and
' Delete edit one by one. A printer's code is its 1-based position in that list, so codes shift
' when earlier printers are removed. GPrinterDriver is the abstract base for print drivers, each
' bound to one GPrinter.
Option Strict On
Option Explicit On
Imports GBasic.GError
Imports GBasic.GLogFile
Imports GDevice.GError
Imports GBasic.GLog
Imports System.Collections.Generic
Imports System.IO.Ports

Public Class GSerialPortSettings
    Public BaudRate As Integer
    Public DataBits As Integer
    Public StopBits As System.IO.Ports.StopBits
    Public Parity As System.IO.Ports.Parity

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Create settings to serial port based on comma separated
    ''' string containing baudrate, stopbits, parity, databits
    ''' Like 9600,N,8,1
    ''' </summary>
    Public Sub New(ByVal settings As String)
        ' Example: "9600,N,8,1" gives baud 9600, Parity.None, 8 data bits and StopBits.One.
        ' Anything other than exactly four parts, an empty string included, throws
        ' ArgumentException. Parts are not trimmed, so " N" fails the parity check, and the parity
        ' letter must be upper-case.
        Dim commList = settings.Split(","c)
        If commList.Length <> 4 Then
            Throw New ArgumentException("Invalid string")
        End If
        If Not Integer.TryParse(commList(0), BaudRate) Then
            Throw New ArgumentException("Invalid baudrate")
        End If
        Select Case commList(1)
            Case "N" : Parity = System.IO.Ports.Parity.None
            Case "E" : Parity = System.IO.Ports.Parity.Even
            Case "O" : Parity = System.IO.Ports.Parity.Odd
            Case Else : Throw New ArgumentException("Invalid parity")
        End Select
        ' Here data bits are only checked to be an integer; the range is checked when the
        ' SerialPort receives the value.
        If Not Integer.TryParse(commList(2), DataBits) Then
            Throw New ArgumentException("Invalid data bits")
        End If
        Select Case commList(3)
            Case "1" : StopBits = System.IO.Ports.StopBits.One
            Case "2" : StopBits = System.IO.Ports.StopBits.Two
            Case Else : Throw New ArgumentException("Invalid stop bits")
        End Select
    End Sub

    ''' <summary>
    ''' Set Baudrate, parity, etc on serial port
    ''' </summary>
    Public Sub SetSettingsToSerialPort(ByVal serialPort As SerialPort)
        ' Only these four values are written; the port name, handshake and timeouts stay as they
        ' were.
        With serialPort
            .BaudRate = Me.BaudRate
            .DataBits = Me.DataBits
            .Parity = Me.Parity
            .StopBits = Me.StopBits
        End With
    End Sub
End Class

Public Class GPrinter

    ''' <summary>
    ''' Is the printer connected to this device (overall true of irrelevant)
    ''' </summary>
    Public IsLocal As Boolean

    ''' <summary>
    ''' Code of the printer on the remote device; for a local printer, LoadPrinter sets it to the
    ''' printer's own section number.
    ''' </summary>
    Public DistantPrinterCode As Short ' connected to distant device

    ''' <summary>
    ''' Path where LPT, com ... are
    ''' </summary>
    Public Connection As String


    Private _printerType As GPrinterType
    ''' <summary>
    ''' Type of printer
    ''' </summary>
    Public Property PrinterType() As GPrinterType
        Get
            Return _printerType
        End Get
        Set(ByVal value As GPrinterType)
            _printerType = value
        End Set
    End Property
    ''' <summary>
    ''' Type of printer (from database)
    ''' </summary>
    Public ReadOnly Property PrinterTypeCode() As GDeclaration.EPrinterType
        Get
            ' Requires PrinterType to be set, since it reads Code from the type object.
            Return _printerType.Code
        End Get
    End Property
    ''' <summary>
    ''' Param for thermal printer
    ''' </summary>
    Public Param As String = ""
    ''' <summary>
    ''' Printer name
    ''' </summary>
    Public PrinterName As String = ""
    ''' <summary>
    ''' Shift vertical/horizontal
    ''' </summary>
    Public dx As Short, dy As Short
    ''' <summary>
    ''' Baccode, card cut
    ''' </summary>
    Public cut As Short
    ''' <summary>
    ''' Common papers config for printer
    ''' </summary>
    Public Papers As New GCollectionGDevPaper

#Region "Common driver config"

    ''' <summary>
    ''' Printer Code
    ''' </summary>
    Public ReadOnly Property LocalPrinterCode() As Short
        Get
            ' 1-based position in the shared list, so the first printer is 1. A printer that is
            ' not in the list (never added, deleted, or left over after Reset) gives 0, and
            ' deleting an earlier printer lowers this code for every printer after it.
            Return CShort(_printers.IndexOf(Me) + 1)
        End Get
    End Property
    ''' <summary>
    ''' TimeOut and Retry are fixed values and are not read from configuration.
    ''' </summary>
    Public ReadOnly Property TimeOut() As Short
        Get
            Return 2
        End Get
    End Property
    Public ReadOnly Property Retry() As Short
        Get
            Return 3
        End Get
    End Property

#End Region

#Region "Static Access"

    ''' <summary>
    ''' Shared by all instances: LoadPrinters and Reset replace the list object, while AddNew and
    ''' Delete edit it in place.
    ''' </summary>
    Private Shared _printers As New List(Of GPrinter)

    ''' <param name="printercode">Printer code, 1 based</param>
    ''' <remarks></remarks>
    Public Shared Function GetPrinter(ByVal printercode As Integer) As GPrinter
        ' Converts the 1-based code to an index, so code 1 reads item 0, and code 0 or a code past
        ' the count returns Nothing instead of throwing.
        printercode -= 1
        If printercode < 0 Or printercode >= _printers.Count Then
            Return Nothing
        End If
        Return _printers(printercode)
    End Function

    Public Shared Function GetAllPrinters() As GPrinter()
        ' Returns an array copy, so later AddNew or Delete calls do not change an array already
        ' handed out.
        Return _printers.ToArray()
    End Function


#End Region

#Region "Class Properties"

    Public Sub Update(ByVal newParams As GPrinter)
        IsLocal = newParams.IsLocal
        DistantPrinterCode = newParams.DistantPrinterCode
        Connection = newParams.Connection
        PrinterType = newParams.PrinterType
        Param = newParams.Param
        PrinterName = newParams.PrinterName
        dx = newParams.dx
        dy = newParams.dy
        cut = newParams.cut
        ' Papers is replaced by a new collection rather than cleared. The source collection is
        ' read from index 1, and each entry is keyed by company code followed by the trimmed paper
        ' source code, the same key LoadPrinter builds.
        Papers = New GCollectionGDevPaper
        Dim i As Integer
        For i = 1 To newParams.Papers.Count
            Papers.Add(newParams.Papers.Item(i),
                       newParams.Papers.Item(i).CompanyCode.Value & Trim(CStr(newParams.Papers.Item(i).PaperSourceCode)),
                       Nothing, Nothing)
        Next i
    End Sub

    Public Overrides Function ToString() As String
        Return PrinterName
    End Function
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' Equality is reference identity, so two printers with identical settings differ unless
        ' they are the same object; the hash is the list position from LocalPrinterCode.
        If Not (TypeOf obj Is GPrinter) Then Return False
        Return Equals(DirectCast(obj, GPrinter))
    End Function
    Public Overloads Function Equals(ByVal value As GPrinter) As Boolean
        Return Me Is value
    End Function
    Public Overrides Function GetHashCode() As Integer
        Return LocalPrinterCode
    End Function

#End Region

    Public Sub Delete()
        ' References to this printer are purged from readers and support data before it leaves the
        ' list, and after removal it reports LocalPrinterCode 0.
        GReader.PurgePrinter(Me)
        GDevice.GDSupport.PurgePrinter(Me)
        _printers.Remove(Me)
    End Sub

    Public Sub AddNew()
        ' Appends to the list, so the new printer's code becomes the new list count.
        _printers.Add(Me)
    End Sub

    Public Sub New()
        ' New printers count as local until configuration says otherwise.
        Me.IsLocal = True
    End Sub

    ''' <summary>
    ''' Reset printer
    ''' </summary>
    Friend Shared Sub Reset()
        _printers = New List(Of GPrinter)
    End Sub

    ''' <summary>
    ''' Get the list of printers from config
    ''' </summary>
    Friend Shared Sub LoadPrinters(ByVal Config As GBasic.GConfig)
        _printers = GetAllPrintersFromConfig(Config)
    End Sub

    ''' <summary>
    ''' Get the list of all printers
    ''' </summary>
    Friend Shared Function GetAllPrintersFromConfig(ByVal Config As GBasic.GConfig) As List(Of GPrinter)
        Dim printers As New List(Of GPrinter)
        Dim numberOfPrinter As Short
        ' NumberOfPrinter defaults to 0, which gives an empty list; sections Printer1 to PrinterN
        ' are read in order.
        Config.ReadInteger("Device", "NumberOfPrinter", (0), numberOfPrinter)
        For idxprinter As Short = 1 To numberOfPrinter
            Dim printer = LoadPrinter(Config, idxprinter)
            ' A printer with an unknown type comes back as Nothing and is skipped, so positions
            ' can differ from section numbers: if Printer2 of three fails, Printer3 gets local
            ' code 2.
            If printer IsNot Nothing Then printers.Add(printer)
        Next idxprinter
        Return printers
    End Function

    ''' <summary>
    ''' Load printer from config
    ''' </summary>
    Private Shared Function LoadPrinter(ByVal Config As GBasic.GConfig,
                                          ByVal PrinterNumber As Short) As GPrinter

        Dim sTemp As String = ""
        Dim sValues As New GBasic.GBString
        Dim sPaper As String
        Dim lPos As Integer, lMinusPos As Integer
        Dim tmpPaper As GDevPaper
        Dim pPaper As New GBasic.GBString
        Dim printer = New GPrinter()

        '-- Read common config
        Dim prefix As String = "Printer" & CStr(PrinterNumber)
        Dim numericValue As Short
        ' Connection defaults to the local path. A value equal to it, ignoring case, marks the
        ' printer local and sets its distant code to its own section number. Otherwise the Printer
        ' key gives the remote code, defaulting to the current value, which is 0 on a new printer.
        Config.ReadString(prefix, "Connection", GBasicGBGlobal_definst.GB.GLocalPath, sTemp, False)
        printer.Connection = sTemp
        If printer.Connection.Equals(GBasicGBGlobal_definst.GB.GLocalPath, StringComparison.OrdinalIgnoreCase) Then
            printer.IsLocal = True
            printer.DistantPrinterCode = PrinterNumber
        Else
            printer.IsLocal = False
            Config.ReadInteger(prefix, "Printer", printer.DistantPrinterCode, numericValue)
            printer.DistantPrinterCode = numericValue
        End If
        Config.ReadInteger(prefix, "Type", CShort(0), numericValue)
        ' The Type number is mapped to a known printer type; an unknown number records an alert
        ' error with that number and the whole printer is skipped.
        printer.PrinterType = GPrinterType.GetKnownPrinterType(CType(numericValue, GDeclaration.EPrinterType))
        If printer.PrinterType Is Nothing Then
            GGlobal.GDevI.Error.InitWithString("Unknown PrinterType", GBasic.GDeclaration.EErrorLevel.Alert,
                                               "GPrinter", System.Reflection.MethodBase.GetCurrentMethod().ToString(),
                                               numericValue.ToString(), "",
                                               0, "")
            Return Nothing
        End If
        Config.ReadString(prefix, "Name", "", sTemp, False)
        printer.PrinterName = sTemp
        Config.ReadString(prefix, "Param", "", sTemp, False)
        printer.Param = sTemp
        Config.ReadInteger(prefix, "dx", CShort(0), numericValue)
        printer.dx = numericValue
        Config.ReadInteger(prefix, "dy", CShort(0), numericValue)
        printer.dy = numericValue
        ' cut defaults to -1 when absent, while the other numeric keys here default to 0.
        Config.ReadInteger(prefix, "cut", CShort(-1), numericValue)
        printer.cut = numericValue

        '-- Read paper config
        For Each source In printer.PrinterType.PrinterSources
            ' Each paper source of the printer type has its own key, PaperSource_ followed by the
            ' source's SQL form; when the read reports failure, that source gets no papers.
            Dim prefixSrc = "PaperSource_" & source.ToSQL()
            If Config.ReadString(prefix, prefixSrc, "", sTemp, False) Then
                Do
                    ' The value is a comma-separated list consumed from the front. Example:
                    ' "A-1,B-2" first takes "A-1" and leaves "B-2"; the next pass finds no comma,
                    ' takes "B-2", and the loop ends after it.
                    lPos = InStr(1, sTemp, ",")
                    If lPos = 0 Then
                        sPaper = sTemp
                    Else
                        sPaper = Left(sTemp, lPos - 1)
                        sTemp = Right(sTemp, Len(sTemp) - lPos)
                    End If
                    ' Each entry must contain "-". An entry without it is skipped.
                    lMinusPos = InStr(1, sPaper, "-")
                    ' Continue Do jumps to the Loop While test, so later entries are still read
                    ' unless this was the last one.
                    If lMinusPos = 0 Then Continue Do
                    tmpPaper = New GDevPaper()
                    ' Only the first "-" splits the entry and both parts are trimmed, so "A - 1-X"
                    ' gives company "A" and paper "1-X".
                    tmpPaper.CompanyCode.Value = Trim(Left(sPaper, lMinusPos - 1))
                    tmpPaper.PaperCode.Value = Trim(Right(sPaper, Len(sPaper) - lMinusPos))
                    tmpPaper.PaperSourceCode = source.Value
                    ' The key joins company code and source code without the paper code, the same
                    ' form Update rebuilds.
                    printer.Papers.Add(tmpPaper,
                       tmpPaper.CompanyCode.Value & Trim(CStr(tmpPaper.PaperSourceCode)),
                       Nothing, Nothing)

                Loop While Not lPos = 0
            End If
        Next source

        Return printer
    End Function


End Class

''' <summary>
''' This class provides common interface for GDevicePrint drivers
''' </summary>
Public MustInherit Class GPrinterDriver
    Implements IDisposable


    ''' <summary>
    ''' Each driver is tied to the one printer passed at construction, which is exposed through the
    ''' public Printer field.
    ''' </summary>
    Public Sub New(ByVal Printer As GPrinter)
        Me.Printer = Printer
    End Sub

    ''' <summary>
    ''' Get the printer object
    ''' </summary>
    Public Printer As GPrinter

    ''' <summary>
    ''' Init is call just after the resource manager has been created from the ressourcemanager
    ''' </summary>
    Public MustOverride Function Init(ByVal bBatch As Boolean, ByRef errorMsg As String) As Boolean
    Public MustOverride Function ConfigureAndTest() As Boolean
    ''' <summary>
    ''' Get the status of the driver,
    ''' On error, the status is automaticaly set to AnswerError
    ''' </summary>
    Public MustOverride Function GetStatus() As GDeclaration.ERequestStatus
    ''' <summary>
    ''' Edit and Cancel take the request being processed and report a request status, and Edit also
    ''' passes text back through StringToPrint.
    ''' </summary>
    Public MustOverride Function Edit(ByVal Request As GRequest, ByRef StringToPrint As String) As GDeclaration.ERequestStatus
    Public MustOverride Function Cancel(ByVal Request As GRequest) As GDeclaration.ERequestStatus

    ''' <summary>
    ''' Does nothing by default; drivers that keep their own configuration can override it.
    ''' </summary>
    Public Overridable Sub DeleteConfig()
    End Sub

    ''' <summary>
    ''' Each driver must supply its own Dispose, since this base holds only the Printer reference.
    ''' </summary>
    Public MustOverride Sub Dispose() Implements IDisposable.Dispose

End Class
