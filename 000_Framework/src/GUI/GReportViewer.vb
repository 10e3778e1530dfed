Namespace GUI

    ''' <summary>The report viewer's names for where a report goes and how it is shown.</summary>
    Public Class GReportViewer

        ''' <summary>Where GReportDoc.Action sends the report: a window (0, under every name the parts use) or a file.</summary>
        Public Enum DestinationEnum
            eWindow = 0
            ToWindow = 0
            crptToWindow = 0
            DestinationToPreview = 0
            eFile = 2
        End Enum

        Public Enum PrintOption
            eViewer = 1
        End Enum

    End Class

End Namespace
