Option Strict On
Option Explicit On

''' <summary>
''' A paper source of a printer (a known EPaperSource) and the media it takes: the paper sources
''' take paper tickets, the key-card stacks, the front key-card slot and the contactless station
''' take the contactless media (key tickets, key cards, gloves), the disk none of these.
''' </summary>
Public Class PrinterSource

    ''' <summary>
    ''' Decides which media a source takes: Paper takes only paper tickets, Contactless takes any
    ''' contactless media and Disk takes none. IsMediaKindCompatible and the two IsPrinterSource
    ''' checks read it.
    ''' </summary>
    Private Enum EKind
        Paper
        Contactless
        Disk
    End Enum

    ' first: the instances below add themselves to it as they are built
    Private Shared ReadOnly _all As New List(Of PrinterSource)

    ''' <summary>
    ''' Shared fields are initialised in the order they are written, so _all already exists here and
    ''' lists the sources in this order. GetKnownPrinterSource returns the first source whose value
    ''' matches.
    ''' </summary>
    Public Shared ReadOnly Paper As New PrinterSource(EPaperSource.EPSPaper, EKind.Paper)
    Public Shared ReadOnly Paper1 As New PrinterSource(EPaperSource.EPSPaper1, EKind.Paper)
    Public Shared ReadOnly Paper2 As New PrinterSource(EPaperSource.EPSPaper2, EKind.Paper)
    Public Shared ReadOnly PaperBack As New PrinterSource(EPaperSource.EPSPaperBack, EKind.Paper)
    Public Shared ReadOnly FrontPaper As New PrinterSource(EPaperSource.EPSFrontPaper, EKind.Paper)
    Public Shared ReadOnly FrontKeyCard As New PrinterSource(EPaperSource.EPSFrontKeyCard, EKind.Contactless)
    Public Shared ReadOnly KeyCardStack As New PrinterSource(EPaperSource.EPSKeyCardStack, EKind.Contactless)
    Public Shared ReadOnly KeycardStack1 As New PrinterSource(EPaperSource.EPSKeycardStack1, EKind.Contactless)
    Public Shared ReadOnly KeycardStack2 As New PrinterSource(EPaperSource.EPSKeycardStack2, EKind.Contactless)
    Public Shared ReadOnly KeycardStack3 As New PrinterSource(EPaperSource.EPSKeycardStack3, EKind.Contactless)
    Public Shared ReadOnly KeyCardStack1_2 As New PrinterSource(EPaperSource.EPSKeyCardStack1_2, EKind.Contactless)
    Public Shared ReadOnly KeyCardStack1_3 As New PrinterSource(EPaperSource.EPSKeyCardStack1_3, EKind.Contactless)
    Public Shared ReadOnly KeyCardStack2_3 As New PrinterSource(EPaperSource.EPSKeyCardStack2_3, EKind.Contactless)
    Public Shared ReadOnly KeyCardStack1_2_3 As New PrinterSource(EPaperSource.EPSKeyCardStack1_2_3, EKind.Contactless)
    Public Shared ReadOnly PaperStack1 As New PrinterSource(EPaperSource.EPSPaperStack1, EKind.Paper)
    Public Shared ReadOnly PaperStack2 As New PrinterSource(EPaperSource.EPSPaperStack2, EKind.Paper)
    Public Shared ReadOnly PaperStack3 As New PrinterSource(EPaperSource.EPSPaperStack3, EKind.Paper)
    Public Shared ReadOnly PaperStack1_2 As New PrinterSource(EPaperSource.EPSPaperStack1_2, EKind.Paper)
    Public Shared ReadOnly PaperStack1_3 As New PrinterSource(EPaperSource.EPSPaperStack1_3, EKind.Paper)
    Public Shared ReadOnly PaperStack2_3 As New PrinterSource(EPaperSource.EPSPaperStack2_3, EKind.Paper)
    Public Shared ReadOnly PaperStack1_2_3 As New PrinterSource(EPaperSource.EPSPaperStack1_2_3, EKind.Paper)
    Public Shared ReadOnly OnitContactLess As New PrinterSource(EPaperSource.EPSOnitContactLess, EKind.Contactless)
    Public Shared ReadOnly Disk As New PrinterSource(EPaperSource.EPSDisk, EKind.Disk)

    ''' <summary>
    ''' Both are set once in the constructor. _kind stays private, so callers learn a source's kind
    ''' only through the checks below.
    ''' </summary>
    Private ReadOnly _value As EPaperSource
    Private ReadOnly _kind As EKind

    ''' <summary>
    ''' Private, so the shared fields above are the only instances and _all holds exactly these 23.
    ''' Another paper source needs another field here with its kind.
    ''' </summary>
    Private Sub New(ByVal value As EPaperSource, ByVal kind As EKind)
        _value = value
        _kind = kind
        _all.Add(Me)
    End Sub

    Public ReadOnly Property Value() As EPaperSource
        Get
            Return _value
        End Get
    End Property

    ''' <summary>The number the ini files hold: "1" for EPSPaper.</summary>
    Public Function ToSQL() As String
        ' CInt comes first so that ToString gives the digits, not the member name that the enum's
        ' own ToString would give.
        Return CInt(_value).ToString()
    End Function

    Public Function IsMediaKindCompatible(ByVal kind As MediaKind) As Boolean
        ' Disk falls to Case Else and takes nothing. A paper source needs kind.Value to equal
        ' MediaKindEnum.Paper exactly, while a contactless source leaves the test to
        ' kind.IsContactless. For these two kinds, a kind of Nothing throws when it is read.
        Select Case _kind
            Case EKind.Paper
                Return kind.Value = MediaKindEnum.Paper
            Case EKind.Contactless
                Return kind.IsContactless
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>The source of that value, Nothing when no printer source has it.</summary>
    Public Shared Function GetKnownPrinterSource(ByVal value As EPaperSource) As PrinterSource
        ' A linear scan over the 23 sources. An EPaperSource number that no field carries falls
        ' through to Nothing.
        For Each source As PrinterSource In _all
            If source._value = value Then Return source
        Next
        Return Nothing
    End Function

    Public Shared Function IsPrinterSourcePaper(ByVal value As EPaperSource) As Boolean
        Dim source As PrinterSource = GetKnownPrinterSource(value)
        ' AndAlso skips the kind test when the value is unknown, so an unknown value gives False
        ' both here and in IsPrinterSourceContactless. The disk is also False in both, so False
        ' here does not mean contactless.
        Return source IsNot Nothing AndAlso source._kind = EKind.Paper
    End Function

    Public Shared Function IsPrinterSourceContactless(ByVal value As EPaperSource) As Boolean
        Dim source As PrinterSource = GetKnownPrinterSource(value)
        Return source IsNot Nothing AndAlso source._kind = EKind.Contactless
    End Function

End Class
