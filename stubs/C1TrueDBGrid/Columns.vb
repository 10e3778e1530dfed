' Stand-in for ComponentOne True DBGrid for .NET (C1.Win.C1TrueDBGrid): the grid's data columns
' (caption, current row's text) and a split's display columns (visibility, width, sizing, style,
' style events), each kept by index and applied to the DataGridView column of that index. They
' may be set before the grid is bound, as the forms do.
Imports System.Collections.Generic
Imports System.Windows.Forms

Namespace C1.Win.C1TrueDBGrid

    Public Class C1DataColumn

        Private ReadOnly mGrid As C1TrueDBGrid
        Private ReadOnly mIndex As Integer
        Private mCaption As String = ""

        Friend Sub New(ByVal grid As C1TrueDBGrid, ByVal index As Integer)
            mGrid = grid
            mIndex = index
        End Sub

        ''' <summary>The column's heading.</summary>
        Public Property Caption() As String
            Get
                Return mCaption
            End Get
            Set(ByVal value As String)
                mCaption = value
                mGrid.ApplyColumn(mIndex)
            End Set
        End Property

        ''' <summary>The text of this column in the current row (the first row until one is chosen; "" without rows).</summary>
        Public ReadOnly Property Text() As String
            Get
                Return mGrid.CellText(Math.Max(0, mGrid.CurrentCellAddress.Y), mIndex)
            End Get
        End Property

    End Class

    Public Class C1DataColumnCollection

        Private ReadOnly mGrid As C1TrueDBGrid
        Private ReadOnly mList As New List(Of C1DataColumn)

        Friend Sub New(ByVal grid As C1TrueDBGrid)
            mGrid = grid
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As C1DataColumn
            Get
                While mList.Count <= index
                    mList.Add(New C1DataColumn(mGrid, mList.Count))
                End While
                Return mList(index)
            End Get
        End Property

    End Class

    Public Class C1DisplayColumn

        Private ReadOnly mGrid As C1TrueDBGrid
        Private ReadOnly mIndex As Integer
        Private mVisible As Boolean = True
        Private mWidth As Integer = -1
        Private mAllowSizing As Boolean = True

        ''' <summary>When True, the grid raises FetchCellStyle for each cell of the column it draws.</summary>
        Public FetchStyle As Boolean
        Public ReadOnly Style As Style
        Public ReadOnly HeadingStyle As Style

        Friend Sub New(ByVal grid As C1TrueDBGrid, ByVal index As Integer)
            mGrid = grid
            mIndex = index
            Style = New Style(Me)
            HeadingStyle = New Style(Me)
        End Sub

        Public Property Visible() As Boolean
            Get
                Return mVisible
            End Get
            Set(ByVal value As Boolean)
                mVisible = value
                Apply()
            End Set
        End Property

        ''' <summary>Width in pixels (the DataGridView column's once the grid is bound).</summary>
        Public Property Width() As Integer
            Get
                If mIndex < mGrid.ColumnCount Then Return mGrid.GridColumn(mIndex).Width
                Return If(mWidth < 0, 0, mWidth)
            End Get
            Set(ByVal value As Integer)
                mWidth = value
                Apply()
            End Set
        End Property

        ''' <summary>Whether the user may resize the column.</summary>
        Public Property AllowSizing() As Boolean
            Get
                Return mAllowSizing
            End Get
            Set(ByVal value As Boolean)
                mAllowSizing = value
                Apply()
            End Set
        End Property

        Friend Sub Apply()
            mGrid.ApplyColumn(mIndex)
        End Sub

        Friend Sub ApplyTo(ByVal col As DataGridViewColumn)
            col.Visible = mVisible
            If mWidth >= 0 Then col.Width = Math.Max(mWidth, col.MinimumWidth)
            col.Resizable = If(mAllowSizing, DataGridViewTriState.True, DataGridViewTriState.False)
            Style.CopyTo(col.DefaultCellStyle)
            HeadingStyle.CopyTo(col.HeaderCell.Style)
        End Sub

    End Class

    Public Class C1DisplayColumnCollection

        Private ReadOnly mGrid As C1TrueDBGrid
        Private ReadOnly mList As New List(Of C1DisplayColumn)

        Friend Sub New(ByVal grid As C1TrueDBGrid)
            mGrid = grid
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As C1DisplayColumn
            Get
                While mList.Count <= index
                    mList.Add(New C1DisplayColumn(mGrid, mList.Count))
                End While
                Return mList(index)
            End Get
        End Property

    End Class

End Namespace
