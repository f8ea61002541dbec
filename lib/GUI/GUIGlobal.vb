''' <summary>
''' Holder of the one GGUI of the process: every program and library reaches the same GU.
''' </summary>
Public Class GUIGlobal
    Private Shared ReadOnly mGU As New GGUI

    ''' <summary>The keys under which list windows keep their current row.</summary>
    Public Enum ECur
        ECurStockControlBookList = 90
    End Enum

    Public Shared ReadOnly Property GU() As GGUI
        Get
            Return mGU
        End Get
    End Property
End Class
