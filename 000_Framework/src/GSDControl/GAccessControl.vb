Imports GBasic

Namespace GSDControl

    ''' <summary>
    ''' An access control (the gates that check the tickets) and its database, the data source
    ''' GPath\INI\GSDControl.ini [Database] GSDControl names.
    ''' </summary>
    Public Class GAccessControl
        Inherits GDBGlobal

        ''' <summary>The access control in use: Nothing until a host starts one (this installation has none).</summary>
        Public Shared CurrentAccessControl As GAccessControl

        Public Sub New()
            MyBase.New("GSDControl", False)
        End Sub

    End Class

End Namespace
