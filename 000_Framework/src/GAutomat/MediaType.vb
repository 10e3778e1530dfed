Namespace GAutomat

    ''' <summary>What a stack of the vending machine's cash unit holds.</summary>
    Public Enum MediaType
        Banknotes = 0
        Coins = 1
    End Enum

End Namespace
