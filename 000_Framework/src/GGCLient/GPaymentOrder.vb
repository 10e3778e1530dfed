Imports GBasic

Namespace GGCLient

    ''' <summary>The payment of a client's order (table PaymentOrder).</summary>
    Public Class GPaymentOrder

        Public CompanyCode As New GBString
        Public Code As New GBString
        Public Client_Code As New GBString
        Public ContractCustomer_Code As New GBString
        Public ContractCustomer_CompanyCode As New GBString
        Public Amount As New GBDouble
        Public CurrencyAmount As New GBDouble
        Public CurrencyCode As New GBString
        Public Currency_CompanyCode As New GBString
        Public MainCurrencyCode As New GBString
        Public MainCurrency_CompanyCode As New GBString
        Public PaymentTypeCode As New GBString
        Public Payment_CompanyCode As New GBString
        Public PaymentDate As New GBDate
        Public CancelDate As New GBDate
        Public Comment As New GBString
        Public ExternalRef As New GBString
        ''' <summary>
        ''' InternalStatus and WorkTable are plain enum fields rather than GB wrappers like the
        ''' fields above, so they start at the enum's zero value instead of as new objects.
        ''' </summary>
        Public InternalStatus As GDeclaration.EPayOrderInternalStatus
        Public WorkTable As GDeclaration.EPaymentOrderWorkTable

        ''' <summary>Adds the payment order; in one transaction when GCommit is set.</summary>
        Public Function AddNew(ByVal GCommit As Boolean) As Boolean
            ' Hands WriteRow the table name and this object with no name pairs, unlike
            ' GMileHisto.Add, which renames ClientCode and Quantity; the Boolean returned is
            ' WriteRow's own.
            Return GGCGlobal.GGC.WriteRow("PaymentOrder", Me, GCommit)
        End Function

    End Class

End Namespace
