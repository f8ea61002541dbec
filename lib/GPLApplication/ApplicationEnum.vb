''' <summary>The programs of the suite; the synonyms share one value.</summary>
Public Enum ApplicationEnum
    Geski = 0
    EApplicationAccount = 1
    GPLAccount = 1
    GExport = 2
End Enum

''' <summary>The status bar's states (GUI.GStatusBar.State).</summary>
Public Enum EGPLStatusBar
    EGPEProgressEnd = 1
End Enum
