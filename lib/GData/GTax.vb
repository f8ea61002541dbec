''' <summary>
''' A tax (VAT code); its rates by date are TaxPeriod rows.
''' </summary>
Public Class GTax
    Inherits GDataObject

    Public Code As New GBString
    Public CompanyCode As New GBString
    Public Label As New GBString
    Public FiscalId As New GBString
    Public ExternalRef As New GBString

    Public Sub New()
        MyBase.New("Tax", "CompanyCode,Code")
    End Sub

    Public Shared Function FindByExternalRef(ByVal Ref As GBString) As GGenericCollection(Of GTax)
        Return ByExternalRef(Of GTax)(Ref)
    End Function

    ''' <summary>Items of the company's distinct tax rates (code and label are the rate).</summary>
    Public Shared Function MakeItemListTaxRate(ByVal Company As GCompany, ByVal WithEmpty As Boolean) As GItemList
        Dim Rows As DataTable = GDB.Rows("SELECT DISTINCT Rate FROM TaxPeriod WHERE CompanyCode=? ORDER BY Rate", Company.Code.Value)
        If Rows Is Nothing Then Return Nothing
        Dim Items As New GItemList(False, False)
        If WithEmpty Then Items.Add(New GItem("", "", ""))
        For Each Row As DataRow In Rows.Rows
            Items.Add(New GItem(CStr(CDbl(Row(0))), "", CStr(CDbl(Row(0)))))
        Next
        Return Items
    End Function
End Class
