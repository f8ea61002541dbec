' Associates an identifier and codes with a ticket media type and a support type.
Imports GACDTA.InventoryService

Friend Class MediaLink
    Public DTA_Id As String
    Public CompanyCode As String
    Public Code As String
    Public MediaType As TicketMediaTypeEnum
    Public SupportTypeCompanyCode As String
    Public SupportTypeCode As String
End Class
