Imports GBasic

Namespace GStock

    ''' <summary>Stock's shared services.</summary>
    Public Class GGStock

        Private Shared ReadOnly mDatabase As New StockDatabase

        ''' <summary>The stock database as the database dialog configures it.</summary>
        Public Shared Function GetDatabaseConfigurator() As IDatabaseConfigurator
            Return mDatabase
        End Function

        ''' <summary>The stock database: the data source GPath\INI\GStock.ini [Database] GStock names.</summary>
        Private Class StockDatabase
            Inherits GDBGlobal
            Implements IDatabaseConfigurator

            Public Sub New()
                MyBase.New("GStock", False)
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
                    Return "GStock.jpa"
                End Get
            End Property

            Private ReadOnly Property JobType() As GDeclaration.EDBJob Implements IDatabaseConfigurator.JobType
                Get
                    Return GDeclaration.EDBJob.EDBJUser
                End Get
            End Property

            Private ReadOnly Property DataTransfertScriptName() As String Implements IDatabaseConfigurator.DataTransfertScriptName
                Get
                    Return "GStock.G7"
                End Get
            End Property

        End Class

    End Class

End Namespace
