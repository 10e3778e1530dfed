' Stand-in for ComponentOne True DBGrid for .NET (C1.Win.C1TrueDBGrid): the grid's split (a view
' of its columns). This grid has a single split, Splits(0).
Namespace C1.Win.C1TrueDBGrid

    Public Class Split

        ''' <summary>When True, the grid raises FetchRowStyle for each row it draws.</summary>
        Public FetchRowStyles As Boolean
        Public ReadOnly DisplayColumns As C1DisplayColumnCollection

        Friend Sub New(ByVal grid As C1TrueDBGrid)
            DisplayColumns = New C1DisplayColumnCollection(grid)
        End Sub

    End Class

    Public Class SplitCollection

        Private ReadOnly mSplit As Split

        Friend Sub New(ByVal grid As C1TrueDBGrid)
            mSplit = New Split(grid)
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As Split
            Get
                If index <> 0 Then Throw New System.ArgumentOutOfRangeException("index")
                Return mSplit
            End Get
        End Property

    End Class

End Namespace
