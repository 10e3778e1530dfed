''' <summary>
''' A GGenericCollection of GRRental items, declaring no members of its own.
''' </summary>
Public Class GCollectionGRRental
    Inherits GBasic.GGenericCollection(Of GRRental)

End Class
