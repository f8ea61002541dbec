''' <summary>
''' A contract that contract customers are bound by.
''' </summary>
Public Class GContract
    Inherits GDataObject

    Public Code As New GBString
    Public CompanyCode As New GBString
    Public Label As New GBString

    Public Sub New()
        ' The key is CompanyCode then Code, so LoadKey takes the values in that order and Update
        ' and Delete match a row on both.
        MyBase.New("Contract", "CompanyCode,Code")
    End Sub

    Public Shared Function MakeItemListWithoutCode(ByVal Company As GCompany, ByVal WithEmpty As Boolean) As GItemList
        Return ItemList(Of GContract)(WithEmpty, "Label", "CompanyCode=?", Company.Code.Value)
    End Function
End Class
