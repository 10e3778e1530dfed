Namespace GSDControl

    ''' <summary>An online reservation as the access control knows it: the web cash desk's client id and the ticket item.</summary>
    Public Class DTAReservationIdView

        Public ClientId As String = ""
        Public TicketItemId As String = ""

    End Class

End Namespace
