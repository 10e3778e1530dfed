Namespace GBasicCS

    ''' <summary>
    ''' How detailed a trace line is, from errors (1) to everything (5); a trace source writes the
    ''' lines up to its level (GTrace). The parts name each level under several spellings.
    ''' </summary>
    Public Enum TraceLevel
        Off = 0
        [Error] = 1
        Error_ = 1
        Err = 1
        eError = 1
        tlError = 1
        DError = 1
        TraceError = 1
        L1System = 1
        Warning = 2
        Warn = 2
        High = 2
        Info = 3
        Information = 3
        LInfo = 3
        NL_LEVEL_INFO = 3
        DInfo = 3
        Verbose = 4
        Verb = 4
        eTechnical = 4
        Everything = 5
        TraceSensitiveData = 5
    End Enum

End Namespace
