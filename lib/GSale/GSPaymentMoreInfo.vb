''' <summary>A more-info of a payment operation (receipt lines, card issuer).</summary>
Public Class GSPaymentMoreInfo
    Friend Shared ReadOnly Fields As String() = {"Code", "Info"}

    Public Property Code As New GBString
    Public Property Info As New GBString
End Class
