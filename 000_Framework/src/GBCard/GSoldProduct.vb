Imports GBasic

Namespace GBCard

    ''' <summary>A product sold onto a card, and the credit (miles) it brings.</summary>
    Public Class GSoldProduct

        Public TicketCompanyCode As New GBString
        Public TicketCode As New GBString
        Public TicketMinUnit As Short
        Public TicketUsage As Short
        Public PriceGroupCompanyCode As New GBString
        Public PriceGroupCode As New GBString
        Public Quantity As Integer
        Public Amount As New GBDouble
        Public ValidityStartDate As New GBDate
        Public Type As GDeclaration.ESoldProductType
        Public Credit As Integer

    End Class

End Namespace
