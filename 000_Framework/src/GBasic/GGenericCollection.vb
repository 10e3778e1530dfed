Namespace GBasic

    ''' <summary>
    ''' A 1-based collection with optional keys (case-insensitive), as the VB Collection the parts
    ''' were written for: Item(key) raises an error for a missing key, FindItem gives Nothing,
    ''' Item(index) out of range gives Nothing. For Each runs over a copy, so the loop may remove
    ''' items.
    ''' </summary>
    Public Class GGenericCollection(Of T)
        Implements IEnumerable(Of T), ICollection

        Private ReadOnly mItems As New List(Of T)
        Private ReadOnly mKeys As New Dictionary(Of String, T)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>The items themselves; what is added here is in the collection (without a key).</summary>
        Public ReadOnly Property Collection() As IList
            Get
                Return mItems
            End Get
        End Property

        Public ReadOnly Property Count() As Integer Implements ICollection.Count
            Get
                Return mItems.Count
            End Get
        End Property

        ''' <summary>
        ''' Adds item under key, before or after another item (given by 1-based index or by key);
        ''' a position that is not there appends. A key that is already there raises an error.
        ''' </summary>
        Public Sub Add(ByVal item As T, Optional ByVal key As String = Nothing, Optional ByVal before As Object = Nothing, Optional ByVal after As Object = Nothing)
            If Not String.IsNullOrEmpty(key) Then mKeys.Add(key, item)
            Dim i As Integer = Position(before)
            If i = 0 Then
                i = Position(after)
                If i > 0 Then i += 1
            End If
            If i > 0 Then mItems.Insert(i - 1, item) Else mItems.Add(item)
        End Sub

        Private Function Position(ByVal where As Object) As Integer
            If where Is Nothing Then Return 0
            If TypeOf where Is String Then Return IndexOf(FindItem(CStr(where)))
            Dim i As Integer = CInt(where)
            If i < 1 OrElse i > mItems.Count Then Return 0
            Return i
        End Function

        Default Public ReadOnly Property Item(ByVal index As Integer) As T
            Get
                If index < 1 OrElse index > mItems.Count Then Return Nothing
                Return mItems(index - 1)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal key As String) As T
            Get
                Return mKeys(key)
            End Get
        End Property

        Public Function ExistItem(ByVal key As String) As Boolean
            Return key IsNot Nothing AndAlso mKeys.ContainsKey(key)
        End Function

        Public Function FindItem(ByVal key As String) As T
            Dim found As T = Nothing
            If key IsNot Nothing Then mKeys.TryGetValue(key, found)
            Return found
        End Function

        ''' <summary>1-based position of item, 0 when it is not there.</summary>
        Public Function IndexOf(ByVal item As T) As Integer
            Return mItems.IndexOf(item) + 1
        End Function

        Public Sub Remove(ByVal index As Integer)
            If index < 1 OrElse index > mItems.Count Then Exit Sub
            Dim item As T = mItems(index - 1)
            mItems.RemoveAt(index - 1)
            For Each k In mKeys.Where(Function(p) Object.Equals(p.Value, item)).Select(Function(p) p.Key).ToList()
                mKeys.Remove(k)
            Next
        End Sub

        Public Sub Remove(ByVal key As String)
            If ExistItem(key) Then
                mItems.Remove(mKeys(key))
                mKeys.Remove(key)
            End If
        End Sub

        Public Sub Clear()
            mItems.Clear()
            mKeys.Clear()
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return mItems.ToList().GetEnumerator()
        End Function

        Private Function GetEnumeratorObject() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        Private Sub CopyTo(ByVal array As Array, ByVal index As Integer) Implements ICollection.CopyTo
            CType(mItems, ICollection).CopyTo(array, index)
        End Sub

        Private ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
            Get
                Return False
            End Get
        End Property

        Private ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
            Get
                Return CType(mItems, ICollection).SyncRoot
            End Get
        End Property

    End Class

End Namespace
