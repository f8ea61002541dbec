''' <summary>A more-info of a sale operation (serial number, photo, card, reservation ...).</summary>
Public Class GSSaleMoreInfo
    Friend Shared ReadOnly Fields As String() = {"Code", "NumOrder", "Quantity", "Info", "Store"}

    Public Property Code As New GBString
    Public Property NumOrder As Integer
    Public Property Quantity As Integer
    Public Property Info As New GBString
    ''' <summary>Kept in accounting when the shift is loaded.</summary>
    Public Property Store As New GBBoolean(True)
End Class
