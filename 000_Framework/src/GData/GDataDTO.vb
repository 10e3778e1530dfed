Namespace GData.GDataDTO

    ''' <summary>GData's global services under the name GDataDTO.GDGlobal.GD: the one GD.</summary>
    Public Class GDGlobal

        Public Shared ReadOnly Property GD() As GData.GDGlobal
            Get
                Return GData.GDGlobal.GD
            End Get
        End Property

    End Class

End Namespace
