''' <summary>
''' Permissions read by a reader, and completed with what the sale database knows of the sale
''' they came from.
''' </summary>
Public Class GGACPermission

    ''' <summary>
    ''' Reads the data carrier at the reader's source with its permissions; with bOnlyValid, only
    ''' the permissions valid now are kept.
    ''' </summary>
    Public Shared Function ReadPermissions(ByVal Reader As GSDControl.IReaderPermission, ByVal CompanyCode As String, ByVal Source As GDevice.GDeclaration.EPaperSource, ByVal bOnlyValid As Boolean) As GSDControl.IReaderPermission.ReadPermissionData
        Dim data As GSDControl.IReaderPermission.ReadPermissionData = Reader.ReadPermission(CompanyCode, Source)
        If data.ReadedOk AndAlso bOnlyValid AndAlso data.Permissions IsNot Nothing Then
            data.Permissions = Array.FindAll(data.Permissions, Function(p) p.IsValid(Now))
        End If
        Return data
    End Function

    ''' <summary>
    ''' Completes a permission with the sale operation it was sold by (its "UPID" more-info) in
    ''' the shift the sale database is connected to: price group and B2B customer. A permission
    ''' sold elsewhere keeps what the access control gave.
    ''' </summary>
    Public Shared Sub UpdatePermissionWithRemoteDatabase(ByVal Permission As GSDControl.PermissionView, ByVal DataCarrierId As GSDControl.DataCarrierIdView)
        Dim GSL As GSale.GGSale = New GSale.GSLGlobal().GSL
        If Not GSL.IsConnected OrElse Not GSL.IsSCashStateConnected() OrElse Permission.Id = "" Then Exit Sub
        Dim rs As DAO.Recordset = Nothing
        Dim n As Integer
        If Not GSL.ExecuteQueryWithResult("SELECT o.CompanyCode, o.PriceGroupCode, o.ContractCustomerCode FROM SOperation o, SSaleMoreInfo m" &
                " WHERE m.SOperation_InternalRef = o.InternalRef AND m.Code = 'UPID' AND m.Info = ?", rs, n, Permission.Id) OrElse n = 0 Then Exit Sub
        Permission.PriceGroupCompanyCode = CStr(rs.Fields("CompanyCode").Value)
        Permission.PriceGroupCode = CStr(rs.Fields("PriceGroupCode").Value)
        If Not IsDBNull(rs.Fields("ContractCustomerCode").Value) AndAlso CStr(rs.Fields("ContractCustomerCode").Value) <> "" Then
            Permission.B2BCustomerCode = CStr(rs.Fields("ContractCustomerCode").Value)
            Permission.B2BCustomerCompanyCode = Permission.PriceGroupCompanyCode
        End If
        rs.Close()
    End Sub
End Class
