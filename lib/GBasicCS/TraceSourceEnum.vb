''' <summary>
''' The program or library that writes a trace; it names the trace file.
''' </summary>
Public Enum TraceSourceEnum
    GAutomat = 1
    GDTAImport = 2
    GMDB = 3
End Enum
