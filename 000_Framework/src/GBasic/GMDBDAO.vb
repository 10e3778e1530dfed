Namespace GBasic

    ''' <summary>
    ''' An Access file opened by its path through DAO: Base is the DAO database, results are DAO
    ''' recordsets, and the SQL is Jet's (BaseType Access).
    ''' </summary>
    Public Class GMDBDAO
        Implements IDisposable

        Private mEngine As DAO.DBEngine
        Private mBase As DAO.Database

        ''' <summary>Opens the file; False when it is missing or not a database.</summary>
        Public Function Init(ByVal path As String) As Boolean
            Dispose()
            Try
                mEngine = New DAO.DBEngine
                mBase = mEngine.OpenDatabase(path)
                Return True
            Catch ex As Exception
                GMDB.ReportError(ex)
                Return False
            End Try
        End Function

        Public ReadOnly Property Base() As DAO.Database
            Get
                Return mBase
            End Get
        End Property

        Public ReadOnly Property BaseType() As GDeclaration.EDBDriverType
            Get
                Return GDeclaration.EDBDriverType.Access
            End Get
        End Property

        ''' <summary>Runs the framework's own query on the open file (inside its transaction), its values given as parameters @p0, @p1 ...; Nothing when it fails.</summary>
        Friend Function Query(ByVal sql As String, ByVal ParamArray values As Object()) As DataTable
            Try
                Return mBase.Engine.Query(sql, values)
            Catch ex As Exception
                GMDB.ReportError(ex)
                Return Nothing
            End Try
        End Function

        ''' <summary>Runs the framework's own statement on the file, its values given as parameters @p0, @p1 ...</summary>
        Friend Function Execute(ByVal sql As String, ByVal ParamArray values As Object()) As Boolean
            Return Query(sql, values) IsNot Nothing
        End Function

        Public Function ExecuteQuery(ByVal sql As String) As Boolean
            Try
                mBase.Execute(sql)
                Return True
            Catch ex As Exception
                GMDB.ReportError(ex)
                Return False
            End Try
        End Function

        ''' <summary>Runs a query; nbr is the exact number of rows, the recordset stands on the first.</summary>
        Public Function ExecuteQueryWithResult(ByVal sql As String, ByRef result As DAO.Recordset, ByRef nbr As Integer) As Boolean
            Try
                result = mBase.OpenRecordset(sql, DAO.RecordsetTypeEnum.dbOpenSnapshot)
                nbr = result.RecordCount
                Return True
            Catch ex As Exception
                GMDB.ReportError(ex)
                result = Nothing
                nbr = 0
                Return False
            End Try
        End Function

        ''' <summary>Closes the recordset if there is one still open, and forgets it.</summary>
        Public Shared Sub SafeCloseResult(ByRef result As DAO.Recordset)
            If result IsNot Nothing Then
                Try
                    result.Close()
                Catch ex As InvalidOperationException
                    ' Already closed.
                End Try
            End If
            result = Nothing
        End Sub

        ''' <summary>Puts the content of the picture file into the binary field; False when it cannot be read.</summary>
        Public Function CopyPictureIntoField(ByVal field As DAO._Field, ByVal path As String) As Boolean
            Try
                field.Value = IO.File.ReadAllBytes(SqlStandIn.SqliteDb.NativePath(path))
                Return True
            Catch ex As Exception
                GMDB.ReportError(ex)
                Return False
            End Try
        End Function

        Public Function BeginTransaction() As Boolean
            Try
                mEngine.BeginTrans()
                Return True
            Catch ex As Exception
                GMDB.ReportError(ex)
                Return False
            End Try
        End Function

        ''' <summary>Commits the transaction when commit is True, rolls it back otherwise.</summary>
        Public Function EndTransaction(ByVal commit As Boolean) As Boolean
            Try
                If commit Then mEngine.CommitTrans() Else mEngine.Rollback()
                Return True
            Catch ex As Exception
                GMDB.ReportError(ex)
                Return False
            End Try
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            If mBase IsNot Nothing Then mBase.Close()
            mBase = Nothing
            mEngine = Nothing
        End Sub

    End Class

End Namespace
