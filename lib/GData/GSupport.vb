''' <summary>
''' A support (medium) tickets are issued on: paper, keycard, barcode, ...; its deposit ticket
''' (Ticket_*), its kind (MediaKind) and the paper (stock) it is printed on.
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
    Public Paper_Code As New GBString
    Public Paper_CompanyCode As New GBString

    Public Sub New()
        MyBase.New("Support", "CompanyCode,Code")
    End Sub

    Public Shared Function FindByExternalRef(ByVal Ref As GBString) As GGenericCollection(Of GSupport)
        Return ByExternalRef(Of GSupport)(Ref)
    End Function

    ''' <summary>The kind of medium the support is: its support type's kind (Nothing when it has no type).</summary>
    Public ReadOnly Property MediaKind() As GDevice.MediaKind
        Get
            Dim SupportType As New GSupportType
            If SupportType_Code.Value = "" OrElse Not SupportType.LoadKey(SupportType_CompanyCode.Value, SupportType_Code.Value) Then Return Nothing
            Return SupportType.Kind
        End Get
    End Property

    ''' <summary>The company's supports as items: code, company (suffix), label.</summary>
    Public Shared Function MakeItemList(ByVal Company As GCompany, ByVal All As Boolean) As GItemList
        Return ItemList(Of GSupport)(False, "Label", "CompanyCode=?", Company.Code.Value)
    End Function
End Class
