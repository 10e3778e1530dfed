Namespace SkiData.ElectronicPayment

    ''' <summary>
    ''' Stand-in for the card payment SDK's ITerminal: the class a payment terminal plugin (.plugin
    ''' file) names implements it; GDevice only creates it.
    ''' </summary>
    Public Interface ITerminal
    End Interface

End Namespace
