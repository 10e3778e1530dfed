Namespace GBasic

    ''' <summary>A 1-based keyed collection of GCriteria (see GGenericCollection).</summary>
    Public Class GCollectionGCriteria
        Inherits GGenericCollection(Of GCriteria)

    End Class

End Namespace
