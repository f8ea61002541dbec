''' <summary>
''' A company.
''' </summary>
Public Class GB2BContact
    Inherits GContact

    Public Name As New GBString
    Public Description As New GBString
    Public AdditionalName As New GBString
    Public Iban As New GBString
    Public Unique_Id As New GBString
    ''' <summary>The contract customer of the sales data this company became, once known.</summary>
    Public ContractCustomer_CompanyCode As New GBString
    Public ContractCustomer_Code As New GBString

    ''' <summary>
    ''' Returns 2, where GB2CContact returns 1, so the base class gets a different value for a
    ''' company than for a private person.
    ''' </summary>
    Protected Overrides ReadOnly Property ContactType() As Integer
        Get
            Return 2
        End Get
    End Property

    ''' <summary>
    ''' Appends this class's seven columns after those the base contact adds. Each value sits at the
    ''' same index as its column name, so the two AddRange calls must stay in step, or values are
    ''' written to the wrong columns.
    ''' </summary>
    Protected Overrides Sub GetColumns(ByVal columns As List(Of String), ByVal values As List(Of Object))
        MyBase.GetColumns(columns, values)
        columns.AddRange(New String() {"Name", "Description", "AdditionalName", "Iban", "Unique_Id", "ContractCustomer_CompanyCode", "ContractCustomer_Code"})
        values.AddRange(New Object() {Name.Value, Description.Value, AdditionalName.Value, Iban.Value, Unique_Id.Value, ContractCustomer_CompanyCode.Value, ContractCustomer_Code.Value})
    End Sub

    ''' <summary>
    ''' Fills the base fields first, then reads each column back by the same names GetColumns
    ''' writes. A column renamed in one method must be renamed in the other.
    ''' </summary>
    Protected Overrides Sub SetColumns(ByVal row As DataRow)
        MyBase.SetColumns(row)
        Name.Value = GetString(row, "Name")
        Description.Value = GetString(row, "Description")
        AdditionalName.Value = GetString(row, "AdditionalName")
        Iban.Value = GetString(row, "Iban")
        Unique_Id.Value = GetString(row, "Unique_Id")
        ContractCustomer_CompanyCode.Value = GetString(row, "ContractCustomer_CompanyCode")
        ContractCustomer_Code.Value = GetString(row, "ContractCustomer_Code")
    End Sub
End Class
