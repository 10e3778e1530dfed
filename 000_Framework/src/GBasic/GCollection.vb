Namespace GBasic

    ''' <summary>
    ''' A set of keyed items (GColItem) with the set operations that ticket selections use: the
    ''' items of this set whose keys are (or are not) in another set.
    ''' </summary>
    Public Class GCollection

        Private ReadOnly mItems As New List(Of GColItem)
        Private ReadOnly mKeys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        Public Sub Clear()
            mItems.Clear()
            mKeys.Clear()
        End Sub

        ''' <summary>Adds the item; one already there under its key is kept (True all the same).</summary>
        Public Function Add(ByVal item As GColItem) As Boolean
            If mKeys.Add(item.Key) Then mItems.Add(item)
            Return True
        End Function

        ''' <summary>Fills result with the items of this set whose keys are in other.</summary>
        Public Sub MakeIntersectionWith(ByVal other As GCollection, ByVal result As GCollection)
            For Each i In mItems
                If other.mKeys.Contains(i.Key) Then result.Add(i)
            Next
        End Sub

        ''' <summary>Fills result with the items of this set whose keys are not in other.</summary>
        Public Sub MakeSubtractionWith(ByVal other As GCollection, ByVal result As GCollection)
            For Each i In mItems
                If Not other.mKeys.Contains(i.Key) Then result.Add(i)
            Next
        End Sub

        ''' <summary>Adds every item to col under its key (keys already in col are skipped).</summary>
        Public Sub GetCollection(ByVal col As GCollectionGBString)
            For Each i In mItems
                If col.FindItem(i.Key) Is Nothing Then col.Add(CType(i.Item, GBString), i.Key)
            Next
        End Sub

    End Class

End Namespace
