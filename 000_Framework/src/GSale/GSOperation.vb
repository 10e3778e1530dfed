Imports GBasic

Namespace GSale

    ''' <summary>An operation of a shift: one row of table SOperation (a sale, a payment, a transaction's opening).</summary>
    Public Class GSOperation

        Public CompanyCode As New GBString
        Public InternalRef As Double
        Public TransactionCode As Integer
        Public OperationType As GDeclaration.EOperation
        Public ContractCustomerCode As New GBString
        Public ClientCompanyCode As New GBString
        Public ClientCode As New GBString
        Public OrderCompanyCode As New GBString
        Public OrderCode As New GBString
        Public PriceGroupCode As New GBString
        Public TicketCompanyCode As New GBString
        Public TicketCode As New GBString
        Public TicketLabel As New GBString
        Public TicketMinUnit As Integer
        Public TicketPrice As New GBDouble
        Public Quantity As Integer
        Public Amount As New GBDouble
        Public Difference As New GBDouble
        Public Usage As Integer
        Public LinkQuantity As Integer
        Public MainInternalRef As Double
        Public PaymentTypeCode As New GBString
        Public CurrencyCode As New GBString
        Public MainCurrencyCode As New GBString

    End Class

End Namespace
