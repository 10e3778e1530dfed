Imports GBasic

Namespace GAccount

    ''' <summary>The accounting database as the database dialog configures it: the same data source as GA's.</summary>
    Public Class GGAccount
        Inherits GDBGlobal

        Public Sub New()
            MyBase.New("GAccount", True)
        End Sub

    End Class

End Namespace
