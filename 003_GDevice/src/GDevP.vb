' Keeps process-wide registries of device supports built from configuration sections, plus a
' wrapper for a pluggable fiscal device. Print and cancel supports each pair a company and support
' code with a printer and paper source; view supports pair them with a reader. LoadSupports and
' LoadViewSupports parse the numbered company sections and append to the shared lists. Find,
' GetAll and GetCompanies read those lists, SaveAll and Reset replace them, and PurgePrinter and
' PurgeReader remove entries. Loading never clears a list, so Reset must run before a reload or
' entries appear twice. GFiscalDevice creates its adapter on first use from a DLL and class named
' in an XML file, writes the adapter's events to the trace, and reads and writes its own settings
' section.
Option Explicit On
Option Strict On

Imports System.Collections.Generic
Imports GBasic
Imports GBasicCS

''' <summary>
''' Represents a GDevice support (a supported production of a supporting company for the application)
''' </summary>
Public Class GDSupport

	''' <summary>
	''' Shared by every caller in the process. LoadSupports appends to these lists, while SaveAll
	''' and Reset swap in new ones. GetAll returns ToArray copies, so arrays already handed out do
	''' not see later changes.
	''' </summary>
	Private Shared _printSupports As New List(Of GDSupport)
	Private Shared _cancelSupports As New List(Of GDSupport)

	Private _CompanyCode As String
	Public ReadOnly Property CompanyCode() As String
		Get
			Return _CompanyCode
		End Get
	End Property

	Private _SupportCode As String
	Public ReadOnly Property SupportCode() As String
		Get
			Return _SupportCode
		End Get
	End Property

	Private _Printer As GPrinter
	Public ReadOnly Property Printer() As GPrinter
		Get
			Return _Printer
		End Get
	End Property

	Private _PrinterSource As PrinterSource
	Public ReadOnly Property PrinterSource() As PrinterSource
		Get
			Return _PrinterSource
		End Get
	End Property

	''' <summary>
	''' Dereferences Printer directly, so it requires a printer. LoadSupports only builds supports
	''' whose printer lookup succeeded.
	''' </summary>
	Public ReadOnly Property PrinterCode() As Short
		Get
			Return Printer.LocalPrinterCode
		End Get
	End Property

	''' <summary>
	''' A support with no paper source reports EPSNone rather than Nothing.
	''' </summary>
	Public ReadOnly Property PaperSource() As GDeclaration.EPaperSource
		Get
			If (PrinterSource Is Nothing) Then
				Return GDeclaration.EPaperSource.EPSNone

			Else
				Return PrinterSource.Value
			End If
		End Get
	End Property

	''' <summary>
	''' Creates a new GDevice support object
	''' </summary>
	''' <param name="companyCode">GRTC data support company code (first field of the data support)</param>
	''' <param name="supportCode">GRTC data support code (second field of the data support)</param>
	''' <param name="printer">Related GPrinter object</param>
	''' <param name="printerSource">Related PrinterSource object</param>
	Public Sub New(ByVal companyCode As String, ByVal supportCode As String, ByVal printer As GPrinter, ByVal printerSource As PrinterSource)
		Me._CompanyCode = companyCode
		Me._SupportCode = supportCode
		Me._Printer = printer
		Me._PrinterSource = printerSource
	End Sub

	Public Overrides Function ToString() As String
		Return SupportCode
	End Function

	''' <summary>
	''' Returns the supports configured within the application given the support
	''' company and code
	''' </summary>
	''' <param name="CompanyCode">Support company code as read from the card</param>
	''' <param name="SupportCode">Support code as read from the card</param>
	''' <param name="type">Support type (Print or Cancel)</param>
	''' <returns>Corresponding configured support if any, Nothing elsewhere</returns>
	Public Overloads Shared Function Find(ByVal CompanyCode As String, ByVal SupportCode As String, ByVal type As GDeclaration.SupportTypeEnum) As GDSupport
		Dim support As GDSupport
		' Searches a snapshot of the selected list, and the first match wins, so a later duplicate
		' with the same codes is never returned. Any type other than Cancel searches the print
		' list.
		For Each support In GetAll(type)
			' Uses the non-short-circuit And, so both code comparisons are always evaluated.
			If support.CompanyCode = CompanyCode And _
			 support.SupportCode = SupportCode Then
				Return support
			End If
		Next
		Return Nothing
	End Function

	''' <summary>
	''' Gets or sets a flag to indicate whether the cancel supports
	''' need to be updated or not.
	''' </summary>
	Public Shared Property CancelSupportsNeedToBeUpdated() As Boolean

	''' <summary>
	''' Clears only the lists. CancelSupportsNeedToBeUpdated keeps its value.
	''' </summary>
	Public Shared Sub Reset()
		_printSupports = New List(Of GDSupport)
		_cancelSupports = New List(Of GDSupport)
	End Sub

	''' <summary>
	''' Matches on LocalPrinterCode, not object identity, so any support whose printer shares the
	''' code is removed. PurgeReader, by contrast, compares references.
	''' </summary>
	Public Shared Sub PurgePrinter(ByVal printer As GPrinter)

		Dim localCode As Integer = printer.LocalPrinterCode
		' Enumerates a ToArray copy so that Remove on the live list does not invalidate the loop.
		For Each deviceSupport As GDSupport In _printSupports.ToArray
			If deviceSupport.Printer.LocalPrinterCode = localCode Then
				_printSupports.Remove(deviceSupport)
			End If
		Next
		For Each deviceSupport As GDSupport In _cancelSupports.ToArray
			If deviceSupport.Printer.LocalPrinterCode = localCode Then
				_cancelSupports.Remove(deviceSupport)
			End If
		Next
	End Sub

	''' <summary>
	''' Copies the array into a new list, so later edits to the caller's array have no effect. Any
	''' type other than Cancel replaces the print list.
	''' </summary>
	Public Overloads Shared Sub SaveAll(ByVal supports() As GDSupport, ByVal type As GDeclaration.SupportTypeEnum)
		If type = GDeclaration.SupportTypeEnum.Cancel Then
			_cancelSupports = New List(Of GDSupport)(supports)
		Else
			_printSupports = New List(Of GDSupport)(supports)
		End If
	End Sub

	Public Overloads Shared Function GetAll(ByVal type As GDeclaration.SupportTypeEnum) As GDSupport()
		If type = GDeclaration.SupportTypeEnum.Cancel Then
			Return _cancelSupports.ToArray
		Else
			Return _printSupports.ToArray
		End If
	End Function

	''' <summary>
	''' Returns distinct company codes in first-seen order, print supports before cancel supports.
	''' Duplicates are detected by exact string equality.
	''' </summary>
	Friend Overloads Shared Function GetCompanies() As System.Collections.Specialized.StringCollection
		Dim companies As New System.Collections.Specialized.StringCollection

		For Each support As GDSupport In _printSupports
			If Not companies.Contains(support.CompanyCode) Then
				companies.Add(support.CompanyCode)
			End If
		Next

		For Each support As GDSupport In _cancelSupports
			If Not companies.Contains(support.CompanyCode) Then
				companies.Add(support.CompanyCode)
			End If
		Next

		Return companies
	End Function

	''' <summary>
	''' Each section's entry 0 supplies the company code, and entries 1 to n-1 have the form
	''' supportCode=printerCode,source. For example, entry A1=3,2 in section Company1 with entry 0
	''' value C7 becomes a support with company C7, code A1, printer 3 and paper source 2, provided
	''' both lookups succeed.
	''' </summary>
	Friend Overloads Shared Sub LoadSupports(ByVal config As GBasic.GConfig, ByVal type As GDeclaration.SupportTypeEnum)

		Dim Ok As Boolean
		Dim numberOfSupports As Short
		Dim i As Integer
		Dim label() As String
		Dim value() As String
		Dim sectionName As String
		Dim j As Integer
		Dim k As Integer
		Dim numberOfCompanies As Short
		Dim PrinterCode As Integer
		Dim foundPrinter As GPrinter, knownSource As PrinterSource
		Dim source As GDeclaration.EPaperSource

		Dim iComma As Short
		Dim support, sCode As String

		Dim dSupport As GDSupport

		' The result is ignored. A missing key leaves the count at 0, so no section is read. The
		' same Device/NumberOfCompany count drives the print, cancel and view sections.
		Ok = config.ReadInteger("Device", "NumberOfCompany", 0, numberOfCompanies)
		i = numberOfCompanies
		For j = 1 To i
			' For example, j = 2 gives CancelCompany2 for cancel supports and Company2 for print
			' supports.
			sectionName = CStr(IIf(type = GDeclaration.SupportTypeEnum.Cancel, "CancelCompany", "Company")) & CStr(j)
			Ok = config.ReadSection(sectionName, numberOfSupports, label, value)
			' Only a missing cancel section raises the flag. Nothing here sets it back to False,
			' so it stays True across later successful loads.
			If Not Ok And type = GDeclaration.SupportTypeEnum.Cancel Then
				CancelSupportsNeedToBeUpdated = True
			End If

			If Ok Then

				' Starts at 1 because entry 0 holds the company code. A section with one entry or
				' fewer yields no supports.
				For k = 1 To numberOfSupports - 1
					support = value(0)
					sCode = label(k)
					' InStr is 1-based. For 3,2 the comma is at position 2, so the printer code is
					' Mid(value, 1, 1) = 3 and the source is Mid(value, 3) = 2. A value without a
					' comma calls Mid with length -1, and non-numeric parts make CInt raise, so
					' neither case returns normally.
					iComma = CShort(InStr(1, value(k), ","))
					PrinterCode = CInt(Mid(value(k), 1, iComma - 1))
					source = CType(CInt(Mid(value(k), iComma + 1)), GDeclaration.EPaperSource)

					foundPrinter = GPrinter.GetPrinter(PrinterCode)
					knownSource = GDevice.PrinterSource.GetKnownPrinterSource(source)
					' Entries with an unknown printer or paper source are dropped without any
					' trace.
					If foundPrinter IsNot Nothing AndAlso knownSource IsNot Nothing Then
						dSupport = New GDSupport(support, sCode, foundPrinter, knownSource)
						If type = GDeclaration.SupportTypeEnum.Cancel Then
							_cancelSupports.Add(dSupport)
						Else
							_printSupports.Add(dSupport)
						End If
					End If
				Next
			End If
		Next
	End Sub
End Class
' Firmware update information
Public Class GFirmwareUpdate

	Private _filename As String
	Public ReadOnly Property Filename() As String
		Get
			Return _filename
		End Get
	End Property

	Private _name As String
	Public ReadOnly Property Name() As String
		Get
			Return _name
		End Get
	End Property

	Public Sub New(ByVal filename As String, ByVal name As String)
		Me._filename = filename
		Me._name = name
	End Sub

	Public Sub New(ByVal filename As String)
		Me._filename = filename
		' The single-argument form stores String.Empty, not Nothing, as the name.
		Me._name = String.Empty
	End Sub

End Class

''' <summary>
''' Represents a GDevice support for viewing (a supported reader of a supporting company for the application)
''' </summary>
Public Class GDSupportView
	''' <summary>
	''' Shared view registry, with the same replace and append rules as the print and cancel lists.
	''' </summary>
	Private Shared _viewSupports As New List(Of GDSupportView)

	Private _CompanyCode As String
	Public ReadOnly Property CompanyCode() As String
		Get
			Return _CompanyCode
		End Get
	End Property

	Private _SupportCode As String
	Public ReadOnly Property SupportCode() As String
		Get
			Return _SupportCode
		End Get
	End Property

	Private _Reader As GReader
	Public ReadOnly Property Reader() As GReader
		Get
			Return _Reader
		End Get
	End Property

	Private _ReaderSource As PrinterSource
	Public ReadOnly Property ReaderSource() As PrinterSource
		Get
			Return _ReaderSource
		End Get
	End Property

	Public ReadOnly Property ReaderCode() As Short
		Get
			' Requires a reader. LoadViewSupports only builds supports with a found reader.
			Return Reader.ReaderCode
		End Get
	End Property

	Public ReadOnly Property PaperSource() As GDeclaration.EPaperSource
		Get
			If ReaderSource Is Nothing Then
				Return GDeclaration.EPaperSource.EPSNone
			Else
				Return ReaderSource.Value
			End If
		End Get
	End Property

	''' <summary>
	''' Number of company(s) in config.ini
	''' </summary>
	Public NumberOfViewCompany As Short

	''' <summary>
	''' Creates a new GDevice support for viewing objet
	''' </summary>
	''' <param name="companyCode">GRTC data support company code (first field of the data support)</param>
	''' <param name="supportCode">GRTC data support code (second field of the data support)</param>
	''' <param name="reader">Related GReader object</param>
	''' <param name="readerSource">Related PrinterSource object</param>
	Public Sub New(ByVal companyCode As String, ByVal supportCode As String, ByVal reader As GReader, ByVal readerSource As PrinterSource)
		Me._CompanyCode = companyCode
		Me._SupportCode = supportCode
		Me._Reader = reader
		Me._ReaderSource = readerSource
	End Sub

	Public Overrides Function ToString() As String
		Return SupportCode
	End Function

	''' <summary>
	''' Appends without checking for duplicates. Adding the same codes twice leaves the later entry
	''' unreachable through Find.
	''' </summary>
	Public Sub AddNew()
		_viewSupports.Add(Me)
	End Sub

	Public Overloads Shared Sub SaveAll(ByVal supports() As GDSupportView)
		_viewSupports = New List(Of GDSupportView)(supports)
	End Sub

	Public Overloads Shared Function GetAll() As GDSupportView()
		Return _viewSupports.ToArray
	End Function

	Public Shared Sub Reset()
		_viewSupports = New List(Of GDSupportView)
	End Sub

	Public Shared Sub PurgeReader(ByVal reader As GReader)
		For Each deviceSupport As GDSupportView In _viewSupports.ToArray
			' Compares references, so a different GReader instance with the same code is not
			' purged.
			If deviceSupport.Reader Is reader Then
				_viewSupports.Remove(deviceSupport)
			End If
		Next
	End Sub

	''' <summary>
	''' Retrieves a GDevice support for viewing by code
	''' </summary>
	''' <param name="CompanyCode">GRTC data support company code (first field of the data support)</param>
	''' <param name="SupportCode">GRTC data support code (second field of the data support)</param>
	''' <returns>the Reader support object</returns>
	Public Shared Function Find(ByVal CompanyCode As String, ByVal SupportCode As String) As GDSupportView
		' Unlike GDSupport.Find, this walks the live list rather than a copy.
		For Each Support As GDSupportView In _viewSupports
			If Support.CompanyCode = CompanyCode And Support.SupportCode = SupportCode Then
				Return Support
			End If
		Next
		Return Nothing
	End Function

	''' <summary>
	''' Parses ViewCompanyN sections with the same entry layout and comma parsing as LoadSupports,
	''' but resolves the code to a reader. A missing section is simply skipped, and no flag is set.
	''' </summary>
	Friend Shared Sub LoadViewSupports(ByVal config As GBasic.GConfig)
		Dim Ok As Boolean
		Dim numberOfSupports As Short
		Dim i As Integer
		Dim label() As String
		Dim value() As String
		Dim sectionName As String
		Dim j As Integer
		Dim k As Integer
		Dim numberOfCompanies As Short
		Dim ReaderCode As Integer
		Dim foundReader As GReader, knownSource As PrinterSource
		Dim source As GDeclaration.EPaperSource

		Dim iComma As Short
		Dim support, sCode As String

		Dim Support2 As GDSupportView

		Ok = config.ReadInteger("Device", "NumberOfCompany", 0, numberOfCompanies)
		i = numberOfCompanies
		For j = 1 To i
			sectionName = "ViewCompany" & CStr(j)
			Ok = config.ReadSection(sectionName, numberOfSupports, label, value)
			If Ok Then
				For k = 1 To numberOfSupports - 1
					support = value(0)
					sCode = label(k)
					iComma = CShort(InStr(1, value(k), ","))
					ReaderCode = CInt(Mid(value(k), 1, iComma - 1))
					source = CType(CInt(Mid(value(k), iComma + 1)), GDeclaration.EPaperSource)

					foundReader = GReader.GetReader(ReaderCode)
					knownSource = PrinterSource.GetKnownPrinterSource(source)
					If foundReader IsNot Nothing AndAlso knownSource IsNot Nothing Then
						Support2 = New GDSupportView(support, sCode, foundReader, knownSource)
						_viewSupports.Add(Support2)
					End If
				Next
			End If
		Next
	End Sub

End Class
' Take the information from the configuration file
' to instantiate and initialize a fiscal device object
Public Class GFiscalDevice

	''' <summary>
	''' Used both as the INI section name and as the subfolder of the local path that holds the
	''' implementation.
	''' </summary>
	Private Const _fiscalDevice As String = "FiscalDevice"

	'Inits
	Private _trace As New GBasicCS.GTrace(TraceSourceEnum.FiscalDevice)
	Private _dllPath As String
	Private _className As String
	''' <summary>
	''' Stays Nothing until Init succeeds, and again after Destroy.
	''' </summary>
	Private _fiscalDeviceAdapter As SkiData.FiscalDevices.IFiscalDevice
	''' <summary>
	''' Set before loading is attempted, so a failed load is never retried, and Adapter keeps
	''' returning Nothing for this object's lifetime.
	''' </summary>
	Private _initDone As Boolean

	''' <summary>
	''' Filled by LoadConfig. IsEnabled reads Enabled from here, independently of whether an adapter
	''' could be created.
	''' </summary>
	Public Params As GFiscalDeviceParams

	''''' Properties '''''
	Public ReadOnly Property IsAvailable() As Boolean
		Get
			' Reads Adapter, so the first availability check triggers the DLL load.
			Return (Me.Adapter IsNot Nothing)
		End Get
	End Property
	Public ReadOnly Property IsEnabled() As Boolean
		Get
			Return Params.Enabled
		End Get
	End Property
	Public ReadOnly Property Adapter() As SkiData.FiscalDevices.IFiscalDevice
		Get
			Init()
			Return _fiscalDeviceAdapter
		End Get
	End Property

	''''' Private functions '''''
	Private Sub Init()
		If _initDone Then
			Return
		End If
		_initDone = True

		' Get implementation path from the local path
		Dim implementationPath As String = System.IO.Path.Combine(UpgradeSupport.GBasicGBGlobal_definst.GB.GLocalPath, _fiscalDevice)
		' Read information on dll and class name
		If Not GetImplementationNames(implementationPath, _dllPath, _className) Then
			Exit Sub
		End If

		' Create the object instance
		If Not CreateFiscalDevice() Then
			Exit Sub
		End If

	End Sub

	Friend Sub LoadConfig(ByVal config As GBasic.GConfig)
		' Return values are ignored. Missing keys fall back to False and empty strings, and Trim
		' strips surrounding spaces from the stored channel and id.
		config.ReadBoolean(_fiscalDevice, "Enabled", False, Params.Enabled)
		Dim channel As String = Nothing
		config.ReadString(_fiscalDevice, "CommunicationChannel", "", channel)
		Me.Params.CommunicationChannel = Trim(channel)
		Dim id As String = Nothing
		config.ReadString(_fiscalDevice, "DeviceId", "", id)
		Me.Params.DeviceId = Trim(id)
	End Sub

	''' <summary>
	''' Only builds INI text in the format LoadConfig reads, with Enabled as 1 or 0. Writing it
	''' anywhere is left to the caller.
	''' </summary>
	Friend Function SaveConfig() As String
		Dim sb As New System.Text.StringBuilder
		sb.AppendLine("[FiscalDevice]")
		sb.AppendLine("Enabled=" & CStr(IIf(Me.Params.Enabled, "1", "0")))
		sb.AppendLine("CommunicationChannel=" & Me.Params.CommunicationChannel)
		sb.AppendLine("DeviceId=" & Me.Params.DeviceId)
		Return sb.ToString
	End Function

	Private Function CreateFiscalDevice() As Boolean
		Dim fiscalDevice As Object = Nothing
		Try
			' Loads the assembly from the resolved path and creates the named type. Any failure is
			' traced with the exception text and reported as False, leaving the adapter Nothing.
			Dim h As System.Runtime.Remoting.ObjectHandle = Activator.CreateInstanceFrom(_dllPath, _className)
			fiscalDevice = h.Unwrap
			_trace.Print(GBasicCS.TraceLevel.Info, "Instantiating object '{0}' from '{1}'.", _className, _dllPath)
		Catch ex As Exception
			_trace.Print(GBasicCS.TraceLevel.Err, "Error instantiating fiscal device object '{0}'/'{1}' : {2}", _dllPath, _className, ex.ToString)
			Return False
		End Try

		' An instance that does not implement the interface is discarded, and the failure is
		' traced.
		_fiscalDeviceAdapter = TryCast(fiscalDevice, SkiData.FiscalDevices.IFiscalDevice)
		If _fiscalDeviceAdapter Is Nothing Then
			_trace.Print(GBasicCS.TraceLevel.Err, "Error: object '{0}'/'{1}' does not implement IFiscalDevice", _dllPath, _className)
			Return False
		End If
		' These six subscriptions route adapter events into the trace. Destroy detaches the same
		' six.
		AddHandler _fiscalDeviceAdapter.Trace, AddressOf FiscalDevice_Trace
		AddHandler _fiscalDeviceAdapter.DeviceStateChanged, AddressOf FiscalDevice_DeviceStateChanged
		AddHandler _fiscalDeviceAdapter.ErrorCleared, AddressOf FiscalDevice_ErrorCleared
		AddHandler _fiscalDeviceAdapter.ErrorOccurred, AddressOf FiscalDevice_ErrorOccurred
		AddHandler _fiscalDeviceAdapter.IrregularityDetected, AddressOf FiscalDevice_IrregularityDetected
		AddHandler _fiscalDeviceAdapter.Journalize, AddressOf FiscalDevice_Journalize

		Return True
	End Function

	Public Sub Destroy()
		If _fiscalDeviceAdapter IsNot Nothing Then
			RemoveHandler _fiscalDeviceAdapter.Trace, AddressOf FiscalDevice_Trace
			RemoveHandler _fiscalDeviceAdapter.DeviceStateChanged, AddressOf FiscalDevice_DeviceStateChanged
			RemoveHandler _fiscalDeviceAdapter.ErrorCleared, AddressOf FiscalDevice_ErrorCleared
			RemoveHandler _fiscalDeviceAdapter.ErrorOccurred, AddressOf FiscalDevice_ErrorOccurred
			RemoveHandler _fiscalDeviceAdapter.IrregularityDetected, AddressOf FiscalDevice_IrregularityDetected
			RemoveHandler _fiscalDeviceAdapter.Journalize, AddressOf FiscalDevice_Journalize
			DirectCast(_fiscalDeviceAdapter, IDisposable).Dispose()
			' Because _initDone remains True, Adapter does not recreate the device after Destroy.
			_fiscalDeviceAdapter = Nothing
		End If
		_trace.Print(GBasicCS.TraceLevel.Info, "Destroy FiscalDevice")
	End Sub

	''' <summary>
	''' Every adapter notification, errors included, is logged at Info level. Nothing else reacts to
	''' them.
	''' </summary>
	Private Sub FiscalDevice_Journalize(ByVal sender As Object, ByVal e As SkiData.FiscalDevices.JournalizeEventArgs)
		If e IsNot Nothing Then
			_trace.Print(GBasicCS.TraceLevel.Info, "FiscalDevice_Journalize: Data=""{0}"".", e.ToExtendedString)
		End If
	End Sub

	Private Sub FiscalDevice_IrregularityDetected(ByVal sender As Object, ByVal e As SkiData.FiscalDevices.IrregularityDetectedEventArgs)
		If e IsNot Nothing Then
			_trace.Print(GBasicCS.TraceLevel.Info, "FiscalDevice_IrregularityDetected: Data=""{0}"".", e.ToExtendedString)
		End If
	End Sub

	Private Sub FiscalDevice_ErrorOccurred(ByVal sender As Object, ByVal e As SkiData.FiscalDevices.ErrorOccurredEventArgs)
		If e IsNot Nothing Then
			_trace.Print(GBasicCS.TraceLevel.Info, "FiscalDevice_ErrorOccurred: Data=""{0}"".", e.ToExtendedString)
		End If
	End Sub

	Private Sub FiscalDevice_ErrorCleared(ByVal sender As Object, ByVal e As SkiData.FiscalDevices.ErrorClearedEventArgs)
		If e IsNot Nothing Then
			_trace.Print(GBasicCS.TraceLevel.Info, "FiscalDevice_ErrorCleared: Data=""{0}"".", e.ToExtendedString)
		End If
	End Sub

	Private Sub FiscalDevice_DeviceStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		If e IsNot Nothing Then
			_trace.Print(GBasicCS.TraceLevel.Info, "FiscalDevice_DeviceStateChanged.")
		End If
	End Sub

	Private Sub FiscalDevice_Trace(ByVal sender As Object, ByVal e As SkiData.FiscalDevices.TraceEventArgs)
		If e Is Nothing Then
			Return
		End If

		Dim sbLog As New System.Text.StringBuilder
		sbLog.Append("FiscalDevice_Trace: ")
		sbLog.Append(e.Message)
		' Keeps the adapter's own trace level instead of forcing Info.
		_trace.Print(e.Level, sbLog.ToString)
	End Sub

	''' <summary>
	''' Expects XML like
	''' &lt;FiscalDevice&gt;&lt;DllName&gt;X.dll&lt;/DllName&gt;&lt;ClassName&gt;Ns.Type&lt;/ClassName&gt;&lt;/FiscalDevice&gt;.
	''' The //FiscalDevice query takes the first such element at any depth. A repeated child
	''' overwrites the earlier value, so the last one wins, and any other child only produces a
	''' warning.
	''' </summary>
	Private Function GetImplementationNames(ByVal implementationPath As String, ByRef dllName As String, ByRef className As String) As Boolean
		' Action: reads the 'SkiData.FiscalDevice.xml' file to determine
		'   the associated dll and class names.

		' Get path to xml file and check it exists
		Dim xmlPath As String = System.IO.Path.Combine(implementationPath, "SkiData.FiscalDevice.xml")
		If Not System.IO.File.Exists(xmlPath) Then
			_trace.Print(GBasicCS.TraceLevel.Info, "Implementation file not found (" & xmlPath & ")")
			Return False
		End If

		' Load config file
		dllName = ""
		' Both outputs are reset here, so a file lacking either element fails the check below.
		className = ""
		Dim settings As New System.Xml.XmlReaderSettings
		' DTDs are skipped and no resolver is set, so parsing never fetches external resources.
		settings.DtdProcessing = System.Xml.DtdProcessing.Ignore
		settings.XmlResolver = Nothing
		Using fileReader As System.IO.StreamReader = System.IO.File.OpenText(xmlPath)
			Using xmlReader As System.Xml.XmlReader = System.Xml.XmlReader.Create(fileReader, settings)

				Dim xpathDoc As New System.Xml.XPath.XPathDocument(xmlReader)
				Dim Iterator As System.Xml.XPath.XPathNodeIterator = xpathDoc.CreateNavigator().Select("//FiscalDevice")
				If Iterator.MoveNext Then
					Dim nodes As System.Xml.XPath.XPathNodeIterator = Iterator.Current.SelectChildren(System.Xml.XPath.XPathNodeType.Element)
					While nodes.MoveNext
						Dim n As System.Xml.XPath.XPathNavigator = nodes.Current
						Select Case n.Name
							Case "DllName"
								dllName = n.Value
							Case "ClassName"
								className = n.Value
							Case Else
								_trace.Print(GBasicCS.TraceLevel.Warn, "Unsupported element <{0}> in XML file {1}", n.Name, xmlPath)
						End Select
					End While
				Else
					_trace.Print(GBasicCS.TraceLevel.Err, "Root element 'FiscalDevice' not found within XML file <{0}>", xmlPath)
					Return False
				End If
			End Using
		End Using

		' Check values
		If String.IsNullOrEmpty(dllName) OrElse String.IsNullOrEmpty(className) Then
			_trace.Print(GBasicCS.TraceLevel.Err, "Missing values in  XML file <{0}> : dll <{1}> - class <{2}>", xmlPath, dllName, className)
			Return False
		End If

		' Complete dll path if necessary
		If Not dllName.Contains(System.IO.Path.DirectorySeparatorChar) Then
			dllName = System.IO.Path.Combine(implementationPath, dllName)
		End If

		Return True
	End Function

End Class
