Imports GBasic

Namespace GInvoicing

    ''' <summary>The invoicing database as the database dialog configures it: the same data source as GI's.</summary>
    Public Class GGInvoicing
        Inherits GDBGlobal

        Public Sub New()
            MyBase.New("GInvoicing", True)
        End Sub

    End Class

End Namespace
