''' <summary>
''' Entry point of the access-control library: its one shared GGSDControl.
''' </summary>
Public Class GSDGlobal
    Private Shared mGGSDC As GGSDControl

    Public ReadOnly Property GGSDC As GGSDControl
        Get
            If mGGSDC Is Nothing Then mGGSDC = New GGSDControl
            Return mGGSDC
        End Get
    End Property
End Class
