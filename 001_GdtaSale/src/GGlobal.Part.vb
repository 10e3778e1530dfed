''' <summary>
''' The shared instances under the short names some of the part's files use: each is the object its
''' *_definst field reaches, so every way gives the one shift, client and data store.
''' </summary>
Partial Module GGlobal

    Friend ReadOnly Property GD() As GData.GDGlobal
        Get
            Return GData.GDGlobal.GD
        End Get
    End Property

    Friend ReadOnly Property GGC() As GGCLient.GGCGlobal
        Get
            Return GGCLient.GGCGlobal.GGC
        End Get
    End Property

    Friend ReadOnly Property GSL() As GSale.GSLGlobal
        Get
            Return GSale.GSLGlobal.GSL
        End Get
    End Property

    ''' <summary>The message domain of the part's messages (EGDTASLDomain.EGSLGSaleGenerator).</summary>
    Friend Enum EMsg
        DTAError = EGDTASLDomain.EGSLGSaleGenerator
    End Enum

End Module
