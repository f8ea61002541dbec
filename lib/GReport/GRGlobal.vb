''' <summary>
''' Holder of the one GGReport of the process: every caller reaches the same GR.
''' </summary>
Public Class GRGlobal
    Private Shared ReadOnly mGR As New GGReport

    Public Shared ReadOnly Property GR() As GGReport
        Get
            Return mGR
        End Get
    End Property
End Class
