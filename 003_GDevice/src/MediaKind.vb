''' <summary>
''' This class contains the different medias (paper ticket, contactless ticket, ...) caracteristics.
''' It is inspired from enum class pattern.
''' </summary>
Public Class MediaKind

    ' this value identifies our class (different for each instance)
    Private _value As MediaKindEnum

#Region "Knwon medias to the system"

    ' From here define your medias as Shared objects
    Private Shared _Paper As New MediaKind(MediaKindEnum.Paper)
    Private Shared _KeyTicket As New MediaKind(MediaKindEnum.KeyTicket)
    Private Shared _Keycard As New MediaKind(MediaKindEnum.Keycard)
    ''' <summary>
    ''' These instances must stay declared above _all, because shared fields initialise in order
    ''' and an instance declared below it would enter the array as Nothing.
    ''' </summary>
    Private Shared _SwatchGloves As New MediaKind(MediaKindEnum.SwatchGloves)

    ' finaly, add your media to this array
    Private Shared _all() As MediaKind = {_Paper, _KeyTicket, _Keycard, _SwatchGloves}

#End Region

    ''' <summary>
    ''' Construct a MediaKind
    ''' </summary>
    ''' <param name="value">The value for the constructed media</param>
    Public Sub New(ByVal value As MediaKindEnum)
        _value = value
    End Sub

    ''' <summary>
    ''' Returns the value of the media
    ''' </summary>
    Public ReadOnly Property Value() As MediaKindEnum
        Get
            Return _value
        End Get
    End Property

    ''' <summary>
    ''' Returns true if this kind of media suports media rewriting via RFID or contact programmer (for example)
    ''' </summary>
    Public ReadOnly Property IsThermoRewrite() As Boolean
        Get
            ' Only Keycard is rewritable, and it is also in the contactless set below.
            Return (_value = MediaKindEnum.Keycard)
        End Get
    End Property

    ''' <summary>
    ''' Returns true if this kind of media is completely prepared at printing
    ''' </summary>
    Public ReadOnly Property IsContactless() As Boolean
        Get
            Select Case _value
                Case MediaKindEnum.KeyTicket, MediaKindEnum.Keycard, MediaKindEnum.SwatchGloves
                    Return True
                Case Else
                    Return False
            End Select
        End Get
    End Property

    Public Overrides Function ToString() As String

        ' The display text is looked up by the numeric enum value in the EMedia message
        ' domain.
        Return MMessage.FindMessage(EGDevMessage.EMedia, Value)

    End Function

    ''' <summary>
    ''' Equality rests on _value alone, so a shared instance and one built by GetKnownMedium for
    ''' the same value compare equal.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean

        Dim AsMedia As MediaKind = TryCast(obj, MediaKind)
        If (AsMedia Is Nothing) Then
            Return False
        Else
            Return (AsMedia._value = _value)
        End If

    End Function

    Public Overrides Function GetHashCode() As Integer

        ' Keeps the hash consistent with Equals: the same enum value always gives the same
        ' hash.
        Return CInt(_value)

    End Function

    Public Function ToSQL() As String

        ' The enum is stored as its number, for example "2", which FromSQL turns back into a
        ' medium.
        Return CInt(_value).ToString()

    End Function

    Public Shared Function FromSQL(ByVal SQLValue As Object) As MediaKind

        ' SQLValue must convert to MediaKindEnum. Known values return the shared instance.
        Return GetKnownMedium(CType(SQLValue, MediaKindEnum))

    End Function

#Region "Medias enumeration"

    Public Shared ReadOnly Property Paper() As MediaKind
        Get
            Return _Paper
        End Get
    End Property

    Public Shared ReadOnly Property KeyTicket() As MediaKind
        Get
            Return _KeyTicket
        End Get
    End Property

    Public Shared ReadOnly Property KeyCard() As MediaKind
        Get
            Return _Keycard
        End Get
    End Property

    Public Shared ReadOnly Property SwatchGlove() As MediaKind
        Get
            Return _SwatchGloves
        End Get
    End Property

    Public Shared Function GetAllMedia() As MediaKind()
        ' The shared array itself is returned, so writing into it changes what every lookup
        ' sees.
        Return _all
    End Function

    Public Shared Function GetKnownMedium(ByVal value As MediaKindEnum) As MediaKind

        For Each TestMedia As MediaKind In _all
            If (TestMedia.Value = value) Then
                Return TestMedia
            End If
        Next

        ' A value missing from _all still yields a medium, but a new unshared one each call,
        ' so compare media with Equals rather than Is.
        Return New MediaKind(value)

    End Function

#End Region

End Class
