''' <summary>
''' One product of an order to pick up (a DTA reservation or a CRM order part) as the sale point
''' issues it: the ticket of a price group at a usage, the order part it comes from (quantity,
''' price, start of validity), the client, its attributes and photo, the DTA unit price and
''' ticket items, the linked products and, once issued, the barcodes of its tickets.
''' </summary>
Public Class GOrderItem
    ''' <summary>
    ''' The barcode issued for one ticket of the item, and the permission on it.
    ''' </summary>
    Public Structure GBarcodeId
        Public SerialNumber As String
        Public PermissionId As String
    End Structure

    Public Operation As GGCLient.GSOOrder
    Public Client As GGCLient.GClient
    Public Attributes As List(Of GGCLient.GSMIOrder)
    Public LinkedOperations As List(Of GOrderItem)
    Public PriceGroup As GData.GPriceGroup
    Public Ticket As GData.GTicket
    Public TicketUsage As Short
    Public PhotoPath As String
    Public DtaUnitPrice As SalesService.Price
    Public TicketItems As List(Of SalesService.TicketItem)
    Public BarcodeIds As GBarcodeId()
End Class
