Imports System.Collections.Generic
Imports SqlStandIn

Namespace GBasic

    ''' <summary>
    ''' A named ODBC data source: an Access file (AccessDBQ) or a database (SQLDatabase) of a SQL
    ''' Server (SQLServer). Find reads one; InitAccess/InitSQLServer then AddNew, Save or Update write
    ''' one, Delete removes it. The data sources are kept in odbc.ini of the installation (G7Path).
    ''' Writes take effect at once: the GCommit argument changes nothing, as ODBC has no transaction.
    ''' </summary>
    Public Class GDsn

        Private mName As String = ""
        Private mType As GDeclaration.EDBDriverType
        Private mAccessDBQ As String = ""
        Private mSQLServer As String = ""
        Private mSQLDatabase As String = ""

        Public ReadOnly Property Name() As String
            Get
                Return mName
            End Get
        End Property

        Public ReadOnly Property Type() As GDeclaration.EDBDriverType
            Get
                Return mType
            End Get
        End Property

        ''' <summary>The Access file of an Access data source.</summary>
        Public ReadOnly Property AccessDBQ() As String
            Get
                Return mAccessDBQ
            End Get
        End Property

        Public ReadOnly Property SQLServer() As String
            Get
                Return mSQLServer
            End Get
        End Property

        Public ReadOnly Property SQLDatabase() As String
            Get
                Return mSQLDatabase
            End Get
        End Property

        ''' <summary>Reads the data source of that name; with a type, only one of that type is found.</summary>
        Public Function Find(ByVal name As String, Optional ByVal type As GDeclaration.EDBDriverType = 0) As Boolean
            Dim a As Dictionary(Of String, String) = Store().Read(name)
            If a Is Nothing Then Return False
            Dim driver As String = Value(a, "Driver")
            Dim found As GDeclaration.EDBDriverType = 0
            If driver.IndexOf("SQL Server", StringComparison.OrdinalIgnoreCase) >= 0 Then
                found = GDeclaration.EDBDriverType.ESQLServer
            ElseIf driver.IndexOf("Access", StringComparison.OrdinalIgnoreCase) >= 0 Then
                found = GDeclaration.EDBDriverType.Access
            End If
            If type <> 0 AndAlso type <> found Then Return False
            mName = name
            mType = found
            mAccessDBQ = Value(a, "DBQ")
            mSQLServer = Value(a, "Server")
            mSQLDatabase = Value(a, "Database")
            Return True
        End Function

        Public Sub InitAccess(ByVal name As String, ByVal dbq As String)
            mName = name
            mType = GDeclaration.EDBDriverType.Access
            mAccessDBQ = dbq
            mSQLServer = ""
            mSQLDatabase = ""
        End Sub

        Public Sub InitSQLServer(ByVal name As String, ByVal server As String, ByVal database As String)
            mName = name
            mType = GDeclaration.EDBDriverType.ESQLServer
            mAccessDBQ = ""
            mSQLServer = server
            mSQLDatabase = database
        End Sub

        ''' <summary>Creates the data source (one of the same name is replaced).</summary>
        Public Function AddNew(Optional ByVal GCommit As Boolean = True) As Boolean
            Return Write()
        End Function

        ''' <summary>Writes the data source, whether it exists or not.</summary>
        Public Function Save(Optional ByVal GCommit As Boolean = True) As Boolean
            Return Write()
        End Function

        ''' <summary>Changes an existing data source; False when there is none of that name.</summary>
        Public Function Update(Optional ByVal GCommit As Boolean = True) As Boolean
            If Store().Read(mName) Is Nothing Then Return False
            Return Write()
        End Function

        Public Function Delete(Optional ByVal GCommit As Boolean = True) As Boolean
            Try
                Return Store().Remove(mName)
            Catch ex As Exception
                GMDB.ReportError(ex)
                Return False
            End Try
        End Function

        Private Function Write() As Boolean
            Dim a As New Dictionary(Of String, String)
            If mType = GDeclaration.EDBDriverType.ESQLServer Then
                a("Driver") = DsnStore.SqlServerDriver
                a("Server") = mSQLServer
                a("Database") = mSQLDatabase
            Else
                a("Driver") = DsnStore.AccessDriver
                a("DBQ") = mAccessDBQ
            End If
            Try
                Store().Write(mName, a)
                Return True
            Catch ex As Exception
                GMDB.ReportError(ex)
                Return False
            End Try
        End Function

        Private Shared Function Store() As DsnStore
            Return New DsnStore(GBGlobal.GB.G7Path & "\odbc.ini")
        End Function

        Private Shared Function Value(ByVal a As Dictionary(Of String, String), ByVal key As String) As String
            If a.ContainsKey(key) Then Return a(key)
            Return ""
        End Function

    End Class

End Namespace
