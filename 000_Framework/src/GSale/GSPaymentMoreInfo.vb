Imports GBasic

Namespace GSale

    ''' <summary>An information given with a payment (table SPaymentMoreInfo of a shift file), such as the payment's transaction code.</summary>
    Public Class GSPaymentMoreInfo

        Public CompanyCode As New GBString
        Public InternalRef As Double
        Public SCashState_InternalRef As New GBString
        Public SOperation_InternalRef As Double
        Public Code As New GBString
        Public Info As New GBString

    End Class

End Namespace
