' Describes payment terminal plugins and loads them on demand: each description names an assembly
' file and a class, and the Terminal property loads that assembly and creates the ITerminal
' instance the first time it is read. The shared AllPlugins list is built once, from the built-in
' terminal followed by every *.plugin XML file in the PaymentTerminalPlugins folder under the
' local path. It keeps only the entries whose class could be instantiated. Descriptions are read
' and written with XmlSerializer, so only public read/write properties travel to the file. During
' plugin discovery, load and instantiation failures are written to a log file and the entry is
' dropped.
Imports SkiData.ElectronicPayment
Imports System.Xml.Serialization
Imports System.IO
Imports System.Reflection

Public Class GPaymentTerminal

#Region "Private"

    ''' <summary>
    ''' The value of each member is the message number passed by FindMsg to the lookup in the
    ''' terminal-selection dialog message group.
    ''' </summary>
    Private Enum ELabel
        PaymentModeUndefined
    End Enum

    Private Shared Function FindMsg(ByVal num As ELabel) As String
        Return GGlobal.MMessage.FindMessage(MsgBase.EMsgLng.PaymentTerminalSelectionDlg, num)
    End Function

#End Region

    Public Sub New()
    End Sub

#Region "Properties"

    Public Enum CommModeEnum
        Other
        Serial
        TCPIP
    End Enum

    ''' <summary>
    ''' Version of plugin
    ''' </summary>
    Public Property Version As String

    ''' <summary>
    ''' Description
    ''' </summary>
    Public Property Name As String

    ''' <summary>
    ''' Filename of the plugin assembly. 100% trust files in this assembly
    ''' </summary>
    Public Property AssemblyFilename As String

    ''' <summary>
    ''' Full classname in the plugin to implement
    ''' </summary>
    Public Property FullClassName As String

    ''' <summary>
    ''' Return full class name as Id (keep compatibility with config)
    ''' </summary>
    Public ReadOnly Property Id As String
        Get
            Return FullClassName
        End Get
    End Property

    ''' <summary>
    ''' Communication channel mode
    ''' </summary>
    Public Property CommunicationChannelMode As CommModeEnum

    ''' <summary>
    ''' Configured settings to communicate with terminal
    ''' </summary>
    Public Property Description As String

    ''' <summary>
    ''' Cache for the instantiated terminal, filled on the first successful read of Terminal and
    ''' reused afterwards, so the instance created while GetAllPlugins validates an entry is the one
    ''' callers get later.
    ''' </summary>
    Private _Terminal As ITerminal

    ''' <summary>
    ''' The terminal object as communcation interface (defined in FEL)
    ''' </summary>
    <XmlIgnore()> Public ReadOnly Property Terminal As ITerminal
        Get
            If _Terminal IsNot Nothing Then Return _Terminal
            ' If the assembly cannot be loaded, LoadFrom throws. If no type named FullClassName
            ' exists (matched ignoring case), CreateInstance returns Nothing, nothing is cached
            ' and the next read tries again. A type that does not implement ITerminal makes CType
            ' throw.
            Dim pluginassm = System.Reflection.Assembly.LoadFrom(AssemblyFilename)
            _Terminal = CType(pluginassm.CreateInstance(typename:=FullClassName, ignoreCase:=True), ITerminal)
            Return _Terminal
        End Get
    End Property

    ''' <summary>
    ''' Get the payment modes supported by terminal (default is all on terminal)
    ''' </summary>
    <XmlIgnore()> Public ReadOnly Property PaymentModes() As PaymentSelector()
        Get
            Dim Terminal = Me.Terminal
            Dim pModes As New System.Collections.Generic.List(Of PaymentSelector)
            ' A terminal that does not implement IPaymentSelector, or that returns no selectors,
            ' falls back to one selector with the localized "payment mode undefined" label and an
            ' empty second argument, so the array has at least one entry.
            Dim selectorInterface = TryCast(Terminal, IPaymentSelector)
            If selectorInterface IsNot Nothing Then
                For Each pModeConfig In selectorInterface.GetPaymentSelectors()
                    pModes.Add(pModeConfig)
                Next pModeConfig
            End If
            If pModes.Count > 0 Then Return pModes.ToArray()
            Return New PaymentSelector() {
                New PaymentSelector(FindMsg(ELabel.PaymentModeUndefined), "")
            }
        End Get
    End Property

    Public Sub Save(ByVal filename As String)
        Dim x As New XmlSerializer(GetType(GPaymentTerminal))
        ' FileMode.Create overwrites an existing file. The read-only Id and the XmlIgnore
        ' properties Terminal and PaymentModes are not written, and Load reads the same shape
        ' back.
        Dim o = New FileStream(filename, FileMode.Create)
        x.Serialize(o, Me)
        o.Close()
    End Sub

    Public Overrides Function ToString() As String
        ' _name is the backing field of the auto-implemented Name property, so this shows the
        ' description.
        Return _name
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim ObjAsPTP = TryCast(obj, GPaymentTerminal)
        If ObjAsPTP Is Nothing Then
            Return False
        End If
        ' Two descriptions are equal when their FullClassName values match, whatever their
        ' assembly file, and GetHashCode uses the same key so equal entries hash alike.
        Return ObjAsPTP.Id = Id
    End Function
    Public Overrides Function GetHashCode() As Integer
        Return Id.GetHashCode()
    End Function
#End Region

#Region "Static"

    Private Shared Sub Log(format As String, ByVal ParamArray params As Object())
        ' Every overload ends in the single-string Log; this one first fills String.Format
        ' placeholders from params.
        Log(String.Format(format, params))
    End Sub
    Private Shared Sub Log(ByVal message As String, ByVal info As String, ByVal ex As Exception)
        ' Example: message "Error loading plugin file", info "x.plugin" and an exception with an
        ' inner exception give "Error loading plugin file <x.plugin> : outer - inner".
        Dim messageEx = message & " <" & info & "> : " & ex.Message
        If ex.InnerException IsNot Nothing Then
            messageEx &= " - " & ex.InnerException.Message
        End If
        Log(messageEx)
    End Sub
    Private Shared Sub Log(ByVal message As String)
        ' The log object is created, initialized and reset once, on the first message logged;
        ' later messages reuse it.
        If _log Is Nothing Then
            _log = New GBasic.GLogFile()
            _log.Init("PaymentTerminalPlugins.log")
            _log.Reset()
        End If
        _log.Log(message, True, True)
    End Sub
    Private Shared _log As GBasic.GLogFile

    Private Shared _allPlugins As GPaymentTerminal()

    Public Shared ReadOnly Property AllPlugins() As GPaymentTerminal()
        Get
            ' Built on the first read and kept for the rest of the process; nothing in this class
            ' clears _allPlugins.
            If _allPlugins IsNot Nothing Then
                Return _allPlugins
            End If
            _allPlugins = GetAllPlugins()
            Return _allPlugins
        End Get
    End Property

    ''' <summary>
    ''' Get the builtin Ingenico/CDK (Concert) terminal
    ''' </summary>
    Public Shared ReadOnly Property ConcertPaymentTerminal() As GPaymentTerminal
        Get
            ' Returns a new description on each read, pointing at a DLL in the executable's folder
            ' and using serial communication; GetAllPlugins always puts it first.
            Return New GPaymentTerminal With {
                ._version = "1.0",
                ._name = "Ingenico/CKD (Concert 1.0)",
                ._assemblyFilename = IO.Path.Combine(GBasic.GGBasic.GetExePath(), "Skidata.ConcertPaymentTerminal.dll"),
                ._fullClassName = "Skidata.ConcertPaymentTerminal.ConcertTerminal",
                ._communicationChannelMode = CommModeEnum.Serial}
        End Get
    End Property


    Public Shared Function GetPlugin(ByVal id As String) As GPaymentTerminal
        ' Reading AllPlugins here loads every plugin on first use; the search returns the first
        ' entry whose Id matches, or Nothing.
        For Each plugin In AllPlugins
            If plugin.Id = id Then
                Return plugin
            End If
        Next
        Return Nothing
    End Function

    Private Shared Function GetAllPlugins() As GPaymentTerminal()
        Dim AllTerminals As New System.Collections.Generic.List(Of GPaymentTerminal)
        ' The built-in terminal goes in first, so if a plugin file declares the same class,
        ' GetPlugin finds the built-in entry before it.
        AllTerminals.Add(ConcertPaymentTerminal)
        AllTerminals.AddRange(LoadAllPlugins())
        '-- check that each class can be instanced
        Dim ValidTerminals As New System.Collections.Generic.List(Of GPaymentTerminal)
        ' Reading Terminal loads the assembly and creates the instance. A Nothing result or any
        ' exception is logged and drops the entry, and the kept entries keep their created
        ' instance cached.
        For Each terminaldef In AllTerminals.ToArray()
            Try
                Dim t = terminaldef.Terminal
                If t Is Nothing Then
                    Log("Error instancing terminal <" & terminaldef.AssemblyFilename & " / " & terminaldef.FullClassName & ">")
                    Continue For
                End If
            Catch ex As Exception
                Log("Error instancing terminal", terminaldef.AssemblyFilename & " / " & terminaldef.FullClassName, ex)
                Continue For
            End Try
            ValidTerminals.Add(terminaldef)
        Next terminaldef
        Return ValidTerminals.ToArray()
    End Function

    ''' <summary>
    ''' Load all plugins
    ''' </summary>
    Private Shared Function LoadAllPlugins() As System.Collections.Generic.List(Of GPaymentTerminal)
        Dim pluginDirectory = IO.Path.Combine(GBasicGBGlobal_definst.GB.GLocalPath, "PaymentTerminalPlugins")
        Dim listOfPlugins = New System.Collections.Generic.List(Of GPaymentTerminal)
        Dim filenames As String()
        Try
            ' A missing or unreadable folder makes GetFiles throw; this is logged and an empty
            ' list is returned, leaving only the built-in terminal.
            filenames = Directory.GetFiles(pluginDirectory, "*.plugin")
        Catch ex As Exception
            Log("No Plugins found", pluginDirectory, ex)
            Return listOfPlugins
        End Try
        For Each filename In filenames
            Dim plugin As GPaymentTerminal
            Try
                ' A file that does not deserialize as a GPaymentTerminal throws from Load; it is
                ' logged and skipped while the remaining files are still read.
                plugin = Load(filename)
            Catch ex As Exception
                Log("Error loading plugin file", filename, ex)
                Continue For
            End Try
            listOfPlugins.Add(plugin)
        Next

        Return listOfPlugins
    End Function

    Private Shared Function Load(ByVal filename As String) As GPaymentTerminal
        Dim paymentterminal As GPaymentTerminal
        ' Opened read-only; Using closes the stream even when Deserialize throws.
        Using o = New FileStream(filename, FileMode.Open, FileAccess.Read)
            Dim x As New XmlSerializer(GetType(GPaymentTerminal))
            paymentterminal = DirectCast(x.Deserialize(o), GPaymentTerminal)
            o.Close()
        End Using
        Return paymentterminal
    End Function

#End Region

End Class
