Namespace GDta

    ''' <summary>An attribute of a ticket item (table TicketItemAttribute).</summary>
    Public Class GTicketItemAttribute
        Inherits GOrderAttribute

    End Class

End Namespace
