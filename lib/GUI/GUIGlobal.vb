''' <summary>
''' Holder of the one GGUI of the process: every program and library reaches the same GU.
''' </summary>
Public Class GUIGlobal
    Private Shared ReadOnly mGU As New GGUI

    Public Shared ReadOnly Property GU() As GGUI
        Get
            Return mGU
        End Get
    End Property
End Class
