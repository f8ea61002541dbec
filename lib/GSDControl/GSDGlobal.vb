''' <summary>
''' Entry point of the access-control library: its one shared GGSDControl.
''' </summary>
Public Class GSDGlobal
    Private Shared ReadOnly mGGSDC As New GGSDControl

    Public ReadOnly Property GGSDC As GGSDControl
        Get
            Return mGGSDC
        End Get
    End Property
End Class
