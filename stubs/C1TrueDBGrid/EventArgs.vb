' Stand-in for ComponentOne True DBGrid for .NET (C1.Win.C1TrueDBGrid): the arguments of the grid's
' FetchCellStyle, FetchRowStyle and RowColChange events, with the members the forms read.
Namespace C1.Win.C1TrueDBGrid

    ''' <summary>A cell about to be drawn: the handler may change its colours in CellStyle.</summary>
    Public Class FetchCellStyleEventArgs
        Inherits System.EventArgs

        ''' <summary>Row of the cell (the bound array's row).</summary>
        Public ReadOnly Row As Integer
        ''' <summary>Column of the cell.</summary>
        Public ReadOnly Col As Integer
        Public ReadOnly CellStyle As Style

        Friend Sub New(ByVal row As Integer, ByVal col As Integer, ByVal cellStyle As Style)
            Me.Row = row
            Me.Col = col
            Me.CellStyle = cellStyle
        End Sub
    End Class

    ''' <summary>A row about to be drawn: the handler may change the colours of all its cells.</summary>
    Public Class FetchRowStyleEventArgs
        Inherits System.EventArgs

        Public ReadOnly Row As Integer
        Public ReadOnly CellStyle As Style

        Friend Sub New(ByVal row As Integer, ByVal cellStyle As Style)
            Me.Row = row
            Me.CellStyle = cellStyle
        End Sub
    End Class

    ''' <summary>The current cell moved to another row or column.</summary>
    Public Class RowColChangeEventArgs
        Inherits System.EventArgs
    End Class

End Namespace
