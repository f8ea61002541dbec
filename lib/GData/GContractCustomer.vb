''' <summary>
''' A contract customer (tour operator, works council, ...): address, billing, contract, the bank
''' account it pays from and the group of tickets it may pay later (PaymentGroup_*).
''' </summary>
Public Class GContractCustomer
    Inherits GDataObject

    Public Code As New GBString
    Public CompanyCode As New GBString
    ''' <summary>
    ''' Each GBString field reads NULL as "" with trailing blanks cut, and "" is written back as
    ''' NULL, so empty and missing are one state.
    ''' </summary>
    Public Name As New GBString
    Public TaxID As New GBString
    Public Address1 As New GBString
    Public Address2 As New GBString
    Public Address3 As New GBString
    Public PostCode As New GBString
    Public Town As New GBString
    Public Country As New GBString
    Public TelephonNumber As New GBString
    Public FaxNumber As New GBString
    Public Mail As New GBString
    Public Comment As New GBString
    Public Contract_Code As New GBString
    ''' <summary>
    ''' A plain Integer: a NULL column reads as 0 and the value is always written, never as NULL.
    ''' </summary>
    Public ContractType As Integer
    Public CustomerType As New GBString
    Public Nationality As New GBString
    ''' <summary>
    ''' GBLong fields read NULL as 0 and write 0 back as 0, not as NULL.
    ''' </summary>
    Public BillingPeriod As New GBLong
    Public DateOfPayment As New GBLong
    Public DateOfPaymentType As New GBLong
    Public DefaultPayment As New GBString
    ''' <summary>
    ''' A NULL column leaves the GBDate null, which ToDb writes back as NULL.
    ''' </summary>
    Public UpdateDate As New GBDate
    Public InsertDate As New GBDate
    Public AccountCode As New GBString
    Public LegalStatus As New GBString
    Public ActivityCode As New GBString
    Public BAddress1 As New GBString
    Public BAddress2 As New GBString
    Public BAddress3 As New GBString
    Public BPostCode As New GBString
    Public BTown As New GBString
    Public BCountry As New GBString
    Public ContactName As New GBString
    Public ContactSurName As New GBString
    Public ContactJob As New GBString
    Public ExternRef As New GBString
    Public BContactName As New GBString
    Public BTelephonNumber As New GBString
    Public BFaxNumber As New GBString
    Public BMail As New GBString
    Public OrderEntry As New GBBoolean
    Public TermPaymentForInternet As New GBBoolean
    Public PaymentGroup_Code As New GBString
    Public PaymentGroup_CompanyCode As New GBString
    Public PaymentGroup_Type As New GBString

    Public Sub New()
        ' Keyed by CompanyCode then Code; a field is stored only if the table has a column of that
        ' name.
        MyBase.New("ContractCustomer", "CompanyCode,Code")
    End Sub

    Public Shared Function MakeItemListWithoutCode(ByVal Company As GCompany, ByVal WithEmpty As Boolean) As GItemList
        ' Items are sorted by Code, not by Name, which only gives their text.
        Return ItemList(Of GContractCustomer)(WithEmpty, "Name", "CompanyCode=?", Company.Code.Value)
    End Function
End Class
