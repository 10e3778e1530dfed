Namespace GBasic

    ''' <summary>An item of a GCollection: a value and its key.</summary>
    Public Class GColItem

        Public Item As Object
        Public Key As String = ""

        Public Sub Init(ByVal value As Object, ByVal itemKey As String)
            Item = value
            Key = itemKey
        End Sub

    End Class

End Namespace
