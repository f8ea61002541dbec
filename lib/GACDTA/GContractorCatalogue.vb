''' <summary>
''' A contractor's catalogue imported into a company: the version last imported and whether
''' it is on sale (table ContractorCatalogue).
''' </summary>
Public Class GContractorCatalogue
    ''' <summary>
    ''' The fields are GBasic wrappers set and read through Value: Read fills them from query rows
    ''' with SQLToVB, and AddNew and Update pass each Value as a query parameter.
    ''' </summary>
    Public CompanyCode As New GBasic.GBString
    Public ContractorId As New GBasic.GBString
    Public CatalogId As New GBasic.GBString
    Public Name As New GBasic.GBString
    Public SaleEnabled As New GBasic.GBBoolean
    Public CatalogVersion As New GBasic.GBString

    ''' <summary>
    ''' Leaves every field as a new wrapper, for Read to fill column by column.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Builds a record ready for AddNew; each argument goes straight to the Value of the field of
    ''' the same name.
    ''' </summary>
    Public Sub New(ByVal CompanyCode As String, ByVal ContractorId As String, ByVal CatalogId As String, ByVal Name As String, ByVal SaleEnabled As Boolean, ByVal CatalogVersion As String)
        Me.CompanyCode.Value = CompanyCode
        Me.ContractorId.Value = ContractorId
        Me.CatalogId.Value = CatalogId
        Me.Name.Value = Name
        Me.SaleEnabled.Value = SaleEnabled
        Me.CatalogVersion.Value = CatalogVersion
    End Sub

    ''' <summary>
    ''' The shared start of both lookups already filters on the company, so callers only append a
    ''' further condition or an ORDER BY, and the company code must always be the first parameter.
    ''' </summary>
    Private Const COLUMNS As String = "SELECT CompanyCode, ContractorId, CatalogId, Name, SaleEnabled, CatalogVersion FROM ContractorCatalogue WHERE CompanyCode = ?"

    ''' <summary>
    ''' Maps each row by position, so the column order in COLUMNS and the order of the SQLToVB calls
    ''' must stay in step. Returns Nothing when there is no database or the query gives no table,
    ''' and an empty list when no row matches.
    ''' </summary>
    Private Shared Function Read(ByVal SQL As String, ByVal Parameters As Object()) As List(Of GContractorCatalogue)
        If DB Is Nothing Then Return Nothing
        Dim table As DataTable = DB.Query(SQL, Parameters)
        If table Is Nothing Then Return Nothing
        Dim list As New List(Of GContractorCatalogue)
        For Each r As DataRow In table.Rows
            Dim cc As New GContractorCatalogue
            cc.CompanyCode.SQLToVB(r(0)) : cc.ContractorId.SQLToVB(r(1)) : cc.CatalogId.SQLToVB(r(2))
            cc.Name.SQLToVB(r(3)) : cc.SaleEnabled.SQLToVB(r(4)) : cc.CatalogVersion.SQLToVB(r(5))
            list.Add(cc)
        Next
        Return list
    End Function

    ''' <summary>
    ''' The company's record of a catalogue; Nothing when the catalogue was never imported.
    ''' </summary>
    Public Shared Function GetContractor(ByVal CompanyCode As GBasic.GBString, ByVal CatalogId As GBasic.GBString) As GContractorCatalogue
        ' The catalogue condition comes after the company condition, so the parameters run company
        ' then catalogue; if several rows match, only the first is returned.
        Dim list As List(Of GContractorCatalogue) = Read(COLUMNS & " AND CatalogId = ?", New Object() {CompanyCode.Value, CatalogId.Value})
        If list Is Nothing OrElse list.Count = 0 Then Return Nothing
        Return list(0)
    End Function

    ''' <summary>
    ''' The company's catalogues; Nothing when the database can't be read.
    ''' </summary>
    Public Shared Function GetAllContractors(ByVal CompanyCode As GBasic.GBString) As List(Of GContractorCatalogue)
        ' The ORDER BY follows the WHERE of COLUMNS, so the list comes sorted by CatalogId.
        Return Read(COLUMNS & " ORDER BY CatalogId", New Object() {CompanyCode.Value})
    End Function

    Public Function AddNew(Optional ByVal ShowError As Boolean = True) As Boolean
        If DB Is Nothing Then Return False
        ' The parameters are positional and follow the order of the column list.
        Return DB.ExecuteQuery("INSERT INTO ContractorCatalogue (CompanyCode, ContractorId, CatalogId, Name, SaleEnabled, CatalogVersion) VALUES (?, ?, ?, ?, ?, ?)",
                               New Object() {CompanyCode.Value, ContractorId.Value, CatalogId.Value, Name.Value, SaleEnabled.Value, CatalogVersion.Value})
    End Function

    Public Function Update(Optional ByVal ShowError As Boolean = True) As Boolean
        If DB Is Nothing Then Return False
        ' CompanyCode and CatalogId pick the row and are never changed here; their parameters come
        ' last to match the WHERE placeholders, and a pair with no row changes nothing.
        Return DB.ExecuteQuery("UPDATE ContractorCatalogue SET ContractorId = ?, Name = ?, SaleEnabled = ?, CatalogVersion = ? WHERE CompanyCode = ? AND CatalogId = ?",
                               New Object() {ContractorId.Value, Name.Value, SaleEnabled.Value, CatalogVersion.Value, CompanyCode.Value, CatalogId.Value})
    End Function
End Class
