Namespace GBasic

    ''' <summary>
    ''' The enums of GBasic. The parts name one value under several spellings; each spelling stands
    ''' at the value it means.
    ''' </summary>
    Public Module GDeclaration

        ''' <summary>Kind of database behind a connection: 0 none, 1 Access, 2 SQL Server.</summary>
        Public Enum EDBDriverType
            Access = 1
            EAccess = 1
            EDBAccess = 1
            EDBDriverACCESS = 1
            EDBTAccess = 1
            DBTypeAccess = 1
            eDBDriverType_MSAccess = 1
            EMDB = 1
            EDTAccessADO = 1
            ESQLServer = 2
            EDBSQLServer = 2
            DBTypeSQLServer = 2
            eDBDriverType_SQLServer = 2
            EDTSQLClientADO = 2
        End Enum

        ''' <summary>How serious an error is: information, alert, error, or one that stops the work.</summary>
        Public Enum EErrorLevel
            EErrorInfo = 0
            ERR_INFO = 0
            Alert = 1
            EError = 2
            ELError = 2
            EEL_Error = 2
            ERROR_LEVEL_ERROR = 2
            GErr_ERROR = 2
            eErrorLevelError = 2
            ERROR_INPUT_VALIDATION = 2
            ERROR_TECHNICAL = 2
            CommunicationError = 2
            ECritical = 3
            ERRORLEVELSTOP = 3
            EEL_ErrorCanStop = 3
        End Enum

        ''' <summary>Compression level of a zip file (0 to 9).</summary>
        Public Enum EZipFactor
            EZFNormal = 5
            EZipNormal = 5
            eFactor5 = 5
        End Enum

        ''' <summary>Who a database is for: the user's (client) job; the spellings stand at one value.</summary>
        Public Enum EDBJob
            EDBJUser = 0
            E_JOB_CLIENT = 0
        End Enum

        ''' <summary>Whether the database dialog creates the database or only asks its parameters.</summary>
        Public Enum EDBCreateMode
            EDBCCreate = 0
            EDBCAskParam = 1
        End Enum

        Public Enum HKEY_REGISTRY
            HKEY_LOCAL_MACHINE = &H80000002
        End Enum

    End Module

End Namespace
