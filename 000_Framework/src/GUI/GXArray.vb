Namespace GUI

    ''' <summary>
    ''' A two-dimensional array with bounds of its own (VB6's XArray) that feeds a grid. Redim keeps
    ''' the values within the new bounds; a value never set is DBNull. Its values live in a DataTable
    ''' that the grid shows, so a change is seen by a grid already bound.
    ''' </summary>
    Public Class GXArray

        Private ReadOnly mTable As New DataTable
        Private mRow0 As Integer
        Private mCol0 As Integer

        ''' <summary>Bounds rows r0 to r1, columns c0 to c1 (r1 = r0 - 1: no row).</summary>
        Public Sub [Redim](ByVal r0 As Integer, ByVal r1 As Integer, ByVal c0 As Integer, ByVal c1 As Integer)
            mRow0 = r0
            mCol0 = c0
            While mTable.Columns.Count > Math.Max(0, c1 - c0 + 1)
                mTable.Columns.RemoveAt(mTable.Columns.Count - 1)
            End While
            While mTable.Columns.Count < c1 - c0 + 1
                mTable.Columns.Add(CStr(mTable.Columns.Count), GetType(Object))
            End While
            While mTable.Rows.Count > Math.Max(0, r1 - r0 + 1)
                mTable.Rows.RemoveAt(mTable.Rows.Count - 1)
            End While
            While mTable.Rows.Count < r1 - r0 + 1
                mTable.Rows.Add(mTable.NewRow())
            End While
        End Sub

        Public Property Value(ByVal r As Integer, ByVal c As Integer) As Object
            Get
                Return mTable.Rows(r - mRow0)(c - mCol0)
            End Get
            Set(ByVal v As Object)
                mTable.Rows(r - mRow0)(c - mCol0) = If(v Is Nothing, DBNull.Value, v)
            End Set
        End Property

        ''' <summary>The grid shows this array: one grid row per row, one grid column per column.</summary>
        Public Sub BindToGrid(ByVal grid As C1.Win.C1TrueDBGrid.C1TrueDBGrid)
            grid.DataSource = mTable
        End Sub

    End Class

End Namespace
