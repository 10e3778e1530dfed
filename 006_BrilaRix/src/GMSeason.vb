' Reads and writes rows of the Season table and the active-season field of Config through the MDB
' connection. Each SQL statement is built by concatenating the SQL forms of its values. The write
' methods that take GCommit wrap their single statement in a transaction of their own; without it,
' the statement runs outside any transaction started here. The three finders share one pattern:
' the query must return exactly one row, which is copied into the passed GSeason. The current
' season is the one with opened status, while the active season is the code stored in Config.
Option Strict Off
Option Explicit On

Imports GBasic

Friend Class GMSeason

    ''' <summary>
    ''' Inserts one season row. Zipped is always written as False, and EndDate is converted with its
    ''' time part while StartDate is converted as a date.
    ''' </summary>
    Public Function AddNewSeason(ByVal season As GSeason, ByVal GCommit As Boolean) As Boolean

        Dim ret As Boolean
        Dim req As String

        ret = True

        req = "INSERT INTO Season (Code, Label, StartDate, EndDate, Path, Zipped, Status)"
        req = req & " VALUES (" & season.Code.VBtoSQL
        req = req & "," & season.Label.VBtoSQL
        req = req & "," & season.StartDate.DateVBtoSQL(MDB.BaseType)
        req = req & "," & season.EndDate.DateTimeVBtoSQL(MDB.BaseType)
        req = req & "," & season.path.VBtoSQL
        req = req & "," & New GBasic.GBBoolean(False).VBtoSQL(MDB.BaseType)
        req = req & "," & season.Status.VBtoSQL
        req = req & ")"

        ' If BeginTransaction fails, the statement is skipped, but EndTransaction still receives
        ' False.
        If GCommit Then ret = MDB.BeginTransaction()
        If ret Then ret = MDB.ExecuteQuery(req)
        If GCommit Then MDB.EndTransaction(ret)

        LogFile.LogStatus(CType(3, GBasicCS.TraceLevel), String.Format("Add new season ({0})", season.Code.Value), ret)

        AddNewSeason = ret

    End Function

    Public Function UpdateSeason(ByRef season As GSeason, ByRef GCommit As Boolean) As Boolean

        Dim ret As Boolean
        Dim req As String

        ret = True

        req = "UPDATE Season SET Label=" & season.Label.VBtoSQL
        req = req & ", StartDate=" & season.StartDate.DateVBtoSQL(MDB.BaseType)
        req = req & ", EndDate=" & season.EndDate.DateTimeVBtoSQL(MDB.BaseType)
        req = req & ", Path=" & season.path.VBtoSQL
        req = req & ", Status=" & season.Status.VBtoSQL
        req = req & ", Zipped=" & New GBBoolean(False).VBtoSQL(MDB.BaseType)
        ' The row is matched on Code, which is not itself updated.
        req = req & " WHERE Code" & season.Code.VBtoSQLEgal

        If GCommit Then ret = MDB.BeginTransaction()
        If ret Then ret = MDB.ExecuteQuery(req)
        If GCommit Then MDB.EndTransaction(ret)

        LogFile.LogStatus(CType(3, GBasicCS.TraceLevel), String.Format("Update season ({0})", season.Code.Value), ret)

        UpdateSeason = ret

    End Function

    ''' <summary>
    ''' Copies the season with the given code into season. It returns False when the query fails or
    ''' returns zero or several rows; for example, a count of 0 closes the result set and returns
    ''' False with season unchanged. Zipped is selected but not copied.
    ''' </summary>
    Public Function FindSeason(ByRef Code As GBasic.GBString, ByRef season As GSeason) As Boolean

        Dim rs As GBasic.GMDBResultSet
        Dim req As String
        Dim ret As Boolean
        Dim count As Integer

        rs = Nothing
        req = "SELECT Code, Label, StartDate, EndDate, Path, Zipped, Status"
        req = req & " FROM Season"
        req = req & " WHERE Code" & Code.VBtoSQLEgal

        ret = MDB.ExecuteQueryWithResult(req, rs, count)
        ' The result set is closed here only on a failing count; with exactly one row it stays
        ' open until it is read below.
        If ret AndAlso Not rs Is Nothing AndAlso count <> 1 Then rs.Close()
        ret = ret And (count = 1)

        If ret Then

            season.Code.SQLToVB((rs.rdoColumns("Code").Value))
            season.Label.SQLToVB((rs.rdoColumns("Label").Value))
            season.StartDate.Value = rs.rdoColumns("StartDate").Value
            season.EndDate.Value = rs.rdoColumns("EndDate").Value
            season.path.SQLToVB(rs.rdoColumns("Path").Value)
            season.Status.SQLToVB((rs.rdoColumns("Status").Value))

            rs.Close()

        End If

        FindSeason = ret

    End Function

    Public Function DeleteSeason(ByRef Code As GBasic.GBString, ByRef GCommit As Boolean) As Boolean

        Dim ret As Boolean
        Dim req As String

        ret = True

        req = "DELETE FROM Season"
        req = req & " WHERE Code" & Code.VBtoSQLEgal

        If GCommit Then ret = MDB.BeginTransaction()
        If ret Then ret = MDB.ExecuteQuery(req)
        If GCommit Then MDB.EndTransaction(ret)

        LogFile.LogStatus(CType(3, GBasicCS.TraceLevel), String.Format("Delete season ({0})", Code.Value), ret)

        DeleteSeason = ret

    End Function

    Public Function CloseCurrent(ByRef Code As GBasic.GBString, ByRef GCommit As Boolean) As Boolean

        Dim ret As Boolean
        Dim req As String

        ' Only a season that is currently opened becomes archived; a season in any other status is
        ' not matched.
        req = "UPDATE Season SET Status=" & ESeasonStatus.SeasonStatus_Archived
        req = req & " WHERE Code" & Code.VBtoSQLEgal
        req = req & " AND Status=" & ESeasonStatus.SeasonStatus_Opened

        ret = True
        If GCommit Then ret = MDB.BeginTransaction()
        If ret Then ret = MDB.ExecuteQuery(req)
        If GCommit Then MDB.EndTransaction(ret)

        LogFile.LogStatus(CType(3, GBasicCS.TraceLevel), "Update season status", ret)

        CloseCurrent = ret

    End Function

    Public Function ActivateSeason(ByVal Code As GBasic.GBString) As Boolean

        Dim ret As Boolean
        Dim req As String

        ' There is no WHERE clause, so every Config row gets this code.
        req = "UPDATE Config SET ActiveSeason=" & Code.VBtoSQL
        ret = MDB.ExecuteQuery(req)

        LogFile.LogStatus(CType(3, GBasicCS.TraceLevel), "Update active season code", ret)

        ActivateSeason = ret

    End Function

    ''' <summary>
    ''' Requires exactly one opened season; if none or several are opened, it returns False.
    ''' </summary>
    Public Function FindCurrent(ByRef season As GSeason) As Boolean

        Dim rs As GBasic.GMDBResultSet
        Dim req As String
        Dim ret As Boolean
        Dim count As Integer

        rs = Nothing
        req = "SELECT Code, Label, StartDate, EndDate, Path, Zipped, Status"
        req = req & " FROM Season"
        req = req & " WHERE Status= " & ESeasonStatus.SeasonStatus_Opened

        ret = MDB.ExecuteQueryWithResult(req, rs, count)
        If ret AndAlso Not rs Is Nothing AndAlso count <> 1 Then rs.Close()
        ret = ret And (count = 1)

        If ret Then

            season.Code.SQLToVB((rs.rdoColumns("Code").Value))
            season.Label.SQLToVB((rs.rdoColumns("Label").Value))
            season.StartDate.Value = rs.rdoColumns("StartDate").Value
            season.EndDate.Value = rs.rdoColumns("EndDate").Value
            season.path.SQLToVB(rs.rdoColumns("Path").Value)
            season.Status.SQLToVB((rs.rdoColumns("Status").Value))

            rs.Close()

        End If


        FindCurrent = ret

    End Function

    Public Function FindActive(ByRef season As GSeason) As Boolean

        Dim rs As GBasic.GMDBResultSet
        Dim req As String
        Dim ret As Boolean
        Dim count As Integer

        rs = Nothing
        req = "SELECT Code, Label, StartDate, EndDate, Path, Zipped, Status"
        req = req & " FROM Season"
        ' The code is taken from ADMConfig rather than read from the Config table in the same
        ' query.
        req = req & " WHERE Code" & GADMI.ADMConfig.ActiveSeason.VBtoSQLEgal

        ret = MDB.ExecuteQueryWithResult(req, rs, count)
        If ret AndAlso Not rs Is Nothing AndAlso count <> 1 Then rs.Close()
        ret = ret And (count = 1)

        If ret Then

            season.Code.SQLToVB((rs.rdoColumns("Code").Value))
            season.Label.SQLToVB((rs.rdoColumns("Label").Value))
            season.StartDate.Value = rs.rdoColumns("StartDate").Value
            season.EndDate.Value = rs.rdoColumns("EndDate").Value
            season.path.SQLToVB(rs.rdoColumns("Path").Value)
            season.Status.SQLToVB((rs.rdoColumns("Status").Value))

            rs.Close()

        End If

        FindActive = ret

    End Function

    ''' <summary>
    ''' Marks the season opened without touching any other season. Closing the previous one first
    ''' with CloseCurrent keeps FindCurrent able to find exactly one. Like ActivateSeason, it runs
    ''' without a transaction of its own.
    ''' </summary>
    Public Function SetCurrent(ByRef season As GSeason) As Boolean

        Dim req As String
        Dim ret As Boolean

        req = "UPDATE Season SET Status=" & ESeasonStatus.SeasonStatus_Opened
        req = req & " WHERE Code" & season.Code.VBtoSQLEgal

        ret = MDB.ExecuteQuery(req)

        LogFile.LogStatus(CType(3, GBasicCS.TraceLevel), "Update season status", ret)

        SetCurrent = ret

    End Function

End Class
