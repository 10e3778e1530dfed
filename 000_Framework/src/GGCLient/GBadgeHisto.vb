Imports GBasic

Namespace GGCLient

    ''' <summary>A badge given to a client (table BadgeHisto): its number, its serial number and its kind of card.</summary>
    Public Class GBadgeHisto

        Public CompanyCode As New GBString
        Public NumBadge As New GBString
        Public SerialNumber As New GBString
        Public Client_Code As New GBString
        Public CardType As GData.GDeclaration.ECardType
        Public InsertDate As New GBDate

    End Class

End Namespace
