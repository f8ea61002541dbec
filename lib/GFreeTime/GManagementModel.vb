''' <summary>
''' A free-time management model (table ManagementModel): a contract whose cards give the
''' tickets of its price groups (ContractPriceGroups, of GContractPriceGroup).
''' </summary>
Public Class GManagementModel
    Public CompanyCode As New GBString
    Public Code As New GBString
    Public Label As New GBString
    Public ContractPriceGroups As New Collection
End Class
