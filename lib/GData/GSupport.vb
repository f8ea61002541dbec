''' <summary>
''' A support (medium) tickets are issued on: paper, keycard, barcode, ...; its deposit ticket
''' (Ticket_*) and its kind (MediaKind).
''' </summary>
Public Class GSupport
    Inherits GDataObject

    Public Code As New GBString
    Public CompanyCode As New GBString
    Public Label As New GBString
    Public ExternalRef As New GBString
    Public Duplicate As New GBBoolean
    Public SupportType_Code As New GBString
    Public SupportType_CompanyCode As New GBString
    Public Ticket_Code As New GBString
    Public Ticket_CompanyCode As New GBString
    Public Ticket_MinUnit As New GBLong
    Public MediaKind As New GBLong

    Public Sub New()
        MyBase.New("Support", "CompanyCode,Code")
    End Sub

    Public Shared Function FindByExternalRef(ByVal Ref As GBString) As GGenericCollection(Of GSupport)
        Return ByExternalRef(Of GSupport)(Ref)
    End Function
End Class
