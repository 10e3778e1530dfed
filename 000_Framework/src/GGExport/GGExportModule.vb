Namespace GGExport

    ''' <summary>The export engine reached bare (GGEXP) where the namespace is imported.</summary>
    Public Module GGExportModule

        Private ReadOnly mGGEXP As New GGExportEngine

        Public ReadOnly Property GGEXP() As GGExportEngine
            Get
                Return mGGEXP
            End Get
        End Property

    End Module

End Namespace
