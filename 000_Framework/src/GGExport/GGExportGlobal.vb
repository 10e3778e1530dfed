Namespace GGExport

    ''' <summary>The export engine's global: every instance gives the one shared engine.</summary>
    Public Class GGExportGlobal

        Public ReadOnly Property GGEXP() As GGExportEngine
            Get
                Return GGExportModule.GGEXP
            End Get
        End Property

    End Class

End Namespace
