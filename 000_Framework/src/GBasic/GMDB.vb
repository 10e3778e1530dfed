Imports SqlStandIn

Namespace GBasic

    ''' <summary>
    ''' A database opened by its data source name (GDsn): an Access file, or a database of a SQL
    ''' Server. It takes the SQL of the data source's driver, which BaseType reports (Access or SQL
    ''' Server), and gives query results as GMDBResultSet or DataTable.
    ''' </summary>
    Public Class GMDB
        Implements IDisposable

        Private mDB As SqliteDb
        Private mBaseType As GDeclaration.EDBDriverType

        ''' <summary>Opens the database of the data source; False when it is unknown or its database missing.</summary>
        Public Function Init(ByVal dsn As String) As Boolean
            Dim source As New GDsn
            Dispose()
            Try
                If Not source.Find(dsn) Then Return False
                If source.Type = GDeclaration.EDBDriverType.ESQLServer Then
                    mDB = SqliteDb.Open(GSQLServer.DatabaseFile(source.SQLServer, source.SQLDatabase), Dialect.TSql)
                Else
                    mDB = SqliteDb.Open(source.AccessDBQ, Dialect.Jet)
                End If
                mBaseType = source.Type
                Return True
            Catch ex As Exception
                ReportError(ex)
                Return False
            End Try
        End Function

        ''' <summary>The driver of the open database: Access or SQL Server.</summary>
        Public ReadOnly Property BaseType() As GDeclaration.EDBDriverType
            Get
                Return mBaseType
            End Get
        End Property

        Public Function ExecuteQuery(ByVal sql As String) As Boolean
            Try
                mDB.Execute(sql)
                Return True
            Catch ex As Exception
                ReportError(ex)
                Return False
            End Try
        End Function

        ''' <summary>Runs a query; nbr is the exact number of rows.</summary>
        Public Function ExecuteQueryWithResult(ByVal sql As String, ByRef result As GMDBResultSet, ByRef nbr As Integer) As Boolean
            Dim rows As DataTable = Nothing
            ExecuteQueryWithResult = ExecuteQueryWithResultNoNbr(sql, rows)
            result = If(rows Is Nothing, Nothing, New GMDBResultSet(rows))
            nbr = If(rows Is Nothing, 0, rows.Rows.Count)
        End Function

        Public Function ExecuteQueryWithResultNoNbr(ByVal sql As String, ByRef result As GMDBResultSet) As Boolean
            Dim rows As DataTable = Nothing
            ExecuteQueryWithResultNoNbr = ExecuteQueryWithResultNoNbr(sql, rows)
            result = If(rows Is Nothing, Nothing, New GMDBResultSet(rows))
        End Function

        Public Function ExecuteQueryWithResultNoNbr(ByVal sql As String, ByRef result As DataTable) As Boolean
            Try
                result = mDB.Query(sql)
                Return True
            Catch ex As Exception
                ReportError(ex)
                result = Nothing
                Return False
            End Try
        End Function

        ''' <summary>Runs the framework's own query, its values given as parameters @p0, @p1 ...; Nothing when it fails.</summary>
        Friend Function Query(ByVal sql As String, ByVal ParamArray values As Object()) As DataTable
            Try
                Return mDB.Query(sql, values)
            Catch ex As Exception
                ReportError(ex)
                Return Nothing
            End Try
        End Function

        ''' <summary>Runs the framework's own statement, its values given as parameters @p0, @p1 ...</summary>
        Friend Function Execute(ByVal sql As String, ByVal ParamArray values As Object()) As Boolean
            Try
                mDB.Execute(sql, values)
                Return True
            Catch ex As Exception
                ReportError(ex)
                Return False
            End Try
        End Function

        ''' <summary>Adds every row of the table to the table of that name (columns matched by name).</summary>
        Public Function InsertDataTable(ByVal rows As DataTable, ByVal tableName As String) As Boolean
            Dim names As String = ""
            Dim marks As String = ""
            For i As Integer = 0 To rows.Columns.Count - 1
                names &= If(i = 0, "", ",") & "[" & rows.Columns(i).ColumnName & "]"
                marks &= If(i = 0, "", ",") & "@p" & i
            Next
            Try
                For Each row As DataRow In rows.Rows
                    mDB.Execute("INSERT INTO [" & tableName & "] (" & names & ") VALUES (" & marks & ")", row.ItemArray)
                Next
                Return True
            Catch ex As Exception
                ReportError(ex)
                Return False
            End Try
        End Function

        ''' <summary>Writes the bytes into the binary column of the rows whereClause (" WHERE ...") selects.</summary>
        Public Function UpdateBlob(ByVal table As String, ByVal column As String, ByVal whereClause As String, ByVal data As Byte()) As Boolean
            Try
                mDB.Execute("UPDATE [" & table & "] SET [" & column & "]=@p0 " & whereClause, New Object() {data})
                Return True
            Catch ex As Exception
                ReportError(ex)
                Return False
            End Try
        End Function

        Public Function BeginTransaction() As Boolean
            Try
                mDB.BeginTransaction()
                Return True
            Catch ex As Exception
                ReportError(ex)
                Return False
            End Try
        End Function

        ''' <summary>Commits the transaction when commit is True, rolls it back otherwise.</summary>
        Public Function EndTransaction(ByVal commit As Boolean) As Boolean
            Try
                If commit Then mDB.Commit() Else mDB.Rollback()
                Return True
            Catch ex As Exception
                ReportError(ex)
                Return False
            End Try
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            If mDB IsNot Nothing Then mDB.Close()
            mDB = Nothing
        End Sub

        ''' <summary>A database error: the call that met it returns False; the message goes to GB.Error.</summary>
        Friend Shared Sub ReportError(ByVal ex As Exception, <System.Runtime.CompilerServices.CallerMemberName> Optional ByVal method As String = "")
            GBGlobal.GB.Error.InitWithString(ex.Message, GDeclaration.EErrorLevel.EError, "GMDB", method)
        End Sub

    End Class

End Namespace
