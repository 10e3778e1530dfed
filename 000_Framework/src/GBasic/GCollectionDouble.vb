Namespace GBasic

    ''' <summary>A 1-based keyed collection of Double (see GGenericCollection).</summary>
    Public Class GCollectionDouble
        Inherits GGenericCollection(Of Double)

    End Class

End Namespace
