''' <summary>
''' An order item to cancel, in part (Quantity) or whole.
''' </summary>
Public Class ItemIdentifier
    Public OrderItemID As String
    Public ReservationNumber As String
    Public Quantity As ULong
End Class

''' <summary>
''' A ticket order item to cancel; every ticket item it holds must be listed.
''' </summary>
Public Class TicketItemIdentifier
    Public TicketOrderItemID As String
    Public TicketItems() As TicketIdentifier
End Class

Public Class TicketIdentifier
    Public TicketItemID As String
    Public ReservationNumber As String
End Class

Public Class CancelationError
    Public ItemId As String
    Public ReservationNumber As String
    Public ErrorCode As Integer
    Public ErrorMessage As String

    Public Sub New()
    End Sub

    Public Sub New(ByVal itemId As String, ByVal reservationNumber As String, ByVal errorInformation As ErrorInformation)
        Me.New(itemId, reservationNumber, errorInformation.ErrorCode, errorInformation.ErrorMessage)
    End Sub

    Public Sub New(ByVal itemId As String, ByVal reservationNumber As String, ByVal errorCode As Integer, ByVal errorMessage As String)
        Me.ItemId = itemId
        Me.ReservationNumber = reservationNumber
        Me.ErrorCode = errorCode
        Me.ErrorMessage = errorMessage
    End Sub
End Class
