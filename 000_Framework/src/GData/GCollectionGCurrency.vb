Imports GBasic

Namespace GData

    ''' <summary>A 1-based keyed collection of GCurrency (see GGenericCollection).</summary>
    Public Class GCollectionGCurrency
        Inherits GGenericCollection(Of GCurrency)

    End Class

End Namespace
