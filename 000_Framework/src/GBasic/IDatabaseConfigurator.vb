Namespace GBasic

    ''' <summary>
    ''' A component's database as the database dialog configures it: its data source (for a company),
    ''' the name its SQL Server database takes, the scripts that create it and fill it from Access.
    ''' </summary>
    Public Interface IDatabaseConfigurator

        ''' <summary>Whether the component keeps photos beside its database (the clients' photo folder).</summary>
        ReadOnly Property HasPhotoPath() As Boolean

        ''' <summary>The data source of the database of that company; Nothing (GB.Error filled) when there is none.</summary>
        Function GetDSN(ByVal companyCode As String) As GDsn

        ''' <summary>The name of the SQL Server database for a company and a season.</summary>
        Function SQLServerDBName(ByVal companyCode As String, ByVal seasonCode As String) As String

        ''' <summary>The script (in GSQLServer.GetScriptPath) that creates the SQL Server database.</summary>
        ReadOnly Property ScriptName() As String

        ''' <summary>Who the database is for.</summary>
        ReadOnly Property JobType() As GDeclaration.EDBJob

        ''' <summary>The script (in GSQLServer.GetScriptPath) that lists the tables copied from Access to SQL Server.</summary>
        ReadOnly Property DataTransfertScriptName() As String

    End Interface

End Namespace
