''' <summary>
''' A value of an info list.
''' </summary>
Public Class GInfoListItem
    Inherits GDataObject

    Public Code As New GBString
    Public CompanyCode As New GBString
    Public InfoList_Code As New GBString
    Public Label As New GBString
    Public ExternalRef As New GBString

    Public Sub New()
        MyBase.New("InfoListItem", "CompanyCode,InfoList_Code,Code")
    End Sub

    ''' <summary>Items (code, label) of one info list of the company.</summary>
    Public Shared Function MakeItemListWithoutCode(ByVal Company As GCompany, ByVal InfoListCode As GBString, ByVal WithEmpty As Boolean) As GItemList
        Return ItemList(Of GInfoListItem)(WithEmpty, "Label", "CompanyCode=? AND InfoList_Code=?", Company.Code.Value, InfoListCode.Value)
    End Function
End Class
