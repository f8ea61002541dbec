Partial Friend Class GDTA
  ''' <summary>
  ''' The identification of the i-th printed ticket of an operation for the DTA order: the data
  ''' carrier it was encoded on (its id and serial number).
  ''' </summary>
  Private Shared Function GetIdentification(ByVal saleOpe As GSaleOpe, ByVal i As Integer) As GACDTA.SalesService.Identification()
    Dim id As New DataCarrierIdView(saleOpe._UTIDs(i))
    Return New GACDTA.SalesService.Identification() {New GACDTA.SalesService.Identification With {.DataCarrierId = id.ToString(), .SerialNumber = id.SerialNumber}}
  End Function
End Class
