Imports GBasic

Namespace GTempo

    ''' <summary>The prepaid card database: the data source GPath\INI\GTempo.ini [Database] GTempo names.</summary>
    Public Class GGTEMPO
        Inherits GDBGlobal

        Public Sub New()
            MyBase.New("GTempo", False)
        End Sub

        ''' <summary>Starts GB when it has not been started, then opens the card database.</summary>
        Public Function Init() As Boolean
            Return InitCompany("")
        End Function

    End Class

End Namespace
