''' <summary>
''' Holder of the one GGUIGeski of the process (GUG); the callers reach it under this name, as
''' GUIGeskiGlobal.GUG and as GUIIxnorel.GUIGlobal.GUG.
''' </summary>
Public Class GUIGlobal
    Private Shared ReadOnly mGUG As New GGUIGeski

    Public Shared ReadOnly Property GUG() As GGUIGeski
        Get
            Return mGUG
        End Get
    End Property
End Class

Public Module GUIGeskiGlobal
    Public ReadOnly Property GUG() As GGUIGeski
        Get
            Return GUIGlobal.GUG
        End Get
    End Property
End Module

Namespace Global.GUIIxnorel
    Public Class GUIGlobal
        Inherits GUIGeski.GUIGlobal
    End Class
End Namespace
