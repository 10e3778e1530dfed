' Holds the administrator name, password and active season as GBString values, and saves them by
' passing the whole object to MADMConfig.Update.
Imports GBasic

Public Class GADMConfig

    ''' <summary>
    ''' Each field starts as a new GBString, so the getters return an object rather than Nothing
    ''' until a setter assigns Nothing.
    ''' </summary>
    Private mvarAdministrator As New GBString
    Private mvarPassword As New GBString
    Private mvarActiveSeason As New GBString

    Public Property ActiveSeason() As GBString
        Get
            ActiveSeason = mvarActiveSeason
        End Get
        Set(ByVal Value As GBString)
            mvarActiveSeason = Value
        End Set
    End Property

    Public Property Password() As GBString
        Get
            Password = mvarPassword
        End Get
        Set(ByVal Value As GBString)
            mvarPassword = Value
        End Set
    End Property

    Public Property Administrator() As GBString
        Get
            Administrator = mvarAdministrator
        End Get
        Set(ByVal Value As GBString)
            mvarAdministrator = Value
        End Set
    End Property

    Public Function Update() As Boolean
        ' Passes this object with True as the second argument and returns that call's Boolean
        ' result as it is.
        Update = MADMConfig.Update(Me, True)
    End Function

End Class
