Imports GBasic

Namespace GDta

    ''' <summary>DTA's shared services (the online-order database).</summary>
    Public Class GGDta

        Private Shared ReadOnly mDatabase As New DtaDatabase

        ''' <summary>The DTA database as the database dialog configures it.</summary>
        Public Shared Function GetDatabaseConfigurator() As IDatabaseConfigurator
            Return mDatabase
        End Function

        ''' <summary>The DTA database: the data source GPath\INI\GDta.ini [Database] GDta names.</summary>
        Private Class DtaDatabase
            Inherits GDBGlobal
            Implements IDatabaseConfigurator

            Public Sub New()
                MyBase.New("GDta", False)
            End Sub

            Private ReadOnly Property HasPhotoPath() As Boolean Implements IDatabaseConfigurator.HasPhotoPath
                Get
                    Return False
                End Get
            End Property

            Private Function DSNOf(ByVal companyCode As String) As GDsn Implements IDatabaseConfigurator.GetDSN
                Return GetDSN(companyCode)
            End Function

            Private Function DBNameOf(ByVal companyCode As String, ByVal seasonCode As String) As String Implements IDatabaseConfigurator.SQLServerDBName
                Return SQLServerDBName(companyCode, seasonCode)
            End Function

            Private ReadOnly Property ScriptName() As String Implements IDatabaseConfigurator.ScriptName
                Get
                    Return "GDta.jpa"
                End Get
            End Property

            Private ReadOnly Property JobType() As GDeclaration.EDBJob Implements IDatabaseConfigurator.JobType
                Get
                    Return GDeclaration.EDBJob.EDBJUser
                End Get
            End Property

            Private ReadOnly Property DataTransfertScriptName() As String Implements IDatabaseConfigurator.DataTransfertScriptName
                Get
                    Return "GDta.G7"
                End Get
            End Property

        End Class

    End Class

End Namespace
