Imports GBasic

Namespace GData

    ''' <summary>A 1-based keyed collection of GCustomer (see GGenericCollection).</summary>
    Public Class GCollectionGCustomer
        Inherits GGenericCollection(Of GCustomer)

    End Class

End Namespace
