Namespace SkiData.ElectronicPayment

    ''' <summary>Stand-in for the card payment SDK's PaymentSelector: a payment mode of a terminal, its label and its key.</summary>
    Public Class PaymentSelector

        Public ReadOnly Label As String
        Public ReadOnly Key As String

        Public Sub New(ByVal label As String, ByVal key As String)
            Me.Label = label
            Me.Key = key
        End Sub

    End Class

End Namespace
