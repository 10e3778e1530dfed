Namespace GAutomat

    ''' <summary>How the vending machine reaches its sale channel: the channel's short name, the user, the server, the point of sale.</summary>
    Public Class SaleChannelConfig

        ''' <summary>
        ''' Ask URL-escapes ShortName, UserName, Password, PointOfSaleName and WorkingClient into
        ''' the query of every request to the channel.
        ''' </summary>
        Public ReadOnly ShortName As String
        Public ReadOnly UserName As String
        Public ReadOnly Password As String
        ''' <summary>
        ''' Ask adds a "/" before the request name unless this already ends with one.
        ''' </summary>
        Public ReadOnly BaseURL As String
        ''' <summary>
        ''' The SaleChannel table keeps this and ReadSerialNumberOnly as 1/0; ImportedChannel reads
        ''' nonzero as True.
        ''' </summary>
        Public ReadOnly EncodeAtReader As Boolean
        Public ReadOnly PointOfSaleName As String
        Public ReadOnly WorkingClient As String
        Public ReadOnly ReadSerialNumberOnly As Boolean

        ''' <summary>
        ''' ImportedChannel rebuilds the imported channel through this constructor from the stored
        ''' row.
        ''' </summary>
        Public Sub New(ByVal shortName As String, ByVal userName As String, ByVal password As String, ByVal baseURL As String, _
                       ByVal encodeAtReader As Boolean, ByVal pointOfSaleName As String, ByVal workingClient As String, _
                       ByVal readSerialNumberOnly As Boolean)
            Me.ShortName = shortName
            Me.UserName = userName
            Me.Password = password
            Me.BaseURL = baseURL
            Me.EncodeAtReader = encodeAtReader
            Me.PointOfSaleName = pointOfSaleName
            Me.WorkingClient = workingClient
            Me.ReadSerialNumberOnly = readSerialNumberOnly
        End Sub

    End Class

End Namespace
