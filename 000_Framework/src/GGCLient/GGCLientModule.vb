Namespace GGCLient

    ''' <summary>GGCLient's shared helpers, reached unqualified under Imports GGCLient.</summary>
    Public Module GGCLientModule

        ''' <summary>GGC, reached as GGCLient.GGC or bare under Imports GGCLient.</summary>
        Public ReadOnly Property GGC() As GGCGlobal
            Get
                Return GGCGlobal.GGC
            End Get
        End Property

    End Module

End Namespace
