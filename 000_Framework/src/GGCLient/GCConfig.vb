Namespace GGCLient

    ''' <summary>The clients' settings (table CConfig, one row): how many cards a new client may hold.</summary>
    Public Class GCConfig

        Public CardQuantity As Integer

    End Class

End Namespace
