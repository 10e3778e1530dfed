Imports GBasic

Namespace GData

    ''' <summary>A 1-based keyed collection of GPaymentType (see GGenericCollection).</summary>
    Public Class GCollectionGPaymentType
        Inherits GGenericCollection(Of GPaymentType)

    End Class

End Namespace
