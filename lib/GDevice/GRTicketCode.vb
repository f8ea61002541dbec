''' <summary>
''' One ticket a request prints or encodes: its code (code and usage), price and validity, and
''' the permission the access control gave it when it was encoded.
''' </summary>
Public Class GRTicketCode
    Public Property TicketCode As String = ""
    Public Property Price As Double
    Public Property StartValidity As Date
    Public Property EndValidity As Date
    Public Property NumberOfUnit As Integer
    ''' <summary>
    ''' The order's ticket item it stands for (DTA sale); kept in memory only.
    ''' </summary>
    Public Property TicketItem As Object
    Public Property PermissionUPID As String = ""
    Public Property PermissionSerialNumber As String = ""
End Class

''' <summary>
''' The tickets of a request, counted from 1 (the main ticket first).
''' </summary>
Public Class GCollectionRTicketCode
    Inherits GBasic.GGenericCollection(Of GRTicketCode)

    ''' <summary>
    ''' The 1-based position of the ticket; 0 when it is not in the collection.
    ''' </summary>
    Public Shadows Function IndexOf(ByVal Ticket As GRTicketCode) As Integer
        For i As Integer = 1 To Count
            If Item(i) Is Ticket Then Return i
        Next
        Return 0
    End Function
End Class
