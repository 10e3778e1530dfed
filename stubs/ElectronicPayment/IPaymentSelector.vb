Namespace SkiData.ElectronicPayment

    ''' <summary>Stand-in for the card payment SDK's IPaymentSelector: a terminal that tells the payment modes it takes.</summary>
    Public Interface IPaymentSelector
        Function GetPaymentSelectors() As IEnumerable(Of PaymentSelector)
    End Interface

End Namespace
