Namespace GData

    ''' <summary>GData's shared helpers, reached unqualified under Imports GData.</summary>
    Public Module GGData

        ''' <summary>GD, reached as GData.GD or bare under Imports GData.</summary>
        Public ReadOnly Property GD() As GDGlobal
            Get
                Return GDGlobal.GD
            End Get
        End Property

    End Module

End Namespace
