''' <summary>The support (ticket stock) a sale operation was printed on, and the printer.</summary>
Public Class GSSaleSupport
    ''' <summary>
    ''' Column names for table SSaleSupport. GSOperation.AddNewSSaleSupport also writes
    ''' SOperation_InternalRef, the key of the sale operation, alongside these columns.
    ''' </summary>
    Friend Shared ReadOnly Fields As String() = {"NumOrder", "Quantity", "RealQuantityUsed", "SupportCode", "LocalPrinterCode", "DistantPrinterCode", "PrinterTypeCode", "PaperSource", "Duplicate"}

    Public Property NumOrder As Integer
    Public Property Quantity As Integer
    Public Property RealQuantityUsed As Integer
    Public Property SupportCode As New GBString
    Public Property LocalPrinterCode As String
    Public Property DistantPrinterCode As String
    Public Property PrinterTypeCode As Integer
    Public Property PaperSource As Integer
    Public Property Duplicate As New GBBoolean
End Class
