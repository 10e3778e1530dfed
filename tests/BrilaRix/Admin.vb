Imports BrilaRix
Imports GBasic

''' <summary>006 started as its admin host starts it, once per run, on the sample installation.</summary>
Friend Module Admin

    Public Function Start() As GGAdmin
        Installation.Use()
        Dim host As GGAdmin = New BrilaRixGlobal().GADM
        Assert.True(host.Init(), GB.Error.ToString())
        ' the host names this machine's cash desk (the sample's central desk) and its kind
        GData.GD.FindMyLocalCashDesk(New GBString("01"), host.CashDesk)
        host.IsCentral = True
        Return host
    End Function

    ''' <summary>
    ''' After a test that empties or rebuilds data: the installation as the setup makes it, and the
    ''' admin layer reconnected to it.
    ''' </summary>
    Public Sub Reinstall(ByVal host As GGAdmin)
        host.DisconnectAll()
        host.DisconnectDB()
        Installation.Rebuild()
        Assert.True(GB.Init() And GData.GD.Init() And host.ConnectDB())
        host.ConnectAll()
    End Sub

    ''' <summary>A season a year after the current one, in the seasons' folder, not yet written.</summary>
    Public Function NextSeason(ByVal code As String) As GSeason
        Dim current As New GSeason
        Assert.True(current.FindCurrent())
        Dim season As New GSeason
        season.Code.Value = code
        season.Label.Value = "Season " & code
        season.StartDate.Value = current.StartDate.Value.AddYears(1)
        season.EndDate.Value = current.EndDate.Value.AddYears(1)
        season.path.Value = current.path.Value
        season.Status.Value = ESeasonStatus.SeasonStatus_Archived
        Return season
    End Function

    ''' <summary>One value of a query on an Access file.</summary>
    Public Function Scalar(ByVal file As String, ByVal sql As String) As Object
        Dim db As New GMDBDAO
        Dim rs As DAO.Recordset = Nothing
        Assert.True(db.Init(file))
        Assert.True(db.ExecuteQueryWithResult(sql, rs, 0))
        Scalar = rs.Fields(0).Value
        db.Dispose()
    End Function

    ''' <summary>The season code of a season's data folder (INI\GSeason.ini).</summary>
    Public Function SeasonCode(ByVal folder As String) As String
        Dim code As String = ""
        Assert.True(New GConfig(folder & "\INI\GSeason.ini").ReadString("Season", "Code", "", code))
        Return code
    End Function

    ''' <summary>A path as the code writes it (backslashes), as this system names it.</summary>
    Public Function Native(ByVal path As String) As String
        Return SqlStandIn.SqliteDb.NativePath(path)
    End Function

End Module
