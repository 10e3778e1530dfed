Imports GBasic

Namespace GData

    ''' <summary>A 1-based keyed collection of GContractCustomer (see GGenericCollection).</summary>
    Public Class GCollectionGContractCustomer
        Inherits GGenericCollection(Of GContractCustomer)

    End Class

End Namespace
