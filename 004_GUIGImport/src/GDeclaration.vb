' Numeric codes that identify the main, connect and configuration forms.
Option Strict Off
Option Explicit On

Module GDeclaration
    Enum EUIExportDomain
        EUIEDfrmMain = 1
        EUIEDfrmConnect = 2
        EUIEDfrmConfig = 3
    End Enum
End Module
