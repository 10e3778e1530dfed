Namespace SkiData.ElectronicPayment

    ''' <summary>
    ''' Stand-in for a payment terminal plugin (the sample's PaymentTerminalPlugins\Sample.plugin
    ''' names it): a terminal taking credit cards (mode C) and debit cards (mode D).
    ''' </summary>
    Public Class SampleTerminal
        Implements ITerminal, IPaymentSelector

        Public Function GetPaymentSelectors() As IEnumerable(Of PaymentSelector) Implements IPaymentSelector.GetPaymentSelectors
            Return {New PaymentSelector("Credit card", "C"), New PaymentSelector("Debit card", "D")}
        End Function

    End Class

End Namespace
