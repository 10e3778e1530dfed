Namespace GBCard

    ''' <summary>What a transaction credits to a loyalty card: its sold products, each with its credit.</summary>
    Public Class GCreditParameter

        Public SoldProducts As GCollectionSoldProduct

    End Class

End Namespace
