''' <summary>The programs of the suite.</summary>
Public Enum ApplicationEnum
    Geski = 0
    EApplicationAccount = 1
    GExport = 2
End Enum
