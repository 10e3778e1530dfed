Imports BrilaRix

''' <summary>
''' Starts the admin layer as its host does and lists the seasons; with a new season code (and a
''' label) on the command line, first creates that season from the current one, a year later.
'''   MONO_IOMAP=all mono BrilaRixExample.exe [code [label]]
''' </summary>
Module Program

    Function Main(ByVal args As String()) As Integer
        Dim admin As GGAdmin = New BrilaRixGlobal().GADM
        If Not admin.Init() Then
            Console.Error.WriteLine("GADM.Init failed: " & GB.Error.ToString())
            Return 1
        End If

        If args.Length > 0 Then
            Dim current As New GSeason
            If Not current.FindCurrent() Then
                Console.Error.WriteLine("No current season.")
                Return 1
            End If
            Dim season As New GSeason
            season.Code.Value = args(0)
            season.Label.Value = If(args.Length > 1, args(1), args(0))
            season.StartDate.Value = current.StartDate.Value.AddYears(1)
            season.EndDate.Value = current.EndDate.Value.AddYears(1)
            season.path.Value = current.path.Value
            season.Status.Value = ESeasonStatus.SeasonStatus_Archived
            ' the row first: a code that exists already is refused before any file is touched
            Dim created As Boolean = season.AddNew()
            If created AndAlso Not New GMFileSeason().CreateFrom(season, current) Then
                season.Delete()
                created = False
            End If
            If Not created Then
                Console.Error.WriteLine("Season " & args(0) & " not created: " & GB.Error.ToString())
                Return 1
            End If
            Console.WriteLine("Created season " & args(0) & " in " & season.GetDataPath())
        End If

        Dim rs As GMDBResultSet = Nothing
        Dim count As Integer
        If Not admin.ExecuteQueryWithResult("SELECT Code FROM Season ORDER BY StartDate", rs, count) Then Return 1
        Do While Not rs.EOF
            Dim season As New GSeason
            season.Find(New GBString(CStr(rs("Code").Value)))
            Console.WriteLine("{0,-8} {1,-20} {2:yyyy-MM-dd} {3:yyyy-MM-dd} {4}{5} {6}", season.Code.Value, season.Label.Value,
                              season.StartDate.Value, season.EndDate.Value, If(season.isCurrent(), "current", "archived"),
                              If(season.isActive, ", active", ""), season.GetDataPath())
            rs.MoveNext()
        Loop
        Return 0
    End Function

End Module
