Imports GBasic

Namespace GStock

    ''' <summary>GStock's shared services.</summary>
    Public Class GGStock

        Private Shared ReadOnly mDatabase As New StockDatabase

        ''' <summary>The stock database as the database dialog configures it.</summary>
        Public Shared Function GetDatabaseConfigurator() As IDatabaseConfigurator
            Return mDatabase
        End Function

        ''' <summary>The stock database: the data source GPath\INI\GStock.ini [Database] GStock names.</summary>
        Private Class StockDatabase
            Inherits GDBGlobal

            Public Sub New()
                MyBase.New("GStock", False)
            End Sub

        End Class

    End Class

End Namespace
