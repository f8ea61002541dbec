''' <summary>
''' A kind of paper (ticket stock) whose stock the cash desks or the company keep.
''' </summary>
Public Class GPaper
    Inherits GDataObject

    Public Code As New GBString
    Public CompanyCode As New GBString
    Public Label As New GBString
    Public CashDeskStock As New GBBoolean

    Public Sub New()
        MyBase.New("Paper", "CompanyCode,Code")
    End Sub

    Public Shared Function MakeItemListWithoutCode(ByVal Company As GCompany, ByVal WithEmpty As Boolean) As GItemList
        Return ItemList(Of GPaper)(WithEmpty, "Label", "CompanyCode=?", Company.Code.Value)
    End Function
End Class
