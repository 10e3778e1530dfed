Namespace GBasic

    ''' <summary>
    ''' A framework global that owns one database, reached through the data source that the
    ''' season's settings name: GPath\INI\&lt;Name&gt;.ini, [Database] &lt;Name&gt;. A database kept per
    ''' company has the company code after that name. Failures fill GB.Error. The database dialog
    ''' configures it as an IDatabaseConfigurator: scripts &lt;Name&gt;.jpa (creation) and &lt;Name&gt;.G7
    ''' (copy from Access).
    ''' </summary>
    Public MustInherit Class GDBGlobal
        Implements IDatabaseConfigurator

        Private ReadOnly mName As String
        Private ReadOnly mPerCompany As Boolean
        Private mDB As GMDB
        Private mDSN As String = ""

        Protected Sub New(ByVal name As String, ByVal perCompany As Boolean)
            mName = name
            mPerCompany = perCompany
        End Sub

        Public ReadOnly Property [Error]() As GError
            Get
                Return GBGlobal.GB.Error
            End Get
        End Property

        ''' <summary>The name of the data source in use (empty before Init).</summary>
        Public ReadOnly Property DSN() As String
            Get
                Return mDSN
            End Get
        End Property

        Public ReadOnly Property IsConnected() As Boolean
            Get
                Return mDB IsNot Nothing
            End Get
        End Property

        ''' <summary>The driver of the database: that of the open connection, else that of the data source.</summary>
        Public ReadOnly Property BaseType() As GDeclaration.EDBDriverType
            Get
                If mDB IsNot Nothing Then Return mDB.BaseType
                Dim source As New GDsn
                If source.Find(mDSN) Then Return source.Type
                Return CType(0, GDeclaration.EDBDriverType)
            End Get
        End Property

        ''' <summary>The settings file of this database in the active season.</summary>
        Protected ReadOnly Property Config() As GConfig
            Get
                Return New GConfig(GBGlobal.GB.GPath & "\INI\" & mName & ".ini")
            End Get
        End Property

        ''' <summary>The name of the data source of this database (for that company when kept per company).</summary>
        Protected Function DSNName(ByVal companyCode As String) As String
            Dim name As String = mName
            Config.ReadString("Database", mName, mName, name)
            If mPerCompany Then name &= companyCode
            Return name
        End Function

        ''' <summary>The data source of this database (for that company when kept per company); Nothing when there is none.</summary>
        Public Function GetDSN(Optional ByVal companyCode As String = "") As GDsn
            Dim source As New GDsn
            If source.Find(DSNName(companyCode)) Then Return source
            GBGlobal.GB.Error.InitWithString("Data source " & DSNName(companyCode) & " not found.", GDeclaration.EErrorLevel.EError, mName, "GetDSN", companyCode)
            Return Nothing
        End Function

        Private Function DSNOf(ByVal companyCode As String) As GDsn Implements IDatabaseConfigurator.GetDSN
            Return GetDSN(companyCode)
        End Function

        Protected Overridable ReadOnly Property HasPhotoPath() As Boolean Implements IDatabaseConfigurator.HasPhotoPath
            Get
                Return False
            End Get
        End Property

        Private ReadOnly Property ScriptName() As String Implements IDatabaseConfigurator.ScriptName
            Get
                Return mName & ".jpa"
            End Get
        End Property

        Private ReadOnly Property DataTransfertScriptName() As String Implements IDatabaseConfigurator.DataTransfertScriptName
            Get
                Return mName & ".G7"
            End Get
        End Property

        Private ReadOnly Property JobType() As GDeclaration.EDBJob Implements IDatabaseConfigurator.JobType
            Get
                Return GDeclaration.EDBJob.EDBJUser
            End Get
        End Property

        ''' <summary>The SQL Server database name of this database for a company and a season.</summary>
        Public Function SQLServerDBName(ByVal companyCode As String, ByVal seasonCode As String) As String Implements IDatabaseConfigurator.SQLServerDBName
            Return mName & "_" & companyCode & "_" & seasonCode
        End Function

        ''' <summary>Names the data source (that of the company when kept per company) and connects to it.</summary>
        Protected Function InitDB(ByVal companyCode As String) As Boolean
            DisconnectDB()
            mDSN = DSNName(companyCode)
            Return ConnectDB()
        End Function

        ''' <summary>Starts GB when it has not been started, then opens the database of the company (GB.Error filled when it cannot).</summary>
        Protected Function InitCompany(ByVal companyCode As String) As Boolean
            If Not GBGlobal.GB.Initialized AndAlso Not GBGlobal.GB.Init() Then Return False
            If InitDB(companyCode) Then Return True
            GetDSN(companyCode) ' an unknown data source fills GB.Error
            Return False
        End Function

        Public Function ConnectDB() As Boolean
            DisconnectDB()
            Dim db As New GMDB
            If Not db.Init(mDSN) Then Return False
            mDB = db
            Return True
        End Function

        Public Sub DisconnectDB()
            If mDB IsNot Nothing Then
                mDB.Dispose()
                mDB = Nothing
            End If
        End Sub

        ''' <summary>The open connection; connects first when it is closed (a database not kept per company to its data source, also before Init).</summary>
        Protected ReadOnly Property DB() As GMDB
            Get
                If mDB Is Nothing AndAlso mDSN = "" AndAlso Not mPerCompany AndAlso GBGlobal.GB.Initialized Then mDSN = DSNName("")
                If mDB Is Nothing Then ConnectDB()
                Return mDB
            End Get
        End Property

        ''' <summary>Runs the framework's own query, its values given as parameters @p0, @p1 ...; Nothing when it fails.</summary>
        Friend Function Query(ByVal sql As String, ByVal ParamArray values As Object()) As DataTable
            Return If(DB Is Nothing, Nothing, DB.Query(sql, values))
        End Function

        ''' <summary>Runs the framework's own statement, its values given as parameters @p0, @p1 ...</summary>
        Friend Function Execute(ByVal sql As String, ByVal ParamArray values As Object()) As Boolean
            Return DB IsNot Nothing AndAlso DB.Execute(sql, values)
        End Function

        Public Function ExecuteQuery(ByVal sql As String) As Boolean
            Return DB IsNot Nothing AndAlso DB.ExecuteQuery(sql)
        End Function

        Public Function ExecuteQueryWithResult(ByVal sql As String, ByRef result As GMDBResultSet, ByRef nbr As Integer) As Boolean
            Return DB IsNot Nothing AndAlso DB.ExecuteQueryWithResult(sql, result, nbr)
        End Function

        Public Function ExecuteQueryWithResultNoNbr(ByVal sql As String, ByRef result As GMDBResultSet) As Boolean
            Return DB IsNot Nothing AndAlso DB.ExecuteQueryWithResultNoNbr(sql, result)
        End Function

        ''' <summary>
        ''' Writes the driver (and the server for SQL Server) into this database's settings file,
        ''' [Database] DriverType and Server, as the season's other settings files hold them.
        ''' </summary>
        Public Function WriteDriverTypeInConfig(ByVal driver As GDeclaration.EDBDriverType, ByVal server As String) As Boolean
            Dim file As GConfig = Config
            Dim ok As Boolean = file.WriteString("Database", "DriverType", If(driver = GDeclaration.EDBDriverType.ESQLServer, "SQLSERVER", "ACCESS"))
            Return ok AndAlso file.WriteString("Database", "Server", server)
        End Function

    End Class

End Namespace
