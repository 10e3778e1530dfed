Namespace GBasic

    ''' <summary>A 1-based keyed collection of String (see GGenericCollection).</summary>
    Public Class GCollectionString
        Inherits GGenericCollection(Of String)

    End Class

End Namespace
