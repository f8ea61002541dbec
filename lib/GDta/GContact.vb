''' <summary>
''' A contact of a partner's orders (table Contact). The kinds (B2C, B2B, group) share the table,
''' told apart by ContactType, and each stores its own columns.
''' </summary>
Public Class GContact
    Public CompanyCode As New GBString
    Public ContactID As New GBString
    ''' <summary>The partner's own id of the contact.</summary>
    Public DTAContactID As New GBString
    Public Abbreviation As New GBString
    Public Salutation As New GBString
    Public Phone As New GBString
    Public MobilePhone As New GBString
    Public Fax As New GBString
    Public EMail As New GBString
    Public Website As New GBString
    ''' <summary>Set when a stored contact was changed by a partner and the sales data should follow.</summary>
    Public UpdateNeeded As New GBBoolean

    Protected Overridable ReadOnly Property ContactType() As Integer
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' The columns of this kind and their values, in the order of the table's own columns.
    ''' </summary>
    Protected Overridable Sub GetColumns(ByVal columns As List(Of String), ByVal values As List(Of Object))
        columns.AddRange(New String() {"ContactType", "DTAContactID", "Abbreviation", "Salutation", "Phone", "MobilePhone", "Fax", "EMail", "Website", "UpdateNeeded"})
        values.AddRange(New Object() {ContactType, DTAContactID.Value, Abbreviation.Value, Salutation.Value, Phone.Value, MobilePhone.Value, Fax.Value, EMail.Value, Website.Value, UpdateNeeded.Value})
    End Sub

    Protected Overridable Sub SetColumns(ByVal row As DataRow)
        CompanyCode.Value = GetString(row, "CompanyCode")
        ContactID.Value = GetString(row, "ContactID")
        DTAContactID.Value = GetString(row, "DTAContactID")
        Abbreviation.Value = GetString(row, "Abbreviation")
        Salutation.Value = GetString(row, "Salutation")
        Phone.Value = GetString(row, "Phone")
        MobilePhone.Value = GetString(row, "MobilePhone")
        Fax.Value = GetString(row, "Fax")
        EMail.Value = GetString(row, "EMail")
        Website.Value = GetString(row, "Website")
        UpdateNeeded.Value = GetBoolean(row, "UpdateNeeded")
    End Sub

    ''' <summary>
    ''' The stored contact of that company and id, of its own kind; Nothing when there is none.
    ''' </summary>
    Public Shared Function GetContact(ByVal companyCode As GBString, ByVal contactID As GBString, ByVal mdb As GMDB) As GContact
        Dim row As DataRow = FirstRow(mdb.Query("SELECT * FROM Contact WHERE CompanyCode = ? AND ContactID = ?", New Object() {companyCode.Value, contactID.Value}))
        If row Is Nothing Then Return Nothing
        Dim c As GContact
        Select Case GetInteger(row, "ContactType")
            Case 1 : c = New GB2CContact
            Case 2 : c = New GB2BContact
            Case 3 : c = New GGroupContact
            Case Else : c = New GContact
        End Select
        c.SetColumns(row)
        Return c
    End Function

    Public Function AddNew(ByVal mdb As GMDB, ByVal ownTransaction As Boolean) As Boolean
        Dim columns As New List(Of String)({"CompanyCode", "ContactID"})
        Dim values As New List(Of Object)({CompanyCode.Value, ContactID.Value})
        GetColumns(columns, values)
        Return mdb.ExecuteQuery("INSERT INTO Contact (" & String.Join(", ", columns) & ") VALUES (" & String.Join(", ", columns.ConvertAll(Function(c) "?")) & ")", values.ToArray)
    End Function

    Public Function UpdateContactData(ByVal mdb As GMDB, ByVal ownTransaction As Boolean) As Boolean
        Dim columns As New List(Of String)
        Dim values As New List(Of Object)
        GetColumns(columns, values)
        values.AddRange(New Object() {CompanyCode.Value, ContactID.Value})
        Return mdb.ExecuteQuery("UPDATE Contact SET " & String.Join(", ", columns.ConvertAll(Function(c) c & " = ?")) & " WHERE CompanyCode = ? AND ContactID = ?", values.ToArray)
    End Function

    Public Function DeleteAllAddresses(ByVal mdb As GMDB, ByVal ownTransaction As Boolean) As Boolean
        Return mdb.ExecuteQuery("DELETE FROM Address WHERE Contact_CompanyCode = ? AND Contact_ContactID = ?", New Object() {CompanyCode.Value, ContactID.Value})
    End Function

    Public Function DeleteAllAttributes(ByVal mdb As GMDB, ByVal ownTransaction As Boolean) As Boolean
        Return mdb.ExecuteQuery("DELETE FROM ContactAttribute WHERE Contact_CompanyCode = ? AND Contact_ContactID = ?", New Object() {CompanyCode.Value, ContactID.Value})
    End Function
End Class
