Imports System.IO
Imports GBasic
Imports GdtaSale

''' <summary>
''' A run of 001 on the sample as its host makes it (New GSaleGenerator, Generate), its events as text, and the rows it
''' wrote in the installation's databases.
''' </summary>
Friend Module Sales

    ''' <summary>The shift the sample's orders open: partner WEB's user ADMIN on cash desk C1 (model M1), 15 January 2025.</summary>
    Public Const Shift As String = "01/20250115/01-ADMIN-M1-C1-1.mdb"

    ''' <summary>Generate(15 January 2025) for company 01: each event as a line, then the result.</summary>
    Public Function Run() As List(Of String)
        DtaSale.Start()
        Dim events As New List(Of String)
        Dim generator As New GSaleGenerator(New GBString("01"), True)
        AddHandler generator.MessageEvent, Sub(m) events.Add(m)
        AddHandler generator.ProgressEvent, Sub(total, current) events.Add(current & "/" & total)
        AddHandler generator.StartCashStateEvent, Sub(m) events.Add("shift " & m)
        AddHandler generator.CashStateEvent, Sub(shift, transaction, m) events.Add("cash state " & transaction & " " & m)
        AddHandler generator.ErrorEvent, Sub(e) events.Add("error " & e.message.Message & " " & e.Info)
        events.Add(generator.Generate(New GBDate(New Date(2025, 1, 15))).ToString())
        Return events
    End Function

    ''' <summary>The rows of a query on a database of Data\Current\DB, as lines "a|b|c" (dates as yyyy-MM-dd HH:mm:ss, flags 0/1).</summary>
    Public Function Rows(ByVal db As String, ByVal sql As String) As List(Of String)
        Dim list As New List(Of String)
        Using c As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & Path.Combine(Installation.Use(), "Data", "Current", "DB", db))
            c.Open()
            Using cmd As Mono.Data.Sqlite.SqliteCommand = c.CreateCommand()
                cmd.CommandText = sql
                Using r = cmd.ExecuteReader()
                    Do While r.Read()
                        Dim cells As New List(Of String)
                        For i As Integer = 0 To r.FieldCount - 1
                            Dim v As Object = r.GetValue(i)
                            If TypeOf v Is Date Then v = CDate(v).ToString("yyyy-MM-dd HH:mm:ss")
                            If TypeOf v Is Boolean Then v = If(CBool(v), 1, 0)
                            cells.Add(Convert.ToString(v, Globalization.CultureInfo.InvariantCulture))
                        Next
                        list.Add(String.Join("|", cells))
                    Loop
                End Using
            End Using
        End Using
        Return list
    End Function

    ''' <summary>The installation as the setup makes it, without the shifts the runs opened.</summary>
    Public Sub Reinstall()
        For Each f As String In Directory.GetFiles(Path.Combine(Installation.Use(), "Data", "Current", "DB", "01", "20250115"), "01-ADMIN-M1-C1-*.mdb")
            File.Delete(f)
        Next
        Installation.Rebuild()
    End Sub

End Module
