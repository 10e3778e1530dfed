Namespace GData

    ''' <summary>GData's tables; EWhere numbers the message groups of the programs' forms.</summary>
    Public Class GTable

        Public Enum EWhere
            ''' <summary>The settings dialog of the export program (GUIGExport frmConfig).</summary>
            LMGExport = 3
        End Enum

    End Class

End Namespace
