''' <summary>
''' A free key/value of a contact.
''' </summary>
Public Class GContactAttribute
    Public Contact_CompanyCode As New GBString
    Public Contact_ContactID As New GBString
    Public AKey As New GBString
    Public StringValue As New GBString

    ''' <summary>
    ''' Writes the four fields as one ContactAttribute row, passing the values as parameters in the
    ''' same order as the column list, and returns what ExecuteQuery reports.
    ''' </summary>
    Public Function AddNew(ByVal mdb As GMDB, ByVal ownTransaction As Boolean) As Boolean
        Return mdb.ExecuteQuery("INSERT INTO ContactAttribute (Contact_CompanyCode, Contact_ContactID, AKey, StringValue) VALUES (?, ?, ?, ?)", _
                                New Object() {Contact_CompanyCode.Value, Contact_ContactID.Value, AKey.Value, StringValue.Value})
    End Function
End Class
