Imports GBasic

Namespace GDta

    ''' <summary>A property of a published ticket (table PublishedProperty): a key and its value.</summary>
    Public Class GPublishedProperty

        Public PKey As New GBString
        Public PValue As New GBString

        ''' <summary>
        ''' publishedTicketRef is a Double, matching GPublishedTicket.InternalRef, so that field can
        ''' be passed straight in. When no row matches, the result is False and PKey and PValue keep
        ''' their previous values.
        ''' </summary>
        Public Function Find(ByVal companyCode As GBString, ByVal publishedTicketRef As Double, ByVal key As GBString) As Boolean
            Dim r As DataRow = GGDta.Row("SELECT PKey, PValue FROM PublishedProperty WHERE CompanyCode=@p0 AND PublishedTicket_InternalRef=@p1 AND PKey=@p2", companyCode.Value, publishedTicketRef, key.Value)
            If r Is Nothing Then Return False
            PKey.SQLToVB(r("PKey"))
            PValue.SQLToVB(r("PValue"))
            Return True
        End Function

    End Class

End Namespace
