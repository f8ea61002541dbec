''' <summary>
''' A partner (a reseller) of a contractor company.
''' </summary>
Public Class GPartner
    Public CompanyCode As New GBString
    Public Code As New GBString
    Public Name As New GBString
    ''' <summary>The contact that orders without a contact are booked for.</summary>
    Public Anonymous_ContactID As New GBString
    ''' <summary>The cash desk that the partner's sales and new contact numbers belong to.</summary>
    Public CashDeskCode As New GBString

    Public Function Find(ByVal companyCode As GBString, ByVal code As GBString, ByVal mdb As GMDB) As Boolean
        Dim row As DataRow = FirstRow(mdb.Query("SELECT * FROM Partner WHERE CompanyCode = ? AND Code = ?", New Object() {companyCode.Value, code.Value}))
        If row Is Nothing Then Return False
        Me.CompanyCode.Value = GetString(row, "CompanyCode")
        Me.Code.Value = GetString(row, "Code")
        Name.Value = GetString(row, "Name")
        Anonymous_ContactID.Value = GetString(row, "Anonymous_ContactID")
        CashDeskCode.Value = GetString(row, "CashDeskCode")
        Return True
    End Function
End Class
