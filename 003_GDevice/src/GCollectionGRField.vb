''' <summary>
''' Holds GRField items, with every member inherited from GGenericCollection.
''' </summary>
Public Class GCollectionGRField
    Inherits GBasic.GGenericCollection(Of GRField)

End Class
