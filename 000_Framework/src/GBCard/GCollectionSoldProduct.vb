Imports GBasic

Namespace GBCard

    ''' <summary>A 1-based keyed collection of GSoldProduct (see GGenericCollection).</summary>
    Public Class GCollectionSoldProduct
        Inherits GGenericCollection(Of GSoldProduct)

    End Class

End Namespace
