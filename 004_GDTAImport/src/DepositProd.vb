' Pairs an inventory service product with a consumer string and a price category string.
Imports GACDTA.InventoryService

Friend Class DepositProd
    Public Prod As GACDTA.InventoryService.Product
    Public Consumer As String
    Public PriceCat As String
End Class
