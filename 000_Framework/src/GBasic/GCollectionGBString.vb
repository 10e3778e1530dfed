Namespace GBasic

    ''' <summary>A 1-based keyed collection of GBString (see GGenericCollection).</summary>
    Public Class GCollectionGBString
        Inherits GGenericCollection(Of GBString)

    End Class

End Namespace
