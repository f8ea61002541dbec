''' <summary>
''' Level of a trace line. The callers spell the same level under several names; each name is
''' kept, and names of one level share its value.
''' </summary>
Public Enum TraceLevel
    Fatal = 1
    FAT = 1

    [Error] = 2
    ERR = 2
    ERROR_LEVEL = 2
    TraceError = 2

    Warning = 3
    WAR = 3
    Warn = 3
    C_Warning = 3

    Info = 4
    INF = 4
    Information = 4
    ImportantMessage = 4
    MESSAGE = 4
    Level1 = 4
    CONFIG = 4
    trcl_Activity = 4
    TR_OTHER_ACTION = 4

    Verbose = 5
    Detail = 5
    Debug = 5
    Level3 = 5
    Level4 = 5
    TraceLevel4 = 5
End Enum
