''' <summary>
''' An address of a contact; Position orders a contact's addresses.
''' </summary>
Public Class GAddress
    Public Contact_CompanyCode As New GBString
    Public Contact_ContactID As New GBString
    Public Position As Integer
    Public FirstAddress As New GBString
    Public SecondAddress As New GBString
    Public ThirdAddress As New GBString
    Public FourthAddress As New GBString
    Public City As New GBString
    Public PostalCode As New GBString
    Public Region As New GBString
    Public Country As New GBString

    ''' <summary>
    ''' Inserts one Address row and returns what mdb.ExecuteQuery returns. The ? placeholders are
    ''' filled by position, so the eleven values must stay in the same order as the eleven column
    ''' names. A new column needs an entry at the same place in both lists.
    ''' </summary>
    Public Function AddNew(ByVal mdb As GMDB, ByVal ownTransaction As Boolean) As Boolean
        Return mdb.ExecuteQuery("INSERT INTO Address (Contact_CompanyCode, Contact_ContactID, Position, FirstAddress, SecondAddress, ThirdAddress, FourthAddress, City, PostalCode, Region, Country) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)", _
                                New Object() {Contact_CompanyCode.Value, Contact_ContactID.Value, Position, FirstAddress.Value, SecondAddress.Value, ThirdAddress.Value, FourthAddress.Value, City.Value, PostalCode.Value, Region.Value, Country.Value})
    End Function
End Class
