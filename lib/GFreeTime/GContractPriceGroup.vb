''' <summary>
''' A price group of a management model (table ContractPriceGroup).
''' </summary>
Public Class GContractPriceGroup
    Public ManagementModel_Code As New GBString
    Public PriceGroup_Code As New GBString
End Class
