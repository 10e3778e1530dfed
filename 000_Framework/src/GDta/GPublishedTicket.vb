Imports GBasic

Namespace GDta

    ''' <summary>
    ''' A ticket a contract publishes (table PublishedTicket): the product, consumer category and price
    ''' category the sale channel sells, and the ticket of a price group that the cash desk sells for it.
    ''' </summary>
    Public Class GPublishedTicket

        Public CompanyCode As New GBString
        Public InternalRef As Double
        Public ProductID As New GBString
        Public ConsumerCategoryID As New GBString
        Public PriceCategoryID As New GBString
        Public PriceGroupCompanyCode As New GBString
        Public PriceGroupCode As New GBString
        Public TicketCompanyCode As New GBString
        Public TicketCode As New GBString
        Public TicketMinUnit As Short
        Public TicketUsage As Short
        ''' <summary>The ticket needs an access-control number.</summary>
        Public IsControlled As New GBBoolean

        Friend Sub Read(ByVal r As DataRow)
            CompanyCode.SQLToVB(r("CompanyCode"))
            InternalRef = Val(r("InternalRef") & "")
            ProductID.SQLToVB(r("ProductID"))
            ConsumerCategoryID.SQLToVB(r("ConsumerCategoryID"))
            PriceCategoryID.SQLToVB(r("PriceCategoryID"))
            PriceGroupCompanyCode.SQLToVB(r("PriceGroupCompanyCode"))
            PriceGroupCode.SQLToVB(r("PriceGroupCode"))
            TicketCompanyCode.SQLToVB(r("TicketCompanyCode"))
            TicketCode.SQLToVB(r("TicketCode"))
            TicketMinUnit = CShort(Val(r("TicketMinUnit") & ""))
            TicketUsage = CShort(Val(r("TicketUsage") & ""))
            IsControlled.SQLToVB(r("IsControlled"))
        End Sub

    End Class

End Namespace
