''' <summary>
''' A permission the access-control stand-in holds (see ACServer).
''' </summary>
Public Class ACPermission
    Public SerialNumber As String
    Public ReservationNumber As String
    Public ProductCode As String
    Public ValidFrom As Date
    Public ValidTo As Date
    Public Identification As String
    Public Status As ACStatus
End Class

Public Enum ACStatus
    Unknown
    Valid
    Blocked
    Cancelled
End Enum

''' <summary>
''' An access location of the access-control stand-in (see ACServer).
''' </summary>
Public Class ACLocation
    Public Id As String
    Public Name As String
    Public IsOnline As Boolean
End Class
