''' <summary>
''' Enums shared by the libraries. Where the callers spell one member under several names, each
''' name is kept and the names of one member share its value. A module, so that a file that
''' imports GBasic names them without GDeclaration too (EErrorLevel.ELError).
''' </summary>
Public Module GDeclaration

    ''' <summary>
    ''' Kind of database behind a GMDB. Every database here is PostgreSQL reached through ODBC.
    ''' </summary>
    Public Enum EDBDriverType
        EDBPostgreSQL = 0
    End Enum

    Public Enum EErrorLevel
        ELNone = 0
        EEL_NoError = 0
        ENoError = 0

        ErrorInformation = 1
        Info = 1
        ERR_LOG = 1
        EErrInfo = 1
        ERRORLEVEL_LOWEST = 1
        LowError = 1
        ERROR_LEVEL_LOW = 1

        ELWarning = 2
        EL_Warning = 2
        ECLWarning = 2
        EErrorLevel_Warning = 2
        MediumError = 2
        ERROR_LEVEL_MEDIUM = 2

        ELError = 3
        EE_ERROR = 3
        [Error] = 3
        ERR_ERROR = 3
        PrivateError = 3
        ERPErrorR1 = 3

        ''' <summary>An error whose message was already traced where it arose.</summary>
        EEErrorNoTrace = 4

        EFatal = 5
        ECriticalLevel = 5
        EL_Severe = 5
        elFatalError = 5
    End Enum

    ''' <summary>Type of an exported value; the values are those of the export's own data types.</summary>
    Public Enum EDataType
        EDTAlpha = 0
        EDTNumeric = 1
        EDTDate = 2
        EDTSign = 3
        EDTBoolean = 5
    End Enum

    Public Enum ERoundDoubleMode
        rmUp = 0
        rmDown = 1
        rmTruncate = 2
    End Enum
End Module
