''' <summary>
''' The partner's credentials, sent as the SOAP header of every call.
''' </summary>
Public Class AuthenticationHeader
    Inherits System.Web.Services.Protocols.SoapHeader

    Public ClientId As String
    Public ContractorId As String
    Public UserName As String
    Public Password As String
End Class
