' Stand-in for a SQL Server instance (the server the code connects to by name, creates databases on
' from scripts, drops, backs up to .bak files and restores): a folder holding one SQLite file per
' database.
Imports System.Collections.Generic
Imports System.IO
Imports System.Text.RegularExpressions

Namespace SqlStandIn

    ''' <summary>
    ''' A server is a folder; its database X is the SQLite file X.mdf in it, taking T-SQL. A backup
    ''' (.bak) is a copy of that file.
    ''' </summary>
    Public Class SqlServerInstance

        Public Const DatabaseExtension As String = ".mdf"

        Private ReadOnly mFolder As String

        Public Sub New(ByVal folder As String)
            mFolder = SqliteDb.NativePath(folder)
        End Sub

        ''' <summary>True when the server is there (its folder exists).</summary>
        Public ReadOnly Property IsRunning() As Boolean
            Get
                Return Directory.Exists(mFolder)
            End Get
        End Property

        Public Function DatabaseFile(ByVal name As String) As String
            Return Path.Combine(mFolder, name & DatabaseExtension)
        End Function

        Public Function DatabaseExists(ByVal name As String) As Boolean
            Return File.Exists(DatabaseFile(name))
        End Function

        Public Function DatabaseNames() As List(Of String)
            Dim names As New List(Of String)
            For Each f As String In Directory.GetFiles(mFolder, "*" & DatabaseExtension)
                names.Add(Path.GetFileNameWithoutExtension(f))
            Next
            names.Sort(StringComparer.OrdinalIgnoreCase)
            Return names
        End Function

        ''' <summary>
        ''' Creates the database and runs the T-SQL script in it (batches split at GO lines). A script
        ''' that fails leaves no database behind.
        ''' </summary>
        Public Sub CreateDatabase(ByVal name As String, ByVal script As String)
            If DatabaseExists(name) Then Throw New IOException("Database " & name & " already exists")
            Try
                Using db As SqliteDb = SqliteDb.Create(DatabaseFile(name), Dialect.TSql)
                    For Each batch As String In Regex.Split(script, "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                        If batch.Trim() <> "" Then db.Execute(batch)
                    Next
                End Using
            Catch
                File.Delete(DatabaseFile(name))
                Throw
            End Try
        End Sub

        Public Sub DropDatabase(ByVal name As String)
            If Not DatabaseExists(name) Then Throw New FileNotFoundException("Database " & name & " not found", DatabaseFile(name))
            File.Delete(DatabaseFile(name))
        End Sub

        ''' <summary>Writes the whole database to a .bak file (replacing one already there).</summary>
        Public Sub Backup(ByVal name As String, ByVal file As String)
            file = SqliteDb.NativePath(file)
            If System.IO.File.Exists(file) Then System.IO.File.Delete(file)
            Using db As SqliteDb = SqliteDb.Open(DatabaseFile(name), Dialect.TSql)
                db.CopyTo(file)
            End Using
        End Sub

        ''' <summary>Replaces the database (or creates it) with the content of a .bak file.</summary>
        Public Sub Restore(ByVal name As String, ByVal file As String)
            file = SqliteDb.NativePath(file)
            Using db As SqliteDb = SqliteDb.Open(file, Dialect.TSql)
                db.TableNames()
            End Using
            System.IO.File.Copy(file, DatabaseFile(name), True)
        End Sub

        ''' <summary>The servers under a root folder: one per sub-folder.</summary>
        Public Shared Function ServerFolders(ByVal root As String) As List(Of String)
            Dim names As New List(Of String)
            root = SqliteDb.NativePath(root)
            If Directory.Exists(root) Then
                For Each d As String In Directory.GetDirectories(root)
                    names.Add(Path.GetFileName(d))
                Next
            End If
            names.Sort(StringComparer.OrdinalIgnoreCase)
            Return names
        End Function

    End Class

End Namespace
