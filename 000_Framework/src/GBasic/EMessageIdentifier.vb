Namespace GBasic

    ''' <summary>Sections of the report message file: waiting texts, simple texts, the stock reports.</summary>
    Public Enum EMessageIdentifier
        EMIWaitMsg = 0
        EMISimpleMsg = 1
        EMIReports = 27
    End Enum

End Namespace
