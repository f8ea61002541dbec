''' <summary>
''' The card-system library; its settings are read when a system is looked up, so connecting
''' holds nothing open.
''' </summary>
Public Class GGGCardSystem
    Public Function ConnectDB() As Boolean
        Return True
    End Function

    Public Sub DisconnectDB()
    End Sub
End Class

''' <summary>
''' Entry point of the card-system library: its one shared GGGCardSystem.
''' </summary>
Public Class GCSGlobal
    Private Shared ReadOnly mGGCS As New GGGCardSystem

    Public ReadOnly Property GGCS As GGGCardSystem
        Get
            Return mGGCS
        End Get
    End Property
End Class
