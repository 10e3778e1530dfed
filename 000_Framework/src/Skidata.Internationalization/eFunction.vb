Namespace Skidata.Internationalization

    ''' <summary>Message groups of a program's message file by function (the import's settings window is group 3).</summary>
    Public Enum eFunction
        EMSFunctionImport = 3
    End Enum

End Namespace
