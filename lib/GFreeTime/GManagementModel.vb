''' <summary>
''' A free-time management model (table ManagementModel): a contract whose cards give the
''' tickets of its price groups (ContractPriceGroups, of GContractPriceGroup).
''' </summary>
Public Class GManagementModel
    Public Code As New GBString
    Public Label As New GBString
    Public ContractPriceGroups As New Collection
End Class
