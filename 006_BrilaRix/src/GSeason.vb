Option Strict Off
Option Explicit On

Imports GBasic

''' <summary>Status of a season row: the one opened (current) season, or an archived one.</summary>
Public Enum ESeasonStatus
    SeasonStatus_Opened = GDeclaration.GSeasonStatus.ESSCurrent
    BrilaRixSeasonOpen = GDeclaration.GSeasonStatus.ESSCurrent
    SeasonStatus_Archived = GDeclaration.GSeasonStatus.ESSClosed
End Enum

''' <summary>
''' A season of the admin database (table Season). The data of the opened season lies in
''' GB.GCurrentPath, that of any other season in path\Code. Rows are read and written through
''' MSeason; the active season is the one Config.ActiveSeason names.
''' </summary>
Public Class GSeason

    Public Code As New GBString
    Public Label As New GBString
    Public StartDate As New GBDate
    Public EndDate As New GBDate
    Public path As New GBString
    Public Status As New GBLong

    Public Function Find(ByVal Code As GBString) As Boolean
        Find = MSeason.FindSeason(Code, Me)
    End Function

    Public Function FindActive() As Boolean
        FindActive = MSeason.FindActive(Me)
    End Function

    Public Function FindCurrent() As Boolean
        FindCurrent = MSeason.FindCurrent(Me)
    End Function

    Public Function AddNew() As Boolean
        AddNew = MSeason.AddNewSeason(Me, True)
    End Function

    Public Function Update() As Boolean
        Update = MSeason.UpdateSeason(Me, True)
    End Function

    Public Function Delete() As Boolean
        Delete = MSeason.DeleteSeason(Code, True)
    End Function

    ''' <summary>Opens this season (Status Opened); the previous one is closed with CloseCurrent.</summary>
    Public Function SetCurrent() As Boolean
        SetCurrent = MSeason.SetCurrent(Me)
        If SetCurrent Then Status.Value = ESeasonStatus.SeasonStatus_Opened
    End Function

    ''' <summary>Archives this season when it is the opened one.</summary>
    Public Function CloseCurrent() As Boolean
        CloseCurrent = MSeason.CloseCurrent(Code, True)
        If CloseCurrent Then Status.Value = ESeasonStatus.SeasonStatus_Archived
    End Function

    ''' <summary>Makes this season the active one in Config and in the loaded admin config.</summary>
    Public Function Activate() As Boolean
        Activate = MSeason.ActivateSeason(Code)
        If Activate Then GADMI.ADMConfig.ActiveSeason.Value = Code.Value
    End Function

    Public ReadOnly Property isActive() As Boolean
        Get
            isActive = UCase(Code.Value) = UCase(GADMI.ADMConfig.ActiveSeason.Value)
        End Get
    End Property

    ''' <summary>True for the opened season, the one whose data lies in GB.GCurrentPath.</summary>
    Public Function isCurrent() As Boolean
        isCurrent = Status.Value = ESeasonStatus.SeasonStatus_Opened
    End Function

    Public Function GetDataPath() As String
        If isCurrent() Then
            GetDataPath = GB.GCurrentPath
        Else
            GetDataPath = path.Value & "\" & Code.Value
        End If
    End Function

End Class
