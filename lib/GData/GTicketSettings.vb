''' <summary>
''' The sale settings of a ticket, kept both on the ticket (Ticket) and for each price group it is
''' sold in (ParamTicket, whose settings override the ticket's there).
''' </summary>
Public MustInherit Class GTicketSettings
    Inherits GDataObject

    Public ExternalRef As New GBString
    Public Support_Code As New GBString
    Public Support_CompanyCode As New GBString
    Public TaxCode As New GBString
    Public Tax_CompanyCode As New GBString
    Public Calendar_Code As New GBString
    Public Calendar_CompanyCode As New GBString
    Public Calendar_Type As New GBLong
    Public DefaultPrice As New GBBoolean
    Public Duplicate As New GBBoolean
    Public CDuplicate As New GBBoolean
    Public CRetraining As New GBBoolean
    Public CRetrainingType As GDeclaration.ERetrainingType
    Public CSupport_Code As New GBString
    Public CSupport_CompanyCode As New GBString
    Public CVariableSupport As New GBBoolean
    Public VariableSupport As New GBBoolean
    Public DepositAllowed As New GBBoolean
    Public Discount As New GBBoolean
    Public DuplicatePrintingFormat_Code As New GBString
    Public DuplicatePrintingFormat_CompanyCode As New GBString
    Public Duration As New GBLong
    Public DurationUnit As GDeclaration.ERefUnit
    Public EndSeason As New GBBoolean
    Public LinkedCancelable As New GBBoolean
    Public OnePrinting As New GBBoolean
    Public PaylaterContractOver_Code As New GBString
    Public PaylaterContractOver_CompanyCode As New GBString
    Public PaylaterContractOver_Type As GDeclaration.ETicketPaylaterContractType
    Public PaylaterContractRefund_Code As New GBString
    Public PaylaterContractRefund_CompanyCode As New GBString
    Public PaylaterContractRefund_Type As GDeclaration.ETicketPaylaterContractType
    Public PermissionNumberOfUnits As New GBLong
    Public PermissionType As Integer
    Public PriceMode As GDeclaration.ETicketPriceMode
    Public Printable As New GBBoolean
    Public ProrataPrice As New GBBoolean
    Public RefundTicket_Code As New GBString
    Public RefundTicket_CompanyCode As New GBString
    Public RefundTicket_MinUnit As New GBLong
    Public ReloadGroupTicket_Code As New GBString
    Public ReloadGroupTicket_CompanyCode As New GBString
    Public SaleValidityRule As GDeclaration.ESaleValidityRule
    Public Status As Integer
    Public B2CRequired As New GBBoolean
    Public Valid As New GBBoolean
    ''' <summary>The fixed end of validity; none (null) until one is set.</summary>
    Public ValidityDate As New GBDate(Date.MinValue)
    Public ValidityDateType As GDeclaration.EValidityDateMode
    Public WithoutUsage As New GBBoolean

    Protected Sub New(ByVal Table As String, ByVal Keys As String)
        MyBase.New(Table, Keys)
    End Sub

    ''' <summary>The ticket's key: company, code, minimum unit.</summary>
    Friend MustOverride Function TicketKey() As Object()

    ''' <summary>The price group the settings are for (company, code), DBNull for the ticket's own.</summary>
    Friend Overridable Function PriceGroupKey() As Object()
        Return New Object() {DBNull.Value, DBNull.Value}
    End Function

    Private Const LinkKey As String = "PriceGroup_CompanyCode IS NOT DISTINCT FROM ? AND PriceGroup_Code IS NOT DISTINCT FROM ? AND Ticket_CompanyCode=? AND Ticket_Code=? AND Ticket_MinUnit=?"

    Private Function LinkKeyValues() As Object()
        Return PriceGroupKey().Concat(TicketKey()).ToArray()
    End Function

    Private Function AddLink(ByVal Table As String, ByVal Columns As String, ByVal ParamArray Values() As Object) As Boolean
        Dim Marks As String = String.Join(",", Enumerable.Repeat("?", 5 + Values.Length))
        Return GDB.Execute("INSERT INTO " & Table & " (PriceGroup_CompanyCode,PriceGroup_Code,Ticket_CompanyCode,Ticket_Code,Ticket_MinUnit," & Columns & ") VALUES (" & Marks & ")",
                           LinkKeyValues().Concat(Values).ToArray()) = 1
    End Function

    ''' <summary>The link rows of the ticket for its own settings or, when they have none, for a price group's.</summary>
    Friend Function LinkRows(ByVal Table As String, ByVal PriceGroup As GPriceGroup) As DataTable
        Dim Key() As Object = TicketKey()
        If PriceGroup IsNot Nothing Then
            Dim Rows As DataTable = GDB.Rows("SELECT * FROM " & Table & " WHERE " & LinkKey & " ORDER BY Id", New Object() {PriceGroup.CompanyCode.Value, PriceGroup.Code.Value}.Concat(Key).ToArray())
            If Rows Is Nothing OrElse Rows.Rows.Count > 0 Then Return Rows
        End If
        Return GDB.Rows("SELECT * FROM " & Table & " WHERE " & LinkKey & " ORDER BY Id", LinkKeyValues())
    End Function

    Private Function DeleteLinks(ByVal Table As String, ByVal AllLevels As Boolean) As Boolean
        If AllLevels Then Return GDB.Execute("DELETE FROM " & Table & " WHERE Ticket_CompanyCode=? AND Ticket_Code=? AND Ticket_MinUnit=?", TicketKey()) >= 0
        Return GDB.Execute("DELETE FROM " & Table & " WHERE " & LinkKey, LinkKeyValues()) >= 0
    End Function

    ''' <summary>
    ''' Links another ticket (an additional product) to this one: its kind, whether it is printed on
    ''' this ticket, free, bound to this ticket's usage, how many, with the photo, controlled.
    ''' </summary>
    Public Function LinkTicket(ByVal Ticket As GTicketCodeUsage, ByVal LinkType As GDeclaration.ELinkTicketType, ByVal OnMainTicket As GBBoolean, ByVal FreeLink As GBBoolean,
                               ByVal BindToUnitUsage As GBBoolean, ByVal Quantity As Short, ByVal PrintPhoto As GBBoolean, ByVal Control As GBBoolean, Optional ByVal ShowError As Boolean = True) As Boolean
        Return AddLink("LinkTicket", "Link_CompanyCode,Link_Code,Link_MinUnit,LinkType,OnMainTicket,FreeLink,BindToUnitUsage,Quantity,PrintPhoto,Control",
                       Ticket.CompanyCode, Ticket.Code, CInt(Ticket.Usage), CInt(LinkType), OnMainTicket.Value, FreeLink.Value, BindToUnitUsage.Value, CInt(Quantity), PrintPhoto.Value, Control.Value)
    End Function

    ''' <summary>Links a support (medium) of a kind to the ticket.</summary>
    Public Function LinkSupport(ByVal SupportType As GDeclaration.ETicketSupportType, ByVal Company As GBString, ByVal Code As GBString, Optional ByVal ShowError As Boolean = True) As Boolean
        Return AddLink("TicketSupport", "SupportType,Support_CompanyCode,Support_Code", CInt(SupportType), Company.Value, Code.Value)
    End Function

    ''' <summary>Links a more-info to the ticket: asked (Prompt), mandatory (Control), from StartDate to EndDate, for a usage, at a position.</summary>
    Public Function LinkMoreInfo(ByVal MoreInfo As GCodeAndCompany, ByVal Prompt As GBBoolean, ByVal Control As GBBoolean, ByVal StartDate As GBDate, ByVal EndDate As GBDate,
                                 ByVal Usage As Short, ByVal Position As Short, ByVal Mips As GBBoolean, Optional ByVal ShowError As Boolean = True) As Boolean
        Return AddLink("TicketMoreInfo", "MoreInfo_CompanyCode,MoreInfo_Code,Prompt,Control,StartDate,EndDate,Usage,Position,Mips",
                       MoreInfo.CompanyCode, MoreInfo.Code, Prompt.Value, Control.Value, GDB.ToDb(StartDate), GDB.ToDb(EndDate), CInt(Usage), CInt(Position), Mips.Value)
    End Function

    ''' <summary>Links a printing format of a kind (ticket, linked ticket) to the ticket.</summary>
    Public Function LinkPrintingFormat(ByVal FormatType As GDeclaration.EPFType, ByVal Company As GBString, ByVal Code As GBString) As Boolean
        Return AddLink("TicketPrintingFormat", "PFType,PrintingFormat_CompanyCode,PrintingFormat_Code", CInt(FormatType), Company.Value, Code.Value)
    End Function

    ''' <summary>Removes the linked tickets of these settings (the ticket's own, or the price group's).</summary>
    Public Function DeleteAllLinkTickets(Optional ByVal ShowError As Boolean = True) As Boolean
        Return DeleteLinks("LinkTicket", False)
    End Function

    ''' <summary>Removes the ticket's linked tickets, its own and in every price group.</summary>
    Public Function DeleteAllLinkTicketsForTicket(Optional ByVal ShowError As Boolean = True) As Boolean
        Return DeleteLinks("LinkTicket", True)
    End Function

    Public Function DeleteAllMIForTicket(Optional ByVal ShowError As Boolean = True) As Boolean
        Return DeleteLinks("TicketMoreInfo", True)
    End Function

    Public Function DeleteAllMediaForTicket(Optional ByVal ShowError As Boolean = True) As Boolean
        Return DeleteLinks("TicketSupport", True)
    End Function

    Public Function DeleteAllPrintMaskForTicket(Optional ByVal ShowError As Boolean = True) As Boolean
        Return DeleteLinks("TicketPrintingFormat", True)
    End Function
End Class
