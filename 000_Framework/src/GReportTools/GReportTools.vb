Namespace GReportTools

    ''' <summary>The report tools' names of the header formulas every report starts with.</summary>
    Public Module GReportToolsModule

        Public Enum eReportHead
            FRHNow = 0
            FRHEditComp = 1
            FRHCompany = 2
            FRHBeginDate = 3
            FRHEndDate = 4
        End Enum

    End Module

End Namespace
