''' <summary>
''' A means of payment (cash, card, term payment, ...).
''' </summary>
Public Class GPaymentType
    Inherits GDataObject

    Public Code As New GBString
    Public CompanyCode As New GBString
    Public Label As New GBString

    Public Sub New()
        ' Ties the object to the PaymentType table, with CompanyCode and Code as its key columns.
        MyBase.New("PaymentType", "CompanyCode,Code")
    End Sub

    ''' <summary>
    ''' Builds items only from the given company's payment types, passing Label and WithEmpty on to
    ''' ItemList.
    ''' </summary>
    Public Shared Function MakeItemListWithoutCode(ByVal Company As GCompany, ByVal WithEmpty As Boolean) As GItemList
        Return ItemList(Of GPaymentType)(WithEmpty, "Label", "CompanyCode=?", Company.Code.Value)
    End Function
End Class
