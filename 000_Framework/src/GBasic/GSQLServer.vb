Imports System.Collections.Generic
Imports SqlStandIn

Namespace GBasic

    ''' <summary>
    ''' A connection to a SQL Server, to manage its databases: create one from a script, drop it,
    ''' list them, back one up to a .bak file and restore it. The servers of this machine are the
    ''' folders of G7Path\SQLServer (a named instance SRV\INST is the folder SRV$INST).
    ''' </summary>
    Public Class GSQLServer

        Private mServer As SqlServerInstance

        ''' <summary>Connects to the server; False when there is no server of that name.</summary>
        Public Function Connect(ByVal server As String, ByVal user As String, ByVal password As String) As Boolean
            Dim s As New SqlServerInstance(ServerFolder(server))
            If Not s.IsRunning Then
                GMDB.ReportError(New IO.DirectoryNotFoundException("SQL Server not found: " & server))
                Return False
            End If
            mServer = s
            Return True
        End Function

        Public Sub Disconnect()
            mServer = Nothing
        End Sub

        Public Function IsExistDatabase(ByVal name As String) As Boolean
            Return mServer IsNot Nothing AndAlso mServer.DatabaseExists(name)
        End Function

        ''' <summary>
        ''' Creates the database and runs the SQL script file in it: a script in GCryptor's coding 1
        ''' (an encrypted .jpa) is decrypted first; any other is read as plain SQL.
        ''' </summary>
        Public Function CreateDatabase(ByVal name As String, ByVal scriptPath As String) As Boolean
            Return Run(Sub()
                           Dim script As String = Nothing
                           If Not New GCryptor(1).DecryptText(scriptPath, script) Then script = IO.File.ReadAllText(SqliteDb.NativePath(scriptPath))
                           mServer.CreateDatabase(name, script)
                       End Sub)
        End Function

        Public Function DeleteDatabase(ByVal name As String) As Boolean
            Return Run(Sub() mServer.DropDatabase(name))
        End Function

        ''' <summary>The names of the server's databases.</summary>
        Public Function GetDatabaseNames() As IList
            Return mServer.DatabaseNames()
        End Function

        ''' <summary>
        ''' Writes the database to the backup file. The backup holds the database's one file, so the
        ''' logical file name needs no mapping.
        ''' </summary>
        Public Function BackupDB(ByVal name As String, ByVal file As String, ByVal logicalName As String) As Boolean
            Return Run(Sub() mServer.Backup(name, file))
        End Function

        ''' <summary>Replaces the database (or creates it) from the backup file.</summary>
        Public Function RestoreDB(ByVal name As String, ByVal file As String, ByVal logicalName As String) As Boolean
            Return Run(Sub() mServer.Restore(name, file))
        End Function

        ''' <summary>The database creation scripts' folder of the installation, or a script in it.</summary>
        Public Shared Function GetScriptPath(ByVal scriptName As String) As String
            If scriptName = "" Then Return GBGlobal.GB.G7Path & "\Script"
            Return GBGlobal.GB.G7Path & "\Script\" & scriptName
        End Function

        ''' <summary>The names of the servers that can be reached.</summary>
        Public Shared Function GetAvailableServerNames() As IList
            Dim names As New List(Of String)
            For Each folder As String In SqlServerInstance.ServerFolders(GBGlobal.GB.G7Path & "\SQLServer")
                names.Add(folder.Replace("$", "\"))
            Next
            Return names
        End Function

        ''' <summary>The file of a database on a server (used to open it through its data source).</summary>
        Friend Shared Function DatabaseFile(ByVal server As String, ByVal database As String) As String
            Return New SqlServerInstance(ServerFolder(server)).DatabaseFile(database)
        End Function

        Private Shared Function ServerFolder(ByVal server As String) As String
            Return GBGlobal.GB.G7Path & "\SQLServer\" & server.Replace("\", "$")
        End Function

        Private Function Run(ByVal job As Action) As Boolean
            Try
                job()
                Return True
            Catch ex As Exception
                GMDB.ReportError(ex)
                Return False
            End Try
        End Function

    End Class

End Namespace
