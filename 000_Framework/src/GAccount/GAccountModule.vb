Namespace GAccount

    ''' <summary>GAccount's shared helpers, reached unqualified under Imports GAccount.</summary>
    Public Module GAccountModule

        ''' <summary>GA, reached as GAccount.GA or bare under Imports GAccount.</summary>
        Public ReadOnly Property GA() As GAGlobal
            Get
                Return GAGlobal.GA
            End Get
        End Property

    End Module

End Namespace
