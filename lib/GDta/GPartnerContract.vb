''' <summary>
''' A partner's contract with a contractor: the credentials it logs in with and what is published
''' for it.
''' </summary>
Public Class GPartnerContract
    ''' <summary>
    ''' The partner key, set from the matched row by Find.
    ''' </summary>
    Public Partner_CompanyCode As New GBString
    Public Partner_Code As New GBString
    ''' <summary>
    ''' The contract key. GetTicketCatalogue and GetPublishedTicket depend on it, so Find must have
    ''' succeeded before they are called.
    ''' </summary>
    Public Contract_CompanyCode As New GBString
    Public Contract_Code As New GBString

    ''' <summary>
    ''' Finds the contract whose credentials are these; False when none matches.
    ''' </summary>
    Public Function Find(ByVal clientId As GBString, ByVal userName As GBString, ByVal password As GBString, ByVal mdb As GMDB) As Boolean
        ' Takes the first row matching all three credentials. When nothing matches, the fields
        ' keep their previous values.
        Dim row As DataRow = FirstRow(mdb.Query("SELECT * FROM PartnerContract WHERE ClientId = ? AND UserName = ? AND Password = ?", _
                                                New Object() {clientId.Value, userName.Value, password.Value}))
        If row Is Nothing Then Return False
        Partner_CompanyCode.Value = GetString(row, "Partner_CompanyCode")
        Partner_Code.Value = GetString(row, "Partner_Code")
        Contract_CompanyCode.Value = GetString(row, "Contract_CompanyCode")
        Contract_Code.Value = GetString(row, "Contract_Code")
        Return True
    End Function

    ''' <summary>
    ''' Looks up the catalogue by this contract's key. It writes into the tc passed in, so tc must
    ''' already exist. When no row is found, tc is left untouched and the result is False.
    ''' </summary>
    Public Function GetTicketCatalogue(ByVal mdb As GMDB, ByRef tc As GTicketCatalogue) As Boolean
        Dim row As DataRow = FirstRow(mdb.Query("SELECT Catalogue FROM TicketCatalogue WHERE Contract_CompanyCode = ? AND Contract_Code = ?", _
                                                New Object() {Contract_CompanyCode.Value, Contract_Code.Value}))
        If row Is Nothing Then Return False
        tc.Catalogue.Value = GetString(row, "Catalogue")
        Return True
    End Function

    ''' <summary>
    ''' The contractor is the company the partner belongs to.
    ''' </summary>
    Public Function GetContractor(ByVal mdb As GMDB, ByRef contractor As GContractor) As Boolean
        ' Looks up the contractor by the partner's company code, not the contract's.
        Dim row As DataRow = FirstRow(mdb.Query("SELECT Contractor FROM Contractor WHERE CompanyCode = ?", New Object() {Partner_CompanyCode.Value}))
        If row Is Nothing Then Return False
        ' Writes into the contractor passed in, so it must not be Nothing.
        contractor.Contractor.Value = GetString(row, "Contractor")
        Return True
    End Function

    ''' <summary>
    ''' All five values must match: the contract key plus product, consumer category and price
    ''' category. Only a match replaces pt with a new GPublishedTicket; otherwise pt keeps whatever
    ''' it held.
    ''' </summary>
    Public Function GetPublishedTicket(ByVal productId As GBString, ByVal consumerCategoryId As GBString, ByVal priceCategoryId As GBString, ByVal mdb As GMDB, ByRef pt As GPublishedTicket) As Boolean
        Dim row As DataRow = FirstRow(mdb.Query("SELECT * FROM PublishedTicket WHERE Contract_CompanyCode = ? AND Contract_Code = ? AND ProductId = ? AND ConsumerCategoryId = ? AND PriceCategoryId = ?", _
                                                New Object() {Contract_CompanyCode.Value, Contract_Code.Value, productId.Value, consumerCategoryId.Value, priceCategoryId.Value}))
        If row Is Nothing Then Return False
        pt = New GPublishedTicket
        pt.ProductId.Value = GetString(row, "ProductId")
        pt.ConsumerCategoryId.Value = GetString(row, "ConsumerCategoryId")
        pt.PriceCategoryId.Value = GetString(row, "PriceCategoryId")
        pt.ACProductCode.Value = GetString(row, "ACProductCode")
        ' The integer column is stored in a GBLong.
        pt.ValidityDays.Value = GetInteger(row, "ValidityDays")
        Return True
    End Function
End Class
