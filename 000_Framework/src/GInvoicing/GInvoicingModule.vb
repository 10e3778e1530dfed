Namespace GInvoicing

    ''' <summary>GInvoicing's shared helpers, reached unqualified under Imports GInvoicing.</summary>
    Public Module GInvoicingModule

        ''' <summary>GI, reached as GInvoicing.GI or bare under Imports GInvoicing.</summary>
        Public ReadOnly Property GI() As GIGlobal
            Get
                Return GIGlobal.GI
            End Get
        End Property

    End Module

End Namespace
