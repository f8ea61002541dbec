''' <summary>
''' A price group of a management model (table ContractPriceGroup).
''' </summary>
Public Class GContractPriceGroup
    Public PriceGroup_Code As New GBString
End Class
