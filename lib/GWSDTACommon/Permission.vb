''' <summary>
''' A right to enter, as the access control holds it.
''' </summary>
Public Class Permission
    Public PermissionSerialNumber As String
    Public ProductId As String
    Public ValidFrom As Date
    Public ValidTo As Date
    Public Status As PermissionStatusEnum
End Class

Public Class BlockPermissionCallItem
    Public PermissionSerialNumber As String
End Class

Public Class PermissionError
    Public PermissionSerialNumber As String
    Public ErrorMessage As String
End Class

Public Class BlockIdentificationCallItem
    Public Identification As Identification
End Class

Public Class IdentificationError
    Public Identification As Identification
    Public ErrorMessage As String
End Class

Public Class ConsumptionIdentifier
    Public TicketItemId As String
    Public ReservationId As String
End Class

Public Class ConsumptionItem
    Public TicketItemId As String
    Public ReservationId As String
    Public Permission As PermissionStatusEnum

    Public Sub New()
    End Sub

    Public Sub New(ByVal ticketItemId As String, ByVal reservationId As String, ByVal permission As PermissionStatusEnum)
        Me.TicketItemId = ticketItemId
        Me.ReservationId = reservationId
        Me.Permission = permission
    End Sub
End Class

''' <summary>
''' A gate or point of sale of the access control, and whether it is reachable.
''' </summary>
Public Class AccessLocationItem
    Public AccessLocationId As String
    Public Name As String
    Public SystemOnlineFlag As Boolean
End Class
