''' <summary>
''' A group of tickets of one kind (GroupType_Code, see GD.GetGroupTypeCode): accounting group,
''' ticket type, product family, price category, ... Its tickets are GroupTicket rows.
''' </summary>
Public Class GGroup
    Inherits GDataObject

    Public Code As New GBString
    Public CompanyCode As New GBString
    Public GroupType_Code As New GBString
    Public Label As New GBString
    Public ExternalRef As New GBString

    Public Sub New()
        MyBase.New("TGroup", "CompanyCode,GroupType_Code,Code")
    End Sub

    Public Shared Function FindByExternalRef(ByVal Ref As GBString) As GGenericCollection(Of GGroup)
        Return ByExternalRef(Of GGroup)(Ref)
    End Function

    ''' <summary>Items (code, label) of the company's groups of one kind.</summary>
    Public Shared Function MakeItemListWithoutCode(ByVal Company As GCompany, ByVal GroupType As GDeclaration.EGroupTypeCode, ByVal WithEmpty As Boolean) As GItemList
        Return ItemList(Of GGroup)(WithEmpty, "Label", "CompanyCode=? AND GroupType_Code=?", Company.Code.Value, GD.GetGroupTypeCode(GroupType).Value)
    End Function
End Class
