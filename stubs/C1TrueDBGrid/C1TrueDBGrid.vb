' Stand-in for ComponentOne True DBGrid for .NET (C1.Win.C1TrueDBGrid.C1TrueDBGrid), over the
' DataGridView: it shows the rows of its DataSource (a GUI.GXArray binds it), keeps per column a
' caption and display settings (Columns, Splits(0).DisplayColumns), raises FetchCellStyle /
' FetchRowStyle as cells are formatted and RowColChange when the current cell moves.
' PropBag, the design layout, is in a plain format of our own (the forms' .resx hold it), one line
' a column: "<index>;<caption>[;<flags>]", flags any of H (the display column is hidden) and F
' (FetchStyle: FetchCellStyle is raised for its cells), e.g. "0;Path;H F"; other lines are ignored.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms

Namespace C1.Win.C1TrueDBGrid

    Public Class C1TrueDBGrid
        Inherits DataGridView

        Private ReadOnly mColumns As C1DataColumnCollection
        Private ReadOnly mSplits As SplitCollection
        Private mAllowColSelect As Boolean = True
        Private mAllowRowSelect As Boolean = True
        Private mAllowSort As Boolean = True
        Private mAllowRowSizing As RowSizingEnum
        Private mExtendRightColumn As Boolean
        Private mExtending As Boolean
        Private mExtended As DataGridViewColumn
        Private mExtendedWidth As Integer
        Private mMarqueeStyle As MarqueeEnum = MarqueeEnum.HighlightRow
        Private mMultiSelect As MultiSelectEnum = MultiSelectEnum.Simple

        ''' <summary>Kept only: this grid has no filter bar.</summary>
        Public AllowFilter As Boolean
        ''' <summary>Kept only: this grid has no grouping area.</summary>
        Public GroupByCaption As String = ""
        Public ReadOnly Images As New List(Of Image)
        Public ReadOnly PreviewInfo As New PreviewInfo
        Public ReadOnly PrintInfo As New PrintInfo
        Private mPropBag As String = ""

        Public Event FetchCellStyle(ByVal sender As Object, ByVal e As FetchCellStyleEventArgs)
        Public Event FetchRowStyle(ByVal sender As Object, ByVal e As FetchRowStyleEventArgs)
        Public Event RowColChange(ByVal sender As Object, ByVal e As RowColChangeEventArgs)

        Public Sub New()
            mColumns = New C1DataColumnCollection(Me)
            mSplits = New SplitCollection(Me)
            AllowUserToAddRows = False
            AllowUserToDeleteRows = False
            AllowUserToResizeRows = False
            UpdateSelectionMode()
        End Sub

        Public Shadows ReadOnly Property Columns() As C1DataColumnCollection
            Get
                Return mColumns
            End Get
        End Property

        ''' <summary>The rows to show (a GXArray's table). The current cell is dropped first: Mono's grid fails to carry it over to new columns.</summary>
        Public Shadows Property DataSource() As Object
            Get
                Return MyBase.DataSource
            End Get
            Set(ByVal value As Object)
                CurrentCell = Nothing
                MyBase.DataSource = value
            End Set
        End Property

        ''' <summary>The design layout (format at the top of this file): each column's caption, visibility and FetchStyle.</summary>
        Public Property PropBag() As String
            Get
                Return mPropBag
            End Get
            Set(ByVal value As String)
                mPropBag = If(value, "")
                For Each line As String In mPropBag.Split(New Char() {ChrW(10), ChrW(13)}, StringSplitOptions.RemoveEmptyEntries)
                    Dim parts() As String = line.Split(";"c)
                    Dim index As Integer
                    If parts.Length < 2 OrElse Not Integer.TryParse(parts(0).Trim(), index) OrElse index < 0 Then Continue For
                    Dim flags As String = If(parts.Length > 2, parts(2).ToUpperInvariant(), "")
                    mColumns(index).Caption = parts(1)
                    mSplits(0).DisplayColumns(index).FetchStyle = flags.Contains("F")
                    mSplits(0).DisplayColumns(index).Visible = Not flags.Contains("H")
                Next
            End Set
        End Property

        Public ReadOnly Property Splits() As SplitCollection
            Get
                Return mSplits
            End Get
        End Property

        Public Property AllowColMove() As Boolean
            Get
                Return AllowUserToOrderColumns
            End Get
            Set(ByVal value As Boolean)
                AllowUserToOrderColumns = value
            End Set
        End Property

        ''' <summary>Whether a click on a column heading selects the column.</summary>
        Public Property AllowColSelect() As Boolean
            Get
                Return mAllowColSelect
            End Get
            Set(ByVal value As Boolean)
                mAllowColSelect = value
                UpdateSelectionMode()
            End Set
        End Property

        ''' <summary>Whether a click on a record selector selects the row.</summary>
        Public Property AllowRowSelect() As Boolean
            Get
                Return mAllowRowSelect
            End Get
            Set(ByVal value As Boolean)
                mAllowRowSelect = value
                UpdateSelectionMode()
            End Set
        End Property

        Public Property AllowRowSizing() As RowSizingEnum
            Get
                Return mAllowRowSizing
            End Get
            Set(ByVal value As RowSizingEnum)
                mAllowRowSizing = value
                AllowUserToResizeRows = (value <> RowSizingEnum.None)
            End Set
        End Property

        ''' <summary>Whether a click on a column heading sorts the rows.</summary>
        Public Property AllowSort() As Boolean
            Get
                Return mAllowSort
            End Get
            Set(ByVal value As Boolean)
                mAllowSort = value
                ApplyColumns()
            End Set
        End Property

        Public Property AllowUpdate() As Boolean
            Get
                Return Not [ReadOnly]
            End Get
            Set(ByVal value As Boolean)
                [ReadOnly] = Not value
            End Set
        End Property

        ''' <summary>When True, the last visible column fills the grid's remaining width.</summary>
        Public Property ExtendRightColumn() As Boolean
            Get
                Return mExtendRightColumn
            End Get
            Set(ByVal value As Boolean)
                mExtendRightColumn = value
                ApplyColumns()
            End Set
        End Property

        ''' <summary>HighlightRow: the current row is shown selected; NoMarquee: nothing is.</summary>
        Public Property MarqueeStyle() As MarqueeEnum
            Get
                Return mMarqueeStyle
            End Get
            Set(ByVal value As MarqueeEnum)
                mMarqueeStyle = value
                UpdateSelectionMode()
                Invalidate()
            End Set
        End Property

        Public Shadows Property MultiSelect() As MultiSelectEnum
            Get
                Return mMultiSelect
            End Get
            Set(ByVal value As MultiSelectEnum)
                mMultiSelect = value
                MyBase.MultiSelect = (value = MultiSelectEnum.Simple)
            End Set
        End Property

        ''' <summary>Width of the record selectors (row headers).</summary>
        Public Property RecordSelectorWidth() As Integer
            Get
                Return RowHeadersWidth
            End Get
            Set(ByVal value As Integer)
                RowHeadersWidth = Math.Max(value, 4)
            End Set
        End Property

        ''' <summary>Row height, never below what the font's text needs (Mono draws no text in a lower row).</summary>
        Public Property RowHeight() As Integer
            Get
                Return RowTemplate.Height
            End Get
            Set(ByVal value As Integer)
                value = Math.Max(value, Font.Height + 5)
                RowTemplate.Height = value
                For Each r As DataGridViewRow In Rows
                    r.Height = value
                Next
            End Set
        End Property

        ''' <summary>How many rows the grid shows from the first displayed one, as many as fit.</summary>
        Public ReadOnly Property VisibleRows() As Integer
            Get
                Dim h As Integer = ClientSize.Height - If(ColumnHeadersVisible, ColumnHeadersHeight, 0)
                Dim fit As Integer = Math.Max(0, h \ Math.Max(1, RowTemplate.Height))
                Return Math.Min(RowCount - Math.Max(0, FirstDisplayedScrollingRowIndex), fit)
            End Get
        End Property

        Public Sub MoveFirst()
            MoveTo(0)
        End Sub

        ''' <summary>Moves the current row by n rows (staying within the rows).</summary>
        Public Sub MoveRelative(ByVal n As Integer)
            MoveTo(Math.Max(0, CurrentCellAddress.Y) + n)
        End Sub

        Private Sub MoveTo(ByVal row As Integer)
            If RowCount = 0 Then Return
            row = Math.Max(0, Math.Min(RowCount - 1, row))
            Dim col As Integer = CurrentCellAddress.X
            If col < 0 OrElse Not MyBase.Columns(col).Visible Then
                col = -1
                For Each c As DataGridViewColumn In MyBase.Columns
                    If c.Visible Then col = c.Index : Exit For
                Next
                If col < 0 Then Return
            End If
            CurrentCell = Rows(row).Cells(col)
        End Sub

        Friend Function GridColumn(ByVal index As Integer) As DataGridViewColumn
            Return MyBase.Columns(index)
        End Function

        ''' <summary>A cell's value as text ("" for a missing cell or no value).</summary>
        Friend Function CellText(ByVal row As Integer, ByVal col As Integer) As String
            If row < 0 OrElse row >= RowCount OrElse col < 0 OrElse col >= ColumnCount Then Return ""
            Dim v As Object = Rows(row).Cells(col).Value
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return ""
            Return CStr(v)
        End Function

        Private Sub UpdateSelectionMode()
            If mMarqueeStyle = MarqueeEnum.HighlightRow Then
                SelectionMode = DataGridViewSelectionMode.FullRowSelect
            ElseIf mAllowRowSelect Then
                SelectionMode = DataGridViewSelectionMode.RowHeaderSelect
            ElseIf mAllowColSelect Then
                SelectionMode = DataGridViewSelectionMode.ColumnHeaderSelect
            Else
                SelectionMode = DataGridViewSelectionMode.CellSelect
            End If
        End Sub

        ''' <summary>Applies the caption and display settings kept for the column of that index, if it exists.</summary>
        Friend Sub ApplyColumn(ByVal index As Integer)
            If index >= ColumnCount Then Return
            Dim col As DataGridViewColumn = MyBase.Columns(index)
            Dim dc As C1DisplayColumn = mSplits(0).DisplayColumns(index)
            col.HeaderText = mColumns(index).Caption
            col.SortMode = If(mAllowSort, DataGridViewColumnSortMode.Automatic, DataGridViewColumnSortMode.NotSortable)
            dc.ApplyTo(col)
            ExtendLastColumn()
        End Sub

        ''' <summary>
        ''' With ExtendRightColumn, widens the last visible column to the grid's right edge; a column
        ''' that is no longer the last gets its own width back.
        ''' </summary>
        Private Sub ExtendLastColumn()
            If mExtending Then Return
            mExtending = True
            Dim last As DataGridViewColumn = Nothing
            For Each c As DataGridViewColumn In MyBase.Columns
                If c.Visible AndAlso mExtendRightColumn Then last = c
            Next
            If mExtended IsNot last Then
                If mExtended IsNot Nothing AndAlso mExtended.DataGridView Is Me Then mExtended.Width = mExtendedWidth
                mExtended = last
                If last IsNot Nothing Then mExtendedWidth = last.Width
            End If
            If last IsNot Nothing Then
                Dim w As Integer = ClientSize.Width - If(RowHeadersVisible, RowHeadersWidth, 0) - If(VerticalScrollBar.Visible, VerticalScrollBar.Width, 0) - 2
                For Each c As DataGridViewColumn In MyBase.Columns
                    If c.Visible AndAlso c IsNot last Then w -= c.Width
                Next
                last.Width = Math.Max(w, mExtendedWidth)
            End If
            mExtending = False
        End Sub

        Private Sub ApplyColumns()
            For i As Integer = 0 To ColumnCount - 1
                ApplyColumn(i)
            Next
        End Sub

        Protected Overrides Sub OnColumnAdded(ByVal e As DataGridViewColumnEventArgs)
            MyBase.OnColumnAdded(e)
            ApplyColumns()
        End Sub

        Protected Overrides Sub OnLayout(ByVal e As LayoutEventArgs)
            MyBase.OnLayout(e)
            ExtendLastColumn()
        End Sub

        Protected Overrides Sub OnColumnWidthChanged(ByVal e As DataGridViewColumnEventArgs)
            MyBase.OnColumnWidthChanged(e)
            If e.Column Is mExtended AndAlso Not mExtending Then mExtendedWidth = e.Column.Width
            ExtendLastColumn()
        End Sub

        Protected Overrides Sub OnCurrentCellChanged(ByVal e As EventArgs)
            MyBase.OnCurrentCellChanged(e)
            RaiseEvent RowColChange(Me, New RowColChangeEventArgs)
        End Sub

        ''' <summary>Shows each value as its text, and lets the handlers style the cell.</summary>
        Protected Overrides Sub OnCellFormatting(ByVal e As DataGridViewCellFormattingEventArgs)
            MyBase.OnCellFormatting(e)
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            e.Value = CellText(e.RowIndex, e.ColumnIndex)
            e.FormattingApplied = True
            If mSplits(0).FetchRowStyles Then
                Dim r As New FetchRowStyleEventArgs(e.RowIndex, New Style(e.CellStyle))
                RaiseEvent FetchRowStyle(Me, r)
                CopyColors(r.CellStyle, e.CellStyle)
            End If
            If mSplits(0).DisplayColumns(e.ColumnIndex).FetchStyle Then
                Dim c As New FetchCellStyleEventArgs(e.RowIndex, e.ColumnIndex, New Style(e.CellStyle))
                RaiseEvent FetchCellStyle(Me, c)
                CopyColors(c.CellStyle, e.CellStyle)
            End If
            If mMarqueeStyle = MarqueeEnum.NoMarquee Then
                e.CellStyle.SelectionBackColor = e.CellStyle.BackColor
                e.CellStyle.SelectionForeColor = e.CellStyle.ForeColor
            End If
        End Sub

        Private Shared Sub CopyColors(ByVal s As Style, ByVal cellStyle As DataGridViewCellStyle)
            cellStyle.ForeColor = s.ForeColor
            cellStyle.BackColor = s.BackColor
        End Sub

    End Class

End Namespace
