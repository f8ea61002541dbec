''' <summary>
''' Holds a linked ticket with its link type and quantity, plus GBBoolean flags that are each
''' created up front rather than left as Nothing.
''' </summary>
Friend Class LinkedTicket
    Public Ltick As GData.GTicket = New GData.GTicket
    Public Loptional As GData.GDeclaration.ELinkTicketType
    Public onePrinting As New GBasic.GBBoolean
    Public Freelinked As New GBasic.GBBoolean
    Public qtydeducted As New GBasic.GBBoolean
    Public moreInfolink As New GBasic.GBBoolean
    Public supportUsed As New GBasic.GBBoolean
    Public quantity As Short
End Class
