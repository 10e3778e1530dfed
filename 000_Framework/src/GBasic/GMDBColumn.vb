Namespace GBasic

    ''' <summary>One column of a GMDBResultSet in its current row (rs.rdoColumns("X") or rs("X")).</summary>
    Public Class GMDBColumn

        Private ReadOnly mResult As GMDBResultSet
        Private ReadOnly mIndex As Integer

        Friend Sub New(ByVal result As GMDBResultSet, ByVal index As Integer)
            mResult = result
            mIndex = index
        End Sub

        ''' <summary>The value in the current row; a database null is DBNull.</summary>
        Public ReadOnly Property Value() As Object
            Get
                Return mResult.CurrentRow(mIndex)
            End Get
        End Property

    End Class

End Namespace
