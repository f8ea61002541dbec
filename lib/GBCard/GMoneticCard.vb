''' <summary>
''' A privilege (monetic) card of the card database (table MoneticCard of the client database):
''' whose it is, its contract customer, price group and client, its end of validity and quantity
''' limits, and what it was used for (TotQuantity in all, DayQuantity on LastUseDate). Update
''' records a sale on the card in memory; the card manager writes it back.
''' </summary>
Public Class GMoneticCard
    Public OwnerCompanyCode As String = ""
    Public CardType As GData.GDeclaration.ECardType
    Public CardNumber As String = ""
    Public ContractCustomerCompanyCode As String = ""
    Public ContractCustomerCode As String = ""
    Public PriceGroupCompanyCode As String = ""
    Public PriceGroupCode As String = ""
    Public ClientCode As String = ""
    Public ClientName As String = ""
    Public ClientSurname As String = ""
    Public EndValidity As Date
    Public MinQuantity As Short
    Public MaxQuantity As Short
    Public TotQuantity As Short
    Public DayQuantity As Short
    Public BddMaxQuantity As Short
    Public BddMaxPerDay As Short
    Public LastUseDate As Date

    ''' <summary>A sale of Quantity tickets (usage Usage, from StartValidityDate) on the card.</summary>
    Public Sub Update(ByVal Usage As Short, ByVal Quantity As Short, ByVal Amount As Double, ByVal StartValidityDate As Date)
        If LastUseDate.Date <> Today Then DayQuantity = 0
        TotQuantity += Quantity
        DayQuantity += Quantity
        LastUseDate = Now
    End Sub
End Class
