''' <summary>
''' States of a program's status bar (GUI.GStatusBar shows them).
''' </summary>
Public Class GStatusBar
    Public Enum EGState
        ''' <summary>The work under way is over: the bar goes back to its rest state.</summary>
        gsl_END = 0
    End Enum
End Class
