''' <summary>
''' Entry point of the device library: its one shared GGDevice.
''' </summary>
Public Class GDevGlobal
    Private Shared ReadOnly mGDev As New GGDevice

    Public ReadOnly Property GDev As GGDevice
        Get
            Return mGDev
        End Get
    End Property
End Class
