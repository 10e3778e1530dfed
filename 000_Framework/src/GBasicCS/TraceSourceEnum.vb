Namespace GBasicCS

    ''' <summary>The trace sources: each writes its own file (GTrace.TraceFilename) up to its own level.</summary>
    Public Enum TraceSourceEnum
        Tool
        Dta
        DataTransfert
        printengine
        FiscalDevice
    End Enum

End Namespace
