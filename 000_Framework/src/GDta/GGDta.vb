Imports GBasic

Namespace GDta

    ''' <summary>GDta's shared services.</summary>
    Public Class GGDta

        Private Shared ReadOnly mDatabase As New DtaDatabase

        ''' <summary>The online-order database as the database dialog configures it.</summary>
        Public Shared Function GetDatabaseConfigurator() As IDatabaseConfigurator
            Return mDatabase
        End Function

        ''' <summary>The online-order database: the data source GPath\INI\GDta.ini [Database] GDta names.</summary>
        Private Class DtaDatabase
            Inherits GDBGlobal

            Public Sub New()
                MyBase.New("GDta", False)
            End Sub

        End Class

    End Class

End Namespace
