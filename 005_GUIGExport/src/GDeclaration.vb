' Numbers the export program's screens: main, connect and configuration.
Option Strict Off
Option Explicit On

Module GDeclaration

    Public Enum EUIExportDomain

        EUIEDfrmMain = 1
        EUIEDfrmConnect = 2
        EUIEDfrmConfig = 3

    End Enum

End Module
