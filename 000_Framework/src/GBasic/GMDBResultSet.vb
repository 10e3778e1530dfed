Namespace GBasic

    ''' <summary>
    ''' The rows a GMDB query gave, read one after the other: rdoColumns("X").Value (or rs("X").Value)
    ''' in the current row, MoveNext until EOF. Column names are found whatever their case.
    ''' </summary>
    Public Class GMDBResultSet

        ''' <summary>
        ''' Close sets this to Nothing; EOF then reports True, so MoveNext and every value read
        ''' throw instead of reaching a missing table.
        ''' </summary>
        Friend Table As DataTable
        ''' <summary>
        ''' The current row's index, starting at 0 on the first row. With 3 rows, positions 0 to 2
        ''' can be read, and 3 is EOF.
        ''' </summary>
        Private mPosition As Integer

        Friend Sub New(ByVal table As DataTable)
            Me.Table = table
        End Sub

        ''' <summary>
        ''' A string index takes the first column whose name matches. Any other index is turned into
        ''' a column position with CInt.
        ''' </summary>
        Public ReadOnly Property rdoColumns(ByVal index As Object) As GMDBColumn
            Get
                If TypeOf index Is String Then
                    For i As Integer = 0 To Table.Columns.Count - 1
                        If String.Compare(Table.Columns(i).ColumnName, CStr(index), StringComparison.OrdinalIgnoreCase) = 0 Then Return New GMDBColumn(Me, i)
                    Next
                    ' An unknown name throws rather than giving Nothing.
                    Throw New IndexOutOfRangeException("Column not found: " & CStr(index))
                End If
                ' The number is not checked here. A bad position shows only when Value reads the
                ' row.
                Return New GMDBColumn(Me, CInt(index))
            End Get
        End Property

        ''' <summary>rs("X") is rs.rdoColumns("X").</summary>
        Default Public ReadOnly Property Item(ByVal index As Object) As GMDBColumn
            Get
                Return rdoColumns(index)
            End Get
        End Property

        Public ReadOnly Property EOF() As Boolean
            Get
                Return Table Is Nothing OrElse mPosition >= Table.Rows.Count
            End Get
        End Property

        Public Sub MoveNext()
            If EOF Then Throw New InvalidOperationException("No current row")
            mPosition += 1
        End Sub

        Public Sub MoveLast()
            ' For 5 rows this gives 4. For none it gives 0, which equals Rows.Count, so EOF stays
            ' True.
            mPosition = Math.Max(0, Table.Rows.Count - 1)
        End Sub

        Public Function FieldCount() As Integer
            Return Table.Columns.Count
        End Function

        Public Sub Close()
            Table = Nothing
        End Sub

        Friend Function CurrentRow(ByVal index As Integer) As Object
            If EOF Then Throw New InvalidOperationException("No current row")
            Return Table.Rows(mPosition)(index)
        End Function

    End Class

End Namespace
