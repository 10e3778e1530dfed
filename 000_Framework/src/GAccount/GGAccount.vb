Imports GBasic

Namespace GAccount

    ''' <summary>The accounting database as the database dialog configures it (through GA).</summary>
    Public Class GGAccount
        Implements IDatabaseConfigurator

        Public ReadOnly Property HasPhotoPath() As Boolean Implements IDatabaseConfigurator.HasPhotoPath
            Get
                Return False
            End Get
        End Property

        Public Function GetDSN(ByVal companyCode As String) As GDsn Implements IDatabaseConfigurator.GetDSN
            Return GAGlobal.GA.GetDSN(companyCode)
        End Function

        Public Function SQLServerDBName(ByVal companyCode As String, ByVal seasonCode As String) As String Implements IDatabaseConfigurator.SQLServerDBName
            Return GAGlobal.GA.SQLServerDBName(companyCode, seasonCode)
        End Function

        Public ReadOnly Property ScriptName() As String Implements IDatabaseConfigurator.ScriptName
            Get
                Return "GAccount.jpa"
            End Get
        End Property

        Public ReadOnly Property JobType() As GDeclaration.EDBJob Implements IDatabaseConfigurator.JobType
            Get
                Return GDeclaration.EDBJob.EDBJUser
            End Get
        End Property

        Public ReadOnly Property DataTransfertScriptName() As String Implements IDatabaseConfigurator.DataTransfertScriptName
            Get
                Return "GAccount.G7"
            End Get
        End Property

    End Class

End Namespace
