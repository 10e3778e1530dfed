Namespace GSale

    ''' <summary>GSale's shared helpers, reached unqualified under Imports GSale.</summary>
    Public Module GGSale

        ''' <summary>GSL, reached as GSale.GSL or bare under Imports GSale.</summary>
        Public ReadOnly Property GSL() As GSLGlobal
            Get
                Return GSLGlobal.GSL
            End Get
        End Property

    End Module

End Namespace
