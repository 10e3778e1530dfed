Imports GBasic

Namespace GData

    ''' <summary>A 1-based keyed collection of GCashier (see GGenericCollection).</summary>
    Public Class GCollectionGCashier
        Inherits GGenericCollection(Of GCashier)

    End Class

End Namespace
