''' <summary>
''' A card component: one kind of card of the card system (GData.GDeclaration.ECardType) over the
''' card tables of the client database. The free-time component lists the management models of
''' a company with their price groups.
''' </summary>
Public Class GCardComponent
    Private ReadOnly mDB As New GMDB
    Private ReadOnly mDSN As String

    Public Sub New(ByVal DSN As String)
        mDSN = DSN
    End Sub

    ''' <summary>
    ''' Fills Models (a Collection of GFreeTime.GManagementModel, each with its
    ''' ContractPriceGroups) with the company's models of that card type, in code order.
    ''' </summary>
    Public Function GetAllManagementModel(ByVal CompanyCode As String, ByVal CardType As GData.GDeclaration.ECardType, ByRef Models As Collection) As Boolean
        If CardType <> GData.GDeclaration.ECardType.ECTIDFreeTimeManagementModel Then Return False
        If mDB.DSN = "" AndAlso Not mDB.Init(mDSN) Then Return False
        Dim ModelRows As DataTable = mDB.Query("SELECT Code, Label FROM ManagementModel WHERE CompanyCode=? ORDER BY Code", {CompanyCode})
        Dim GroupRows As DataTable = mDB.Query("SELECT ManagementModel_Code, PriceGroup_Code FROM ContractPriceGroup WHERE CompanyCode=? ORDER BY ManagementModel_Code, PriceGroup_Code", {CompanyCode})
        If ModelRows Is Nothing OrElse GroupRows Is Nothing Then Return False
        If Models Is Nothing Then Models = New Collection
        For Each Row As DataRow In ModelRows.Rows
            Dim Model As New GFreeTime.GManagementModel
            Model.Code.Value = CStr(Row("Code")).Trim()
            Model.Label.Value = If(IsDBNull(Row("Label")), "", CStr(Row("Label")))
            For Each GroupRow As DataRow In GroupRows.Rows
                If CStr(GroupRow("ManagementModel_Code")).Trim() = Model.Code.Value Then
                    Dim Group As New GFreeTime.GContractPriceGroup
                    Group.PriceGroup_Code.Value = CStr(GroupRow("PriceGroup_Code")).Trim()
                    Model.ContractPriceGroups.Add(Group)
                End If
            Next
            Models.Add(Model)
        Next
        Return True
    End Function
End Class
