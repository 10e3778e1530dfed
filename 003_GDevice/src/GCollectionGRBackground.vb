''' <summary>
''' A typed collection of GRBackground items that adds nothing to GGenericCollection.
''' </summary>
Public Class GCollectionGRBackground
    Inherits GBasic.GGenericCollection(Of GRBackground)

End Class
