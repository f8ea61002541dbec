''' <summary>
''' A private person.
''' </summary>
Public Class GB2CContact
    Inherits GContact

    Public Title As New GBString
    Public FirstName As New GBString
    Public MiddleName As New GBString
    Public LastName As New GBString
    Public AdditionalFirstName As New GBString
    Public AdditionalLastName As New GBString
    ''' <summary>
    ''' Kept as the enum but stored as its integer value. SetColumns casts the integer back without
    ''' checking that it is a defined member.
    ''' </summary>
    Public Gender As GDeclaration.EGender
    Public Nationality As New GBString
    Public AcceptsMailing As New GBBoolean
    ''' <summary>
    ''' Starts at Date.MinValue, so a contact whose birth date is never set gives DateIsNull when
    ''' saved.
    ''' </summary>
    Public BirthDate As New GBDate(Date.MinValue)
    Public Photo As Byte()
    ''' <summary>The client of the sales data this contact became, once known.</summary>
    Public ClientCode As New GBString

    ''' <summary>
    ''' Returns 1, where GB2BContact returns 2.
    ''' </summary>
    Protected Overrides ReadOnly Property ContactType() As Integer
        Get
            Return 1
        End Get
    End Property

    ''' <summary>
    ''' Appends twelve columns after the base contact's, each value at its column's index. Gender
    ''' goes in as an integer, and Photo goes in as the byte array itself.
    ''' </summary>
    Protected Overrides Sub GetColumns(ByVal columns As List(Of String), ByVal values As List(Of Object))
        MyBase.GetColumns(columns, values)
        columns.AddRange(New String() {"Title", "FirstName", "MiddleName", "LastName", "AdditionalFirstName", "AdditionalLastName", "Gender", "Nationality", "AcceptsMailing", "BirthDate", "Photo", "ClientCode"})
        ' CObj makes the If expression an Object. Without it the result would be typed Date, and
        ' Nothing would become Date.MinValue (1 January of year 1) instead of no value. An unset
        ' birth date is therefore passed as Nothing.
        values.AddRange(New Object() {Title.Value, FirstName.Value, MiddleName.Value, LastName.Value, AdditionalFirstName.Value, AdditionalLastName.Value, CInt(Gender), Nationality.Value, AcceptsMailing.Value, _
                                      If(BirthDate.DateIsNull, Nothing, CObj(BirthDate.Value)), Photo, ClientCode.Value})
    End Sub

    ''' <summary>
    ''' Mirrors GetColumns: the base fields come first, then each column is read back by the name
    ''' GetColumns writes.
    ''' </summary>
    Protected Overrides Sub SetColumns(ByVal row As DataRow)
        MyBase.SetColumns(row)
        Title.Value = GetString(row, "Title")
        FirstName.Value = GetString(row, "FirstName")
        MiddleName.Value = GetString(row, "MiddleName")
        LastName.Value = GetString(row, "LastName")
        AdditionalFirstName.Value = GetString(row, "AdditionalFirstName")
        AdditionalLastName.Value = GetString(row, "AdditionalLastName")
        Gender = CType(GetInteger(row, "Gender"), GDeclaration.EGender)
        Nationality.Value = GetString(row, "Nationality")
        AcceptsMailing.Value = GetBoolean(row, "AcceptsMailing")
        BirthDate.Value = GetDate(row, "BirthDate")
        Photo = GetBytes(row, "Photo")
        ClientCode.Value = GetString(row, "ClientCode")
    End Sub
End Class
