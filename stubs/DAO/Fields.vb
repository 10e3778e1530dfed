' Stand-in for Microsoft DAO 3.6's Fields: the columns of a recordset or of a table, by index or by
' name (names compared without case, as Jet does).
Imports System.Collections.Generic

Namespace DAO

    Public Class Fields

        Private ReadOnly mOwner As Recordset
        Private ReadOnly mColumns As List(Of KeyValuePair(Of String, String))

        Friend Sub New(ByVal owner As Recordset, ByVal columns As List(Of KeyValuePair(Of String, String)))
            mOwner = owner
            mColumns = columns
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return mColumns.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Object) As Field
            Get
                Dim i As Integer = IndexOf(index)
                Return New Field(mOwner, i, mColumns(i).Key, mColumns(i).Value)
            End Get
        End Property

        Friend Function IndexOf(ByVal index As Object) As Integer
            If TypeOf index Is String Then
                For i As Integer = 0 To mColumns.Count - 1
                    If String.Equals(mColumns(i).Key, CStr(index), StringComparison.OrdinalIgnoreCase) Then Return i
                Next
                ' A missing name or index throws IndexOutOfRangeException here, where DAO raises
                ' its COM error 3265, "Item not found in this collection".
                Throw New IndexOutOfRangeException("Item not found in this collection: " & CStr(index))
            End If
            Dim n As Integer = CInt(index)
            If n < 0 OrElse n >= mColumns.Count Then Throw New IndexOutOfRangeException("Item not found in this collection: " & n)
            Return n
        End Function

    End Class

End Namespace
