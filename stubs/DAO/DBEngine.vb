' Stand-in for Microsoft DAO 3.6's DBEngine (the Jet engine): opens Access files, here SQLite files
' taking Jet SQL, compacts them, and runs transactions over the databases it opened.
Imports System.Collections.Generic

Namespace DAO

    Public Class DBEngine

        Private ReadOnly mOpened As New List(Of Database)

        ''' <summary>Opens the file at the path; a missing file is an error.</summary>
        Public Function OpenDatabase(ByVal name As String) As Database
            Dim db As New Database(SqlStandIn.SqliteDb.Open(name, SqlStandIn.Dialect.Jet))
            mOpened.Add(db)
            Return db
        End Function

        ''' <summary>Writes a compacted copy of the file at src to the new file dst.</summary>
        Public Sub CompactDatabase(ByVal src As String, ByVal dst As String)
            If IO.File.Exists(SqlStandIn.SqliteDb.NativePath(dst)) Then Throw New IO.IOException("Database already exists: " & dst)
            Using db As SqlStandIn.SqliteDb = SqlStandIn.SqliteDb.Open(src, SqlStandIn.Dialect.Jet)
                db.CopyTo(dst)
            End Using
        End Sub

        Public Sub BeginTrans()
            For Each db As Database In OpenDatabases()
                db.Engine.BeginTransaction()
            Next
        End Sub

        Public Sub CommitTrans()
            For Each db As Database In OpenDatabases()
                db.Engine.Commit()
            Next
        End Sub

        Public Sub Rollback()
            For Each db As Database In OpenDatabases()
                db.Engine.Rollback()
            Next
        End Sub

        Private Function OpenDatabases() As List(Of Database)
            mOpened.RemoveAll(Function(db) db.Engine Is Nothing)
            Return mOpened
        End Function

    End Class

End Namespace
