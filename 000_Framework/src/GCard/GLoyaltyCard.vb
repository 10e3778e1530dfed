Imports GBasic

Namespace GCard

    ''' <summary>The loyalty card shown (a client's badge that collects miles) and its management model.</summary>
    Public Class GLoyaltyCard

        Public Card As New GBString
        Public ManagementModel As New GBString

        ''' <summary>
        ''' Shows the badge's loyalty card (table LoyaltyCard of the clients' database): its number into
        ''' cardNumber, Card and ManagementModel. False when the badge is no loyalty card.
        ''' </summary>
        Public Function ShowLoyaltyCard(ByVal badge As GGCLient.GBadgeHisto, ByRef cardNumber As GBString) As Boolean
            Dim rows As DataTable = GGCLient.GGCGlobal.GGC.Query("SELECT ManagementModel FROM LoyaltyCard WHERE CompanyCode=@p0 AND NumBadge=@p1", badge.CompanyCode.Value, badge.NumBadge.Value)
            If rows Is Nothing OrElse rows.Rows.Count = 0 Then Return False
            Card.Value = badge.NumBadge.Value
            ManagementModel.SQLToVB(rows.Rows(0)(0))
            If cardNumber Is Nothing Then cardNumber = New GBString
            cardNumber.Value = Card.Value
            Return True
        End Function

    End Class

End Namespace
