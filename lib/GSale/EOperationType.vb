Namespace Global.GsaleNS

    ''' <summary>
    ''' The operation types that a shift's signature covers (SignCashState), as the accounting
    ''' reads them in SaleOperation.OperationType.
    ''' </summary>
    Public Enum EOperationType
        EOPSale = GSale.GDeclaration.EOperation.OpeSale
        EOPSaleCancel = 2
        EOPInflow = 6
        EOPOutFlow = 7
    End Enum

End Namespace
