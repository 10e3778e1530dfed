Imports GBasic
Imports GdtaSale

''' <summary>001 started as its host starts it, once per run, on the sample installation.</summary>
Friend Module DtaSale

    Public Sub Start()
        Installation.Use()
        Assert.True(GGDtaSale.Init(), GB.Error.ToString())
    End Sub

End Module
