Namespace GAutomat

    ''' <summary>A catalog of the sale channel: its id, its name, whether it is enabled for sale at the point of sale.</summary>
    Public Class Catalog

        Public ReadOnly Id As String
        Public ReadOnly Name As String
        Public SaleEnabled As Boolean

        Public Sub New(ByVal id As String, ByVal name As String, ByVal saleEnabled As Boolean)
            Me.Id = id
            Me.Name = name
            Me.SaleEnabled = saleEnabled
        End Sub

        ''' <summary>As a list shows it.</summary>
        Public Overrides Function ToString() As String
            Return Id & " - " & Name
        End Function

    End Class

End Namespace
