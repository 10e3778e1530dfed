Imports GBasic
Imports GKDLibBasicServicesDotNET

Imports SkiData.ElectronicPayment_Interface

''' <summary>
''' Représente un lecteur conncecté à une caisse
''' </summary>
''' <remarks></remarks>
Public Class GReader

    ''' <summary>Le type de lecteur</summary>
    Dim _readerType As GReaderType

    ''' <summary>Uniquement si le lecteur est sur printer, pour identifier l'imprimante</summary>
    Dim _printer As GPrinter
    ''' <summary>Uniquement pour le TC42</summary>
    Dim _paramTC42 As String

    Public TimeOut As Short
    Public Swalling As Boolean

    ''' <summary>
    ''' Référencemnt dynamique pendant l'exécution, uniquement pour le serveur
    ''' </summary>
    Public ReaderDriver As GReaderDriver

    Private Shared _readers As New List(Of GReader)


    ''' <summary>
    ''' Retourne le nom le plus intelligent possible : c'est à dire, s'il s'agit du printer, le nom du printer,
    ''' ou sinon le type de lecteur.
    ''' </summary>
    Public ReadOnly Property ReaderName As String

        Get
            If Me.ReaderType.Code = GDeclaration.EReaderType.ERDPrinter Then
                Return Me.Printer.PrinterName
            Else
                Return Me.ReaderType.Label
            End If
        End Get

    End Property

    ''' <summary>
    ''' Retourne le code maximisé par lequel ce objet est exposé à l'extérieur de l'assembly.
    ''' </summary>
    Public ReadOnly Property ReaderCode As Short
        Get
            ' The code is the reader's 1-based position in the shared list, so it shifts when
            ' an earlier reader is deleted or the list is reset. A reader that is not in the
            ' list gets 0, since IndexOf returns -1.
            Return CShort(_readers.IndexOf(Me) + 1)
        End Get
    End Property

    ''' <summary>
    ''' Retourne le type de lecteur
    ''' </summary>

    Public ReadOnly Property ReaderType As GReaderType
        Get
            Return _readerType
        End Get
    End Property

    ''' <summary>
    ''' Retourne "true" si ce périphérique supporte les fonctionnalité de lecture de carte.
    ''' </summary>
    ''' 

    Public ReadOnly Property CanReadPermission As Boolean
        Get

            ' TC42 readers report False here.
            Select Case Me.ReaderType.Code

                Case GDeclaration.EReaderType.ERDBarCode
                    Return True

                Case GDeclaration.EReaderType.ERDPrinter
                    Return True

                Case Else
                    Return False

            End Select

        End Get
    End Property

    ''' <summary>
    ''' Retourne la chaine "param" à envoyer au serveur
    ''' </summary>
    ''' 
    Friend ReadOnly Property Param As String
        Get
            Select Case Me.ReaderType.Code

                Case GDeclaration.EReaderType.ERDBarCode
                    Return "KB"

                Case GDeclaration.EReaderType.ERDPrinter
                    ' This gives the same "Printer,n" form that LoadReader parses back.
                    Return "Printer," & CInt(Me.Printer.LocalPrinterCode)

                Case GDeclaration.EReaderType.ERDTC42
                    Return Me.ParamTC42

                Case Else
                    ' Barcode, printer and TC42 have their own strings; any other type sends
                    ' an empty string.
                    Return ""

            End Select
        End Get
    End Property

    ''' <summary>
    ''' Configure ce lecteur en lecteur clavier
    ''' </summary>
    ''' 

    Public Sub SetReaderBarCode()
        _readerType = GReaderType.GetKnownReaderType(GDeclaration.EReaderType.ERDBarCode)
    End Sub

    ''' <summary>
    ''' Configure ce lecteur en lecteur TC42
    ''' </summary>
    ''' 

    Public Sub SetReaderTC42(param As String)
        _readerType = GReaderType.GetKnownReaderType(GDeclaration.EReaderType.ERDTC42)
        _paramTC42 = param
    End Sub

    ''' <summary>
    ''' Configure ce lecteur en lecteur "embossage sur imprimante"
    ''' </summary>
    ''' 
    Public Sub SetReaderPrinter(printer As GPrinter)
        _readerType = GReaderType.GetKnownReaderType(GDeclaration.EReaderType.ERDPrinter)
        _printer = printer
    End Sub

    ''' <summary>
    ''' Uniquement pour le TC42
    ''' </summary>
    ''' 
    Public ReadOnly Property ParamTC42 As String
        Get
            Return _paramTC42
        End Get
    End Property

    ''' <summary>
    ''' Retourne l'imprimante associée si ReaderType = ERDPrinter
    ''' </summary>
    ''' 
    Public ReadOnly Property Printer As GPrinter
        Get
            Return _printer
        End Get
    End Property

    ''' <summary>
    ''' Ajoute un nouveau lecteur dans la collections
    ''' </summary>
    Public Sub AddNew()
        _readers.Add(Me)
    End Sub

    ''' <summary>
    ''' Supprime du module l'objet demandé
    ''' </summary>
    ''' 
    Public Sub Delete()

        ' The view is purged while the reader is still in the list, so its ReaderCode still
        ' gives its old position during the purge.
        GDSupportView.PurgeReader(Me)
        _readers.Remove(Me)

    End Sub

    ''' <summary>
    ''' Met à jour les propriétés de ce lecteur
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Update(newParams As GReader) As Boolean

        ' This copies the private fields of the other instance. ReaderDriver is not copied, so
        ' the current driver stays attached. The result is always True.
        With newParams
            _readerType = ._readerType
            _paramTC42 = ._paramTC42
            _printer = ._printer
            Me.TimeOut = .TimeOut
            Me.Swalling = .Swalling
        End With

        Return True
    End Function

    ''' <summary>
    ''' Cette fonction libère les ressources allouées avant que l'objet "driver" ne soit détruit par le GC
    ''' Attention le driver est encore valable car la destruction effective par le GC n'aura pas forcément
    ''' lieu de suite: il est donc possible de ré-utiliser ce driver... ce devrait arriver au prochain REFRESH.
    ''' </summary>
    ''' 
    Public Sub DisposeDriver()
        ' The reference is cleared after Dispose, so a second call does nothing.
        If (ReaderDriver Is Nothing = False) Then
            ReaderDriver.Dispose()
            ReaderDriver = Nothing
        End If
    End Sub

    Public Overrides Function ToString() As String
        Return Me.ReaderName
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        If (TypeOf obj Is GReader) = False Then Return False
        Return Me.Equals(CType(obj, GReader))
    End Function

    Public Overloads Function Equals(value As GReader) As Boolean
        ' Equality is identity. Update changes the fields but keeps the same object, so an
        ' updated reader still equals itself.
        Return Me Is value
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' The hash follows identity, like Equals, so it stays the same when the reader's
        ' position in the shared list changes.
        Return MyBase.GetHashCode()
    End Function
    ''' <summary>
    ''' réinitialise complètement la collection
    ''' </summary>
    ''' 
    Friend Shared Sub Reset()

        _readers = New List(Of GReader)

    End Sub

    ''' <summary>
    ''' Charge les lecteurs
    ''' </summary>
    Friend Shared Sub LoadAllReaders(config As GConfig)

        Dim nbReader As Short
        Dim read As GReader

        ' The list is replaced before loading, so a reload does not keep the earlier readers.
        ' Their drivers are not disposed here.
        Reset()

        ' If NumberOfReader is absent, the count is 0 and no reader is loaded.
        config.ReadInteger("Device", "NumberOfReader", 0, nbReader)

        For i As Short = 1 To nbReader
            read = GReader.LoadReader(config, i)
            If (read Is Nothing) = False Then
                _readers.Add(read)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Charge dans la conf la définition du lecteur désigné
    ''' </summary>
    Private Shared Function LoadReader(config As GConfig, readerCode As Short) As GReader

        Dim Read As New GReader
        Dim strParamTC42 As String = ""
        Dim type As Short
        Dim p As String

        Dim drType As GReaderType
        Dim printer As GPrinter

        Dim n As Integer

        Dim sectionName As String = "Reader" & CStr(readerCode)

        config.ReadInteger(sectionName, "Type", 0, type)

        drType = GReaderType.GetKnownReaderType(CType(type, GDeclaration.EReaderType))

        ' An unknown type code drops the reader. Later readers then move up: if Reader2 is
        ' dropped, Reader3 gets ReaderCode 2.
        If (drType Is Nothing) Then Return Nothing

        p = ""
        config.ReadString(sectionName, "Param", "", p, False)

        Select Case drType.Code
            Case GDeclaration.EReaderType.ERDBarCode
                Read.SetReaderBarCode()

            Case GDeclaration.EReaderType.ERDTC42
                Read.SetReaderTC42(p)

            Case GDeclaration.EReaderType.ERDPrinter
                ' p est une chaine "Printer,1"
                Try
                    ' This parses the second comma-separated field: "Printer,1" gives n = 1. A
                    ' missing field or a non-numeric value makes the parse throw, and the
                    ' reader is skipped.
                    n = Integer.Parse(p.Split(","c)(1))
                Catch
                    Return Nothing
                End Try

                printer = GPrinter.GetPrinter(n)
                ' An unknown printer number also drops the reader, so every loaded printer
                ' reader has a Printer.
                If printer Is Nothing Then Return Nothing

                Read.SetReaderPrinter(printer)

        End Select

        ' The timeout defaults to 10 when the key is absent.
        config.ReadInteger(sectionName, "TimeOut", 10, Read.TimeOut)
        ' The type variable is reused here. Only a stored value of 1 turns swallowing on.
        config.ReadInteger(sectionName, "Swalling", 0, type)
        Read.Swalling = type = 1

        Return Read

    End Function

    ''' <summary>
    ''' Retourne tous les lecteurs
    ''' </summary>
    Public Shared Function GetAllReaders() As GReader()
        Return _readers.ToArray
    End Function

    ''' <summary>
    ''' Retourne le lecteur désigné, ou Nohing s'il n'existe pas.
    ''' </summary>
    Public Shared Function GetReader(readercode As Integer) As GReader

        ' Codes are 1-based like ReaderCode: code 1 gives index 0. Zero, negative or
        ' past-the-end codes give Nothing.
        readercode -= 1
        If readercode < 0 Or readercode >= _readers.Count Then Return Nothing

        Return _readers(readercode)

    End Function

    ''' <summary>
    ''' Retourne le premier lecteur utilisant l'imprimante spécifiée, ou Nothing.
    ''' </summary>
    Public Shared Function GetFirstReaderWithPrinter(printer As GPrinter) As GReader

        For Each R As GReader In _readers
            If R.ReaderType.Code = GDeclaration.EReaderType.ERDPrinter Then
                If R.Printer.Equals(printer) Then Return R
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Supprime de la config toute référence pointant vers l'imprimante désignée
    ''' </summary>
    ''' 
    Public Shared Sub PurgePrinter(printer As GPrinter)

        ' This loops over a snapshot because Delete removes from _readers. Enumerating the
        ' live list while removing would throw InvalidOperationException.
        For Each R As GReader In _readers.ToArray()
            If R.ReaderType.Code = GDeclaration.EReaderType.ERDPrinter Then
                ' This matches by reference, whereas GetFirstReaderWithPrinter matches with
                ' GPrinter.Equals.
                If R.Printer Is printer Then
                    R.Delete()
                End If
            End If
        Next

    End Sub

End Class

''' <summary>
''' Vue applicative sur un lecteur
''' </summary>
Public MustInherit Class GReaderDriver
    Implements IDisposable

    Public MustOverride Function Init(Reader As GReader) As Boolean
    Public MustOverride Function InsertCard(PaperSource As GDeclaration.EPaperSource) As Boolean
    Public MustOverride Function EjectCard(PaperSource As GDeclaration.EPaperSource) As Boolean
    Public MustOverride Function FollowEjectCard(PaperSource As GDeclaration.EPaperSource) As Boolean
    Public MustOverride Function ReadCard(PaperSource As GDeclaration.EPaperSource, ByRef strData As String, ByRef SerialNumber As String, bWithEject As Boolean) As Boolean
    Public MustOverride Function WriteCard(PaperSource As GDeclaration.EPaperSource, strData As String, ByRef SerialNumber As String, bWithEject As Boolean) As Boolean
    Public MustOverride Function InputReader(Messages As Collection, ByRef value As String) As Boolean
    Public MustOverride Function DisplayReader(Messages As Collection) As Boolean
    Public MustOverride Function ConfigureAndTest() As Boolean
    Public MustOverride Sub Dispose() Implements IDisposable.Dispose

End Class

''' <summary>
''' Représente un type de lecteur connu
''' </summary>
Public Class GReaderType

    Private _Code As GDeclaration.EReaderType
    Private _Label As String
    Private _Speed As Integer
    Private _LongWord As Short
    Private _Parity As Char
    Private _StopBit As Short
    Private _ConnectType As GDeclaration.EConnectType
    Private _CardSupport As GDeclaration.ECardSupportType
    Private _TimeOut As Short
    Private _Swalling As Boolean
    Private _AvailConnectTypes As Short

    Private Shared _readerTypes As New List(Of GReaderType)

    ''' <summary>
    ''' Empêche la création par un myClient
    ''' </summary>
    ''' 
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Retourne le code de ce type de lecteur
    ''' </summary>
    Public ReadOnly Property Code As GDeclaration.EReaderType
        Get
            Return _Code
        End Get
    End Property

    ''' <summary>
    ''' Retourne le libellé de ce type de lecteur
    ''' </summary>
    Public ReadOnly Property Label As String
        Get
            Return _Label
        End Get
    End Property

    Public ReadOnly Property Speed As Integer
        Get
            Return _Speed
        End Get
    End Property

    Public ReadOnly Property LongWord As Short
        Get
            Return _LongWord
        End Get
    End Property

    Public ReadOnly Property Parity As Char
        Get
            Return _Parity
        End Get
    End Property

    Public ReadOnly Property StopBit As Short
        Get
            Return _StopBit
        End Get
    End Property

    Public ReadOnly Property ConnectType As GDeclaration.EConnectType
        Get
            Return _ConnectType
        End Get
    End Property
    Public ReadOnly Property CardSupport As GDeclaration.ECardSupportType
        Get
            Return _CardSupport
        End Get
    End Property

    Public ReadOnly Property TimeOut As Short
        Get
            Return _TimeOut
        End Get
    End Property

    Public ReadOnly Property Swalling As Boolean
        Get
            Return _Swalling
        End Get
    End Property

    Public ReadOnly Property AvailConnectTypes As Short
        Get
            Return _AvailConnectTypes
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return Me.Label
    End Function

    ''' <summary>
    ''' Initialise la collections de "types de lecteurs connus"
    ''' </summary>
    Public Shared Sub Init()

        ' GetKnownReaderType searches only this list, so Init must run before readers are
        ' loaded. Otherwise every reader is dropped. Calling Init again appends duplicates,
        ' and lookups return the first match.
        AddNewReaderType(GDeclaration.EReaderType.ERDBarCode, 9600, 8, "N"c, CShort(1), GDeclaration.EConnectType.ECRS232, GDeclaration.ECardSupportType.ECSTNone, False, 10, 2)
        AddNewReaderType(GDeclaration.EReaderType.ERDTC42, 9600, 8, "N"c, CShort(1), GDeclaration.EConnectType.ECRS422, GDeclaration.ECardSupportType.ECSTFullSupport, False, 10, 16)
        AddNewReaderType(GDeclaration.EReaderType.ERDPrinter, 9600, 8, "N"c, CShort(1), GDeclaration.EConnectType.EFiscal, GDeclaration.ECardSupportType.ECSTNoPlasticCard, False, 10, 64)

    End Sub

    Private Shared Sub AddNewReaderType(Code As GDeclaration.EReaderType, Speed As Integer, LongWord As Short, Parity As Char, StopBit As Short, ConnectType As GDeclaration.EConnectType, CardSupport As GDeclaration.ECardSupportType, ByRef Swalling As Boolean, TimeOut As Short, AvailConnectTypes As Short)

        Dim r As New GReaderType

        r._Code = Code
        r._Label = MMessage.FindMessage(6, CShort(Code))
        r._Speed = Speed
        r._LongWord = LongWord
        r._Parity = Parity
        r._StopBit = StopBit
        r._ConnectType = ConnectType
        r._CardSupport = CardSupport
        r._Swalling = Swalling
        r._TimeOut = TimeOut
        r._AvailConnectTypes = AvailConnectTypes

        _readerTypes.Add(r)
    End Sub

    ''' <summary>
    ''' Retourne le type de lecteur désigné par Code, ou Nohthing si la valeur demandée n'est pas connue.
    ''' </summary>
    ''' 
    Public Shared Function GetKnownReaderType(value As GDeclaration.EReaderType) As GReaderType

        For Each t As GReaderType In _readerTypes
            ' The first entry with the code wins.
            If (t.Code = value) Then Return t
        Next

        Return Nothing

    End Function


End Class

''' <summary>
''' Représente le payment terminal d'un point de vente
''' </summary>
''' 
Public Class GPT
    ''' <summary>
    ''' Payment Terminal utulisé
    ''' </summary>
    Private mvarPTCode As String
    ''' <summary>
    ''' Param automatique renvoyé par le serveur.
    ''' </summary>
    Private mvarParam As String
    Private mvarAutomatic As Boolean
    Private mvarWait As Boolean = True
    Private mvarQuestion As Boolean
    ''' <summary>
    ''' Liste les modes de paiement permis par ce PT
    ''' </summary>
    Private mvarPaymentLinks As New List(Of GPTLink)

    Private Shared mvarPT As New GPT

    ''' <summary>
    ''' Payment Terminal utulisé
    ''' </summary>
    Public Property PTCode() As String
        Get
            Return mvarPTCode
        End Get
        Set(ByVal pCode As String)
            mvarPTCode = pCode
        End Set
    End Property

    ''' <summary>
    ''' Payment Terminal utulisé
    ''' </summary>
    Public ReadOnly Property PaymentTerminal() As GPaymentTerminal
        Get
            ' The plugin is looked up from PTCode on every access, so a change of PTCode takes
            ' effect on the next read.
            Return GPaymentTerminal.GetPlugin(PTCode)
        End Get
    End Property

    ''' <summary>
    ''' Param automatique renvoyé par le serveur.
    ''' </summary>
    Public Property Param() As String
        Get
            Param = mvarParam
        End Get
        Set(ByVal pParam As String)
            mvarParam = pParam
        End Set
    End Property

    Public Property Question() As Boolean
        Get
            Question = mvarQuestion
        End Get
        Set(ByVal pQuestion As Boolean)
            mvarQuestion = pQuestion
        End Set
    End Property

    Public Property Automatic() As Boolean
        Get
            Automatic = mvarAutomatic
        End Get
        Set(ByVal pAutomatic As Boolean)
            mvarAutomatic = pAutomatic
        End Set
    End Property

    Public Property wait() As Boolean
        Get
            wait = mvarWait
        End Get
        Set(ByVal pWait As Boolean)
            mvarWait = pWait
        End Set
    End Property

    ''' <summary>
    ''' Liste les modes de paiement permis par ce PT
    ''' </summary>
    Public ReadOnly Property PaymentLinks() As GPTLink()
        Get
            ' This returns copies: changing them does not change the links kept by this PT.
            Dim p As New List(Of GPTLink)
            For Each Item As GPTLink In mvarPaymentLinks
                p.Add(Item.CloneTo)
            Next
            Return p.ToArray
        End Get
    End Property
    ''' <summary>
    ''' Ajouter un mode de paiement
    ''' </summary>
    Public Sub AddPaymentLink(link As GPTLink)
        ' A copy is stored, so later changes to the caller's link do not reach this PT.
        mvarPaymentLinks.Add(link.CloneTo)
    End Sub
    ''' <summary>
    ''' Recherche un PaymentLink possédant le G7Type indiqué
    ''' </summary>
    ''' <param name="g7PaymentType"></param>
    ''' <returns>Renvoie une copie inviolable en cas de trouvaille, sinon renvoie Nothing</returns>
    Public Function FindG7PaymentType(g7PaymentType As String) As GPTLink

        For Each item As GPTLink In mvarPaymentLinks
            ' The match ignores case. With duplicate types, the first link wins.
            If item.G7Type.Equals(g7PaymentType, StringComparison.OrdinalIgnoreCase) Then
                Return item.CloneTo
            End If
        Next item

        Return Nothing

    End Function

    Public Shared Sub SavePT(PT As GPT)
        mvarPT = PT
    End Sub

    Public Shared Function FindPT() As GPT
        Return mvarPT
    End Function
    ''' <summary>
    ''' This fills the current shared instance in place, so a GPT obtained earlier from FindPT
    ''' sees the new values. SavePT replaces that instance.
    ''' </summary>
    Friend Shared Sub LoadPT()

        Dim InitCounters As Boolean

        Dim intSize As Integer
        Dim i As Short
        Dim k As Short
        Dim l As Short
        Dim PTType As String
        Dim strTemp As String
        Dim PaymentType As String
        Dim Linked As String
        Dim lngPosition As Integer
        Dim strPaymentDetail As String

        GDevI.Config.ReadInteger("PaymentTerminal", "Automatic", 0, k)
        ' Automatic is read first and may be forced off below. Keep this order.
        mvarPT.Automatic = k = 1

        PTType = Nothing
        GDevI.Config.ReadString("PaymentTerminal", "PTType_Code", "", PTType, False)

        ' Codes "1" and "3" to "6" select the Concert terminal and turn on the payment mode
        ' conversion. "0" and "2" leave no terminal and force Automatic off. Any other value
        ' is used as the plugin id as is.
        Select Case PTType
            Case "1", "3", "4", "5", "6"

                mvarPT.PTCode = GPaymentTerminal.ConcertPaymentTerminal.Id
                InitCounters = True
            Case "0", "2"
                mvarPT.PTCode = ""
                mvarPT.Automatic = False
            Case Else
                mvarPT.PTCode = PTType
        End Select

        strTemp = Nothing
        ' The default is "COM1" when the key is absent; surrounding spaces are trimmed.
        GDevI.Config.ReadString("PaymentTerminal", "Param", "COM1", strTemp, False)
        mvarPT.Param = Trim$(strTemp)
        ' Only a stored value of 1 keeps Wait on. The default 1 matches the field's initial
        ' True.
        GDevI.Config.ReadInteger("PaymentTerminal", "Wait", 1, l)
        mvarPT.wait = l = 1
        ' Question is read straight into the shared instance.
        GDevI.Config.ReadBoolean("PaymentTerminal", "Question", False, mvarPT.Question)
        ' With NbPayments at 0 no link is added, so Debit skips the terminal for every payment
        ' type.
        GDevI.Config.ReadInteger("PaymentTerminal", "NbPayments", 0, i)

        For intSize = 1 To i
            strPaymentDetail = Nothing
            GDevI.Config.ReadString("PaymentTerminal", "Payment" & intSize, "", strPaymentDetail, False)
            ' Each "Payment<n>" entry is "type,mode", split at the first comma: "A, 2" gives
            ' type "A" and mode "2".
            lngPosition = InStr(strPaymentDetail, ",")
            If lngPosition = 0 Then Continue For
            PaymentType = Trim$(Left(strPaymentDetail, lngPosition - 1))
            Linked = Trim$(Mid(strPaymentDetail, lngPosition + 1))
            ' For the Concert terminal, "0" and "1" are kept, "2" becomes "C", and any other
            ' mode becomes "0". For example, "A,7" is stored as mode "0".
            If InitCounters = True Then
                Select Case Linked
                    Case "0", "1"
                    Case "2"
                        Linked = "C"
                    Case Else
                        Linked = "0"
                End Select
            End If
            ' Links are appended to the shared instance without clearing the existing ones, so
            ' running LoadPT again adds them a second time.
            mvarPT.AddPaymentLink(New GPTLink(PaymentType, Linked))
        Next intSize

    End Sub

    Public Sub New()

    End Sub

End Class

''' <summary>
''' Un lien de mode de paiement
''' </summary>
Public Class GPTLink
    Implements System.ICloneable

    Sub New(g7Type As String, ptmode As String)
        _G7Type = g7Type
        _PTMode = ptmode
    End Sub

    Private _G7Type As String
    ''' <summary>
    ''' Le code de mode de paiement du G7
    ''' </summary>
    Property G7Type() As String
        Get
            Return _G7Type
        End Get
        Set(ByVal pG7Type As String)
            _G7Type = pG7Type
        End Set
    End Property

    Private _PTMode As String
    ''' <summary>
    ''' Le PaymentMode spécifique au PT
    ''' </summary>
    Property PTMode() As String
        Get
            Return _PTMode
        End Get
        Set(ByVal pPTModeId As String)
            _PTMode = pPTModeId
        End Set
    End Property

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return CloneTo()
    End Function

    Public Function CloneTo() As GPTLink

        ' The new link holds the same two strings. Changing G7Type or PTMode on it leaves the
        ' source link unchanged.
        Return New GPTLink(_G7Type, _PTMode)

    End Function

End Class

''' <summary>
''' Une instance du driver sur un payment terminal
''' </summary>
Public MustInherit Class GPTDriver
    Implements IDisposable

    Public Sub New(PT As GPT)
        ' The PT is kept by reference, so Debit uses its current links and flags.
        m_PT = PT
    End Sub

    Public m_PT As GPT

    Public MustOverride Function Init() As Boolean
    MustOverride Sub Dispose() Implements IDisposable.Dispose
    Protected MustOverride Function DebitPT(Amount As Double, CodeDevise As String, CashDeskNR As String, WaitFctMode As Boolean, Question As Boolean, PaymentMode As String) As Boolean

    Public Function Debit(Amount As Double, CodeDevise As String, CashDeskNR As String, g7PaymentType As String) As Boolean

        Dim lk As GPTLink

        lk = m_PT.FindG7PaymentType(g7PaymentType)
        ' A payment type with no link is treated as done: the method returns True without
        ' calling the terminal.
        If lk Is Nothing Then Return True

        ' Wait and Question come from the PT at call time, and the terminal gets the link's
        ' PTMode rather than the desk's payment type.
        Return DebitPT(Amount, CodeDevise, CashDeskNR, m_PT.wait, m_PT.Question, lk.PTMode)

    End Function
End Class

''' <summary>
''' Configuration d'imprimante (impression de background)
''' </summary>
Public Class GRBackground

    Public BackgroundCode As String

End Class
