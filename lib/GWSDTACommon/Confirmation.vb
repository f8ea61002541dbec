''' <summary>
''' The answer to one booked order: one confirmation per item and sub item.
''' </summary>
Public Class OrderConfirmation
    Public OrderID As String
    Public TransactionContactID As String
    ''' <summary>
    ''' Each element is one of the two subclasses named on AbstractOrderItemConfirmation. The XML
    ''' tells which one it is.
    ''' </summary>
    Public OrderItemConfirmations() As AbstractOrderItemConfirmation
End Class

''' <summary>
''' The XmlInclude list lets the serializer handle both subclasses. Because the class is
''' MustInherit, an element of the array is never the base class itself.
''' </summary>
<XmlInclude(GetType(OrderItemConfirmation)), XmlInclude(GetType(TicketOrderItemConfirmation))> _
Public MustInherit Class AbstractOrderItemConfirmation
    Public ContactID As String
End Class

Public Class OrderItemConfirmation
    Inherits AbstractOrderItemConfirmation

    Public OrderItemID As String
    Public ReservationNumber As String
    Public OrderError As OrderError
End Class

Public Class TicketOrderItemConfirmation
    Inherits AbstractOrderItemConfirmation

    Public TicketOrderItemID As String
    ''' <summary>
    ''' One confirmation for each ticket item of the ticket order item, each with its own outcome.
    ''' </summary>
    Public TicketItemConfirmations() As TicketItemConfirmation
End Class

Public Class TicketItemConfirmation
    Public ContactID As String
    Public TicketItemID As String
    Public ReservationNumber As String
    Public OrderError As OrderError
End Class

''' <summary>
''' The outcome of one item: SuccessfulFlag, and an ErrorCode of 0 when it went through.
''' </summary>
Public Class OrderError
    Public SuccessfulFlag As Boolean
    Public ErrorCode As Integer
    Public ErrorMessage As String

    ''' <summary>
    ''' XmlSerializer needs a public parameterless constructor to read this class back.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Only the flag is set: ErrorCode stays 0 and ErrorMessage stays Nothing.
    ''' </summary>
    Public Sub New(ByVal successfulFlag As Boolean)
        Me.SuccessfulFlag = successfulFlag
    End Sub

    ''' <summary>
    ''' Code and message are copied from errorInformation. If errorInformation is Nothing, reading
    ''' them throws.
    ''' </summary>
    Public Sub New(ByVal successfulFlag As Boolean, ByVal errorInformation As ErrorInformation)
        Me.New(successfulFlag, errorInformation.ErrorCode, errorInformation.ErrorMessage)
    End Sub

    Public Sub New(ByVal successfulFlag As Boolean, ByVal errorCode As Integer, ByVal errorMessage As String)
        Me.SuccessfulFlag = successfulFlag
        Me.ErrorCode = errorCode
        Me.ErrorMessage = errorMessage
    End Sub
End Class

Public Class ErrorInformation
    Public ErrorCode As Integer
    Public ErrorMessage As String

    ''' <summary>
    ''' XmlSerializer needs this parameterless constructor as well.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal errorCode As Integer, ByVal errorMessage As String)
        Me.ErrorCode = errorCode
        Me.ErrorMessage = errorMessage
    End Sub
End Class
