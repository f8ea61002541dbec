''' <summary>
''' Enums of the sale library. A module, so that a caller that imports GSale reads them
''' unqualified. Where the callers spell one value under several names, each name is kept and the
''' names share the value.
''' </summary>
Public Module GDeclaration

    ''' <summary>
    ''' Status of a sale cash state (shift): its state in the low bits, flags above.
    ''' </summary>
    Public Enum ECashStateStatus
        ''' <summary>A cash state not yet written.</summary>
        ECSS_FLOATING = 0
        ''' <summary>The open shift of a desk, not yet closed.</summary>
        ECSS_PRECLOSE = 1
        CLOSED = 2
        ''' <summary>Flag: loaded into accounting.</summary>
        EStatusLoaded = 8
        EStatusAccounted = 8
        ''' <summary>Flag: its accounting day is validated.</summary>
        EVSCashValidate = 64
    End Enum

    Public Enum SCashStateStatus
        ''' <summary>Loaded into accounting (ECashStateStatus.EStatusLoaded).</summary>
        Archived = 8
    End Enum

    ''' <summary>
    ''' Type of a sale operation (SOperation.OperationType); the values that GsaleNS.EOperationType
    ''' and EOperationType name are the same.
    ''' </summary>
    Public Enum EOperation
        OpeSale = 1
        OpeSaleLink = 3
        OpeVoucher = 4
        OpeVoucherLink = 5
        PAYMENT = 20
        TRANSACTION = 30
    End Enum

    ''' <summary>
    ''' The operation types that count as products sold, under the automat's names.
    ''' </summary>
    Public Enum EOperationType
        IT_Sale = EOperation.OpeSale
        IT_Rebate = 8
        IT_ReservationSold = 9
        IT_ToHold = 10
    End Enum

    ''' <summary>Order of the operations of a transaction.</summary>
    Public Enum FindFirstSOperationFromTransactionModeEnum
        ''' <summary>In the order they were written.</summary>
        EarlyFirst = 0
    End Enum

    ''' <summary>How the cash-desk program opens a shift that the accounting hands it.</summary>
    Public Enum AutoLogonModeEnum
        AutomaticMode = 0
        AdjustmentMode = 1
    End Enum

End Module
