' Stand-in for the database engines themselves (the Jet engine under DAO, the SQL Server ODBC driver):
' one open database is an SQLite file reached through Mono.Data.Sqlite, taking the SQL of its dialect.
Imports System.Collections.Generic
Imports System.Data
Imports System.Globalization
Imports System.IO
Imports Mono.Data.Sqlite

Namespace SqlStandIn

    ''' <summary>
    ''' One open SQLite file. SQL of the dialect is rewritten (SqlRewriter) before it runs; results
    ''' come back as a DataTable of Object columns, each column keeping its declared type in
    ''' ExtendedProperties("DeclType"). Dates are stored as ISO text 'yyyy-MM-dd HH:mm:ss'.
    ''' </summary>
    Public Class SqliteDb
        Implements IDisposable

        Public ReadOnly Dialect As Dialect
        Public ReadOnly Path As String
        Private mConnection As SqliteConnection
        Private mTransaction As SqliteTransaction

        Shared Sub New()
            SqlFunctions.Register()
        End Sub

        Private Sub New(ByVal path As String, ByVal dialect As Dialect)
            Me.Path = NativePath(path)
            Me.Dialect = dialect
        End Sub

        ''' <summary>The path as the native SQLite library needs it: backslashes become slashes off Windows.</summary>
        Public Shared Function NativePath(ByVal path As String) As String
            If System.IO.Path.DirectorySeparatorChar = "/"c Then Return path.Replace("\"c, "/"c)
            Return path
        End Function

        ''' <summary>Opens an existing file; a missing file is an error, never a new empty database.</summary>
        Public Shared Function Open(ByVal path As String, ByVal dialect As Dialect) As SqliteDb
            Dim db As New SqliteDb(path, dialect)
            Dim cs As New SqliteConnectionStringBuilder
            cs.DataSource = db.Path
            cs.FailIfMissing = True
            cs.DefaultTimeout = 30
            db.mConnection = New SqliteConnection(cs.ToString())
            db.mConnection.Open()
            Return db
        End Function

        ''' <summary>Makes a new empty database file and opens it.</summary>
        Public Shared Function Create(ByVal path As String, ByVal dialect As Dialect) As SqliteDb
            SqliteConnection.CreateFile(NativePath(path))
            Return Open(path, dialect)
        End Function

        ''' <summary>Runs SQL of the dialect (values bound to @p0, @p1...); gives the number of rows changed.</summary>
        Public Function Execute(ByVal sql As String, ByVal ParamArray values As Object()) As Integer
            Dim attached As New List(Of String)
            Dim text As String = SqlRewriter.Rewrite(sql, Dialect, attached)
            Attach(attached)
            Try
                Using cmd As SqliteCommand = NewCommand(text, values)
                    Return cmd.ExecuteNonQuery()
                End Using
            Finally
                Detach(attached)
            End Try
        End Function

        ''' <summary>Runs a query of the dialect; every row read.</summary>
        Public Function Query(ByVal sql As String, ByVal ParamArray values As Object()) As DataTable
            Dim attached As New List(Of String)
            Dim text As String = SqlRewriter.Rewrite(sql, Dialect, attached)
            Attach(attached)
            Try
                Using cmd As SqliteCommand = NewCommand(text, values)
                    Using r As SqliteDataReader = cmd.ExecuteReader()
                        Return Load(r)
                    End Using
                End Using
            Finally
                Detach(attached)
            End Try
        End Function

        ''' <summary>The tables of the file (SQLite's own left out).</summary>
        Public Function TableNames() As List(Of String)
            Dim names As New List(Of String)
            For Each row As DataRow In Query("SELECT name FROM sqlite_master WHERE type='table' AND name NOT LIKE 'sqlite!_%' ESCAPE '!' ORDER BY name").Rows
                names.Add(CStr(row(0)))
            Next
            Return names
        End Function

        ''' <summary>The columns of a table: name and declared type, in their order.</summary>
        Public Function TableColumns(ByVal table As String) As List(Of KeyValuePair(Of String, String))
            Dim cols As New List(Of KeyValuePair(Of String, String))
            For Each row As DataRow In Query("SELECT name, type FROM pragma_table_info(@p0)", table).Rows
                cols.Add(New KeyValuePair(Of String, String)(CStr(row(0)), CStr(row(1))))
            Next
            Return cols
        End Function

        Public Sub BeginTransaction()
            mTransaction = mConnection.BeginTransaction()
        End Sub

        Public Sub Commit()
            mTransaction.Commit()
            mTransaction = Nothing
        End Sub

        Public Sub Rollback()
            mTransaction.Rollback()
            mTransaction = Nothing
        End Sub

        ''' <summary>Writes a compact copy of the whole database to a new file.</summary>
        Public Sub CopyTo(ByVal file As String)
            Using cmd As SqliteCommand = NewCommand("VACUUM INTO @p0", New Object() {NativePath(file)})
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        Public Sub Close()
            If mTransaction IsNot Nothing Then Rollback()
            If mConnection IsNot Nothing Then mConnection.Dispose()
            mConnection = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

        Private Function NewCommand(ByVal text As String, ByVal values As Object()) As SqliteCommand
            Dim cmd As SqliteCommand = mConnection.CreateCommand()
            cmd.CommandText = text
            cmd.Transaction = mTransaction
            For i As Integer = 0 To If(values Is Nothing, -1, values.Length - 1)
                cmd.Parameters.Add(New SqliteParameter("@p" & i, StoredValue(values(i))))
            Next
            Return cmd
        End Function

        ''' <summary>A value as it is stored: dates as ISO text, booleans as 1/0, decimals as doubles.</summary>
        Private Shared Function StoredValue(ByVal v As Object) As Object
            If v Is Nothing Then Return DBNull.Value
            If TypeOf v Is Date Then Return SqlFunctions.IsoText(CDate(v))
            If TypeOf v Is Boolean Then Return If(CBool(v), 1L, 0L)
            If TypeOf v Is Decimal Then Return Convert.ToDouble(v)
            Return v
        End Function

        ''' <summary>Jet's IN 'file': the file is attached under jetinN for the statement, and must exist.</summary>
        Private Sub Attach(ByVal files As List(Of String))
            For i As Integer = 0 To files.Count - 1
                Dim file As String = NativePath(files(i))
                If Not System.IO.File.Exists(file) Then Throw New FileNotFoundException("Database not found", file)
                Using cmd As SqliteCommand = NewCommand("ATTACH DATABASE @p0 AS jetin" & (i + 1), New Object() {file})
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Sub

        Private Sub Detach(ByVal files As List(Of String))
            For i As Integer = files.Count - 1 To 0 Step -1
                Using cmd As SqliteCommand = NewCommand("DETACH DATABASE jetin" & (i + 1), Nothing)
                    Try
                        cmd.ExecuteNonQuery()
                    Catch ex As SqliteException
                        ' Not attached: the ATTACH itself failed.
                    End Try
                End Using
            Next
        End Sub

        Private Shared Function Load(ByVal r As SqliteDataReader) As DataTable
            Dim dt As New DataTable
            dt.Locale = CultureInfo.InvariantCulture
            For i As Integer = 0 To r.FieldCount - 1
                ' A repeated column name gets a number, as the table needs unique names; lookups find the first.
                Dim name As String = r.GetName(i)
                Dim k As Integer = 1
                While dt.Columns.Contains(name)
                    name = r.GetName(i) & k
                    k += 1
                End While
                Dim col As DataColumn = dt.Columns.Add(name, GetType(Object))
                col.ExtendedProperties("DeclType") = r.GetDataTypeName(i)
            Next
            Dim values(r.FieldCount - 1) As Object
            While r.Read()
                r.GetValues(values)
                dt.Rows.Add(values)
            End While
            Return dt
        End Function

    End Class

End Namespace
