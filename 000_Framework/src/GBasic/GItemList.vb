Namespace GBasic

    ''' <summary>A 1-based list of GItem for a list box; withEmpty starts it with an empty entry.</summary>
    Public Class GItemList
        Inherits GGenericCollection(Of GItem)

        Public Sub New(ByVal withEmpty As Boolean)
            If withEmpty Then Add(New GItem)
        End Sub

    End Class

End Namespace
