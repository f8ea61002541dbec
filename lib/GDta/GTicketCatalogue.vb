''' <summary>
''' The catalogue published for a contract, as the XML of GWSDTACommon.Catalog.
''' </summary>
Public Class GTicketCatalogue
    Public Catalogue As New GBString
End Class
