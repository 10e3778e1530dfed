Namespace GBasic

    ''' <summary>A 1-based keyed collection of GBDouble (see GGenericCollection).</summary>
    Public Class GCollectionGBDouble
        Inherits GGenericCollection(Of GBDouble)

    End Class

End Namespace
