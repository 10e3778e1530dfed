Namespace GBasic

    ''' <summary>A 1-based keyed collection of GMessage (see GGenericCollection).</summary>
    Public Class GCollectionGMessage
        Inherits GGenericCollection(Of GMessage)

    End Class

End Namespace
