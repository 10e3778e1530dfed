Imports GBasic

Namespace GDta

    ''' <summary>A 1-based keyed collection of order items (see GGenericCollection).</summary>
    Public Class GCollectionGOrderItem
        Inherits GGenericCollection(Of GOrderItem)

    End Class

End Namespace
