''' <summary>
''' A cash desk model (sale profile): the price groups a desk working with it sells (TmpCDMPriceGroup
''' rows, whose tickets TmpCDMTicket lists) and the calendar of its opening hours.
''' </summary>
Public Class GCashDeskModel
    Inherits GDataObject

    Public Code As New GBString
    Public CompanyCode As New GBString
    Public Label As New GBString
    Public ExternalRef As New GBString
    Public Geographic As New GBBoolean
    Public LockContractCustomer As New GBBoolean
    Public Valid As New GBBoolean
    Public Calendar_Code As New GBString
    Public Calendar_CompanyCode As New GBString
    Public Calendar_Type As New GBLong

    Public Sub New()
        MyBase.New("CashDeskModel", "CompanyCode,Code")
    End Sub

    ''' <summary>Lets the model sell the price group (a TmpCDMPriceGroup row); linking twice keeps one row.</summary>
    Public Function LinkPriceGroup(ByVal PriceGroup As GPriceGroup, Optional ByVal WithTransaction As Boolean = True) As Boolean
        GDB.Execute("DELETE FROM TmpCDMPriceGroup WHERE CashDeskModel_CompanyCode=? AND CashDeskModel_Code=? AND PriceGroup_CompanyCode=? AND PriceGroup_Code=?",
                    CompanyCode.Value, Code.Value, PriceGroup.CompanyCode.Value, PriceGroup.Code.Value)
        Return GDB.Execute("INSERT INTO TmpCDMPriceGroup (CashDeskModel_CompanyCode,CashDeskModel_Code,PriceGroup_CompanyCode,PriceGroup_Code,PriceGroup_Sale) VALUES (?,?,?,?,?)",
                           CompanyCode.Value, Code.Value, PriceGroup.CompanyCode.Value, PriceGroup.Code.Value, True) = 1
    End Function

    ''' <summary>Makes the model usable by the company's desks (a CDMCompany row).</summary>
    Public Function LinkCompany(ByVal Company As GCompany, ByVal IsDefault As GBBoolean, Optional ByVal WithTransaction As Boolean = True) As Boolean
        GDB.Execute("DELETE FROM CDMCompany WHERE CashDeskModel_CompanyCode=? AND CashDeskModel_Code=? AND Company_Code=?", CompanyCode.Value, Code.Value, Company.Code.Value)
        Return GDB.Execute("INSERT INTO CDMCompany (CashDeskModel_CompanyCode,CashDeskModel_Code,Company_Code,IsDefault) VALUES (?,?,?,?)",
                           CompanyCode.Value, Code.Value, Company.Code.Value, IsDefault.Value) = 1
    End Function

    Public Shared Function MakeItemListWithoutCode(ByVal Company As GCompany, ByVal WithEmpty As Boolean) As GItemList
        Return ItemList(Of GCashDeskModel)(WithEmpty, "Label", "CompanyCode=?", Company.Code.Value)
    End Function
End Class
