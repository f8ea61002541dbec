''' <summary>
''' A ticket (product) of a company, sold for MinUnit to MaxUnit units. Sold in a price group, its
''' settings are those of its ParamTicket row there (the "InPG" members).
''' </summary>
Public Class GTicket
    Inherits GTicketSettings

    Public Code As New GBString
    Public CompanyCode As New GBString
    Public MinUnit As Short
    Public MaxUnit As Short
    Public SortOrder As Integer
    Public TType As GDeclaration.ETicketType
    Public UsedForStock As New GBBoolean
    Public Label As New GBString
    Public CustomerType_Code As New GBString
    Public CustomerType_CompanyCode As New GBString
    Public ProductType_Code As New GBString
    Public ProductType_CompanyCode As New GBString
    Public Unit_Code As New GBString
    Public Unit_CompanyCode As New GBString
    Public TomorrowSaleAllowed As New GBBoolean

    Public Sub New()
        MyBase.New("Ticket", "CompanyCode,Code,MinUnit")
    End Sub

    Private mPriceGroupCode As String = ""

    ''' <summary>
    ''' Takes the settings of the ticket's ParamTicket row in a price group (the ticket as sold
    ''' there); False when the ticket is not in the group.
    ''' </summary>
    Friend Function ApplyPriceGroup(ByVal PGCompany As String, ByVal PGCode As String) As Boolean
        Dim Rows As DataTable = GDB.Rows("SELECT * FROM ParamTicket WHERE PriceGroup_CompanyCode=? AND PriceGroup_Code=? AND Ticket_CompanyCode=? AND Ticket_Code=? AND Ticket_MinUnit=?",
                                         PGCompany, PGCode, CompanyCode.Value, Code.Value, CInt(MinUnit))
        If Rows Is Nothing Then Return False
        If Rows.Rows.Count = 0 Then
            GD.SetError("GTicket", "ApplyPriceGroup", "Ticket " & Code.Value & " is not in price group " & PGCode)
            Return False
        End If
        LoadRow(Rows.Rows(0), "CompanyCode")
        mPriceGroupCode = PGCode
        Return True
    End Function

    ''' <summary>True when the ticket was found in the reserved price group (GD.ReservedPriceGroup).</summary>
    Public ReadOnly Property IsReservedPriceGroup() As Boolean
        Get
            Return mPriceGroupCode <> "" AndAlso mPriceGroupCode = GD.ReservedPriceGroup.Value
        End Get
    End Property

    Public Shared Function FindByExternalRef(ByVal Ref As GBString) As GGenericCollection(Of GTicket)
        Return ByExternalRef(Of GTicket)(Ref)
    End Function

    Public Shared Function MakeItemListWithoutCode(ByVal Company As GCompany, ByVal WithEmpty As Boolean) As GItemList
        Return ItemList(Of GTicket)(WithEmpty, "Label", "CompanyCode=?", Company.Code.Value)
    End Function

    ''' <summary>The ticket's label in a language, else its own label.</summary>
    Public Shared Function FindBestLabel(ByVal Ticket As GTicket, ByVal Language As GDeclaration.EListLanguage) As GLabelView
        Return New GLabelView(Ticket.BestLabel(Language), Language)
    End Function

    Friend Overrides Function TicketKey() As Object()
        Return New Object() {CompanyCode.Value, Code.Value, CInt(MinUnit)}
    End Function

    Private mLinks As DataTable
    Private mLinkPos As Integer
    Private mLinkPriceGroup As GPriceGroup
    Private mMoreInfos As DataTable
    Private mMoreInfoPos As Integer

    Private Shared Sub SetFlag(ByRef Flag As GBBoolean, ByVal Value As Object)
        If Flag Is Nothing Then Flag = New GBBoolean
        Flag.Value = Not IsDBNull(Value) AndAlso CBool(Value)
    End Sub

    ''' <summary>A ticket, as sold in PriceGroup when it is there (else as it is).</summary>
    Private Shared Function LoadTicket(ByVal Company As String, ByVal Code As String, ByVal MinUnit As Short, ByVal PriceGroup As GPriceGroup, ByRef Ticket As GTicket) As Boolean
        If Ticket Is Nothing Then Ticket = New GTicket
        If Not Ticket.LoadKey(Company, Code, MinUnit) Then Return False
        If PriceGroup IsNot Nothing Then Ticket.ApplyPriceGroup(PriceGroup.CompanyCode.Value, PriceGroup.Code.Value)
        Return True
    End Function

    Private Function NextLinkTicket(ByRef Ticket As GTicket, ByRef LinkType As GDeclaration.ELinkTicketType, ByRef OnMainTicket As GBBoolean, ByRef FreeLink As GBBoolean,
                                    ByRef BindToUnitUsage As GBBoolean, ByRef Quantity As Short, ByRef PrintPhoto As GBBoolean, ByRef Control As GBBoolean) As Boolean
        If mLinks Is Nothing Then Return False
        mLinkPos += 1
        If mLinkPos >= mLinks.Rows.Count Then mLinks = Nothing : Return False
        Dim Row As DataRow = mLinks.Rows(mLinkPos)
        If Not LoadTicket(CStr(Row("Link_CompanyCode")), CStr(Row("Link_Code")), CShort(Row("Link_MinUnit")), mLinkPriceGroup, Ticket) Then Return False
        LinkType = CType(CInt(Row("LinkType")), GDeclaration.ELinkTicketType)
        SetFlag(OnMainTicket, Row("OnMainTicket"))
        SetFlag(FreeLink, Row("FreeLink"))
        SetFlag(BindToUnitUsage, Row("BindToUnitUsage"))
        Quantity = CShort(Row("Quantity"))
        SetFlag(PrintPhoto, Row("PrintPhoto"))
        SetFlag(Control, Row("Control"))
        Return True
    End Function

    ''' <summary>The first ticket linked to this one (its own links), with the link's settings (see LinkTicket).</summary>
    Public Function FindFirstLinkTicket(ByRef Ticket As GTicket, ByRef LinkType As GDeclaration.ELinkTicketType, ByRef OnMainTicket As GBBoolean, ByRef FreeLink As GBBoolean,
                                        ByRef BindToUnitUsage As GBBoolean, ByRef Quantity As Short, ByRef PrintPhoto As GBBoolean, ByRef Control As GBBoolean) As Boolean
        Return FindFirstLinkTicketInPG(Nothing, Ticket, LinkType, OnMainTicket, FreeLink, BindToUnitUsage, Quantity, PrintPhoto, Control)
    End Function

    Public Function FindNextLinkTicket(ByRef Ticket As GTicket, ByRef LinkType As GDeclaration.ELinkTicketType, ByRef OnMainTicket As GBBoolean, ByRef FreeLink As GBBoolean,
                                       ByRef BindToUnitUsage As GBBoolean, ByRef Quantity As Short, ByRef PrintPhoto As GBBoolean, ByRef Control As GBBoolean) As Boolean
        Return NextLinkTicket(Ticket, LinkType, OnMainTicket, FreeLink, BindToUnitUsage, Quantity, PrintPhoto, Control)
    End Function

    ''' <summary>The first ticket linked to this one in a price group (its links there, else its own), sold in that group.</summary>
    Public Function FindFirstLinkTicketInPG(ByVal PriceGroup As GPriceGroup, ByRef Ticket As GTicket, ByRef LinkType As GDeclaration.ELinkTicketType, ByRef OnMainTicket As GBBoolean, ByRef FreeLink As GBBoolean,
                                            ByRef BindToUnitUsage As GBBoolean, ByRef Quantity As Short, ByRef PrintPhoto As GBBoolean, ByRef Control As GBBoolean) As Boolean
        mLinks = LinkRows("LinkTicket", PriceGroup)
        mLinkPos = -1
        mLinkPriceGroup = PriceGroup
        Return NextLinkTicket(Ticket, LinkType, OnMainTicket, FreeLink, BindToUnitUsage, Quantity, PrintPhoto, Control)
    End Function

    Public Function FindNextLinkTicketInPG(ByRef Ticket As GTicket, ByRef LinkType As GDeclaration.ELinkTicketType, ByRef OnMainTicket As GBBoolean, ByRef FreeLink As GBBoolean,
                                           ByRef BindToUnitUsage As GBBoolean, ByRef Quantity As Short, ByRef PrintPhoto As GBBoolean, ByRef Control As GBBoolean) As Boolean
        Return NextLinkTicket(Ticket, LinkType, OnMainTicket, FreeLink, BindToUnitUsage, Quantity, PrintPhoto, Control)
    End Function

    ''' <summary>Every ticket linked to this one in a price group, with its link settings.</summary>
    Public Function FindAllLinkTicketsInPG(ByVal PriceGroup As GPriceGroup) As GLinkTicket()
        Dim Result As New List(Of GLinkTicket)
        Dim Link As New GLinkTicket
        Dim Found As Boolean = FindFirstLinkTicketInPG(PriceGroup, Link.Ticket, Link.LinkType, Link.OnMainTicket, Link.FreeLink, Link.BindToUnitUsage, Link.Quantity, Link.PrintPhoto, Link.Control)
        While Found
            Result.Add(Link)
            Link = New GLinkTicket
            Found = FindNextLinkTicketInPG(Link.Ticket, Link.LinkType, Link.OnMainTicket, Link.FreeLink, Link.BindToUnitUsage, Link.Quantity, Link.PrintPhoto, Link.Control)
        End While
        Return Result.ToArray()
    End Function

    Private Function NextLinkMoreInfo(ByRef MoreInfo As GMoreInfo, ByRef Prompt As GBBoolean, ByRef Control As GBBoolean, ByRef StartDate As GBDate, ByRef EndDate As GBDate,
                                      ByRef Usage As Short, ByRef Position As Short, ByRef Mips As GBBoolean) As Boolean
        If mMoreInfos Is Nothing Then Return False
        mMoreInfoPos += 1
        If mMoreInfoPos >= mMoreInfos.Rows.Count Then mMoreInfos = Nothing : Return False
        Dim Row As DataRow = mMoreInfos.Rows(mMoreInfoPos)
        If MoreInfo Is Nothing Then MoreInfo = New GMoreInfo
        If Not MoreInfo.LoadKey(Row("MoreInfo_CompanyCode"), Row("MoreInfo_Code")) Then Return False
        SetFlag(Prompt, Row("Prompt"))
        SetFlag(Control, Row("Control"))
        StartDate = CType(GDB.FromDb(StartDate, GetType(GBDate), Row("StartDate")), GBDate)
        EndDate = CType(GDB.FromDb(EndDate, GetType(GBDate), Row("EndDate")), GBDate)
        Usage = CShort(Row("Usage"))
        Position = CShort(Row("Position"))
        SetFlag(Mips, Row("Mips"))
        Return True
    End Function

    ''' <summary>The first more-info linked to the ticket in a price group (its links there, else its own), with the link's settings (see LinkMoreInfo).</summary>
    Public Function FindFirstLinkMoreInfoInPG(ByVal PriceGroup As GPriceGroup, ByRef MoreInfo As GMoreInfo, ByRef Prompt As GBBoolean, ByRef Control As GBBoolean, ByRef StartDate As GBDate, ByRef EndDate As GBDate,
                                              ByRef Usage As Short, ByRef Position As Short, ByRef Mips As GBBoolean) As Boolean
        mMoreInfos = LinkRows("TicketMoreInfo", PriceGroup)
        mMoreInfoPos = -1
        Return NextLinkMoreInfo(MoreInfo, Prompt, Control, StartDate, EndDate, Usage, Position, Mips)
    End Function

    Public Function FindNextLinkMoreInfoInPG(ByRef MoreInfo As GMoreInfo, ByRef Prompt As GBBoolean, ByRef Control As GBBoolean, ByRef StartDate As GBDate, ByRef EndDate As GBDate,
                                             ByRef Usage As Short, ByRef Position As Short, ByRef Mips As GBBoolean) As Boolean
        Return NextLinkMoreInfo(MoreInfo, Prompt, Control, StartDate, EndDate, Usage, Position, Mips)
    End Function

    ''' <summary>The supports of one kind linked to the ticket (its own links).</summary>
    Public Function FindAllSupports(ByVal SupportType As GDeclaration.ETicketSupportType, ByRef Supports As List(Of GSupport)) As Boolean
        Dim Rows As DataTable = LinkRows("TicketSupport", Nothing)
        If Rows Is Nothing Then Return False
        Supports = New List(Of GSupport)
        For Each Row As DataRow In Rows.Rows
            Dim Support As New GSupport
            If CInt(Row("SupportType")) = CInt(SupportType) AndAlso Support.LoadKey(Row("Support_CompanyCode"), Row("Support_Code")) Then Supports.Add(Support)
        Next
        Return True
    End Function

    ''' <summary>
    ''' The ticket's printing format of a kind, in a price group (its formats there, else its own),
    ''' for a support and a printer type.
    ''' </summary>
    Public Function FindPrintingFormatInPG(ByVal PriceGroup As GPriceGroup, ByVal PGCompany As GBString, ByVal SupportCode As GBString, ByVal PrinterTypeCode As Integer,
                                           ByVal FormatType As GDeclaration.EPFType, ByRef Format As GPrintingFormat) As Boolean
        Dim Rows As DataTable = LinkRows("TicketPrintingFormat", PriceGroup)
        If Rows Is Nothing Then Return False
        For Each Row As DataRow In Rows.Rows
            Dim Found As New GPrintingFormat
            If CInt(Row("PFType")) = CInt(FormatType) AndAlso Found.LoadKey(Row("PrintingFormat_CompanyCode"), Row("PrintingFormat_Code")) AndAlso
                    Found.Support_Code.Value = SupportCode.Value AndAlso CInt(Found.PrinterType_Code) = PrinterTypeCode Then
                Format = Found
                Return True
            End If
        Next
        GD.SetError("GTicket", "FindPrintingFormatInPG", "No printing format for ticket " & Code.Value & " on support " & SupportCode.Value)
        Return False
    End Function

    ''' <summary>
    ''' The end of validity of the ticket bought for Usage units from StartDate, with its settings in
    ''' a price group: the end of season, its fixed validity date, or Usage times its duration (a day
    ''' ends the evening before the next); a null date when its validity is not determined.
    ''' </summary>
    Public Function CalculateStopValidityDateInPG(ByVal PriceGroup As GPriceGroup, ByVal StartDate As GBDate, ByVal Usage As Short, ByRef StopDate As GBDate) As Boolean
        Dim Settings As New GTicket
        Settings.CopyFrom(Me)
        If PriceGroup IsNot Nothing Then Settings.ApplyPriceGroup(PriceGroup.CompanyCode.Value, PriceGroup.Code.Value)
        If StopDate Is Nothing Then StopDate = New GBDate
        Dim Start As Date = StartDate.Value, Units As Integer = Usage * Settings.Duration.Value
        If Settings.EndSeason.Value Then
            StopDate.Value = GD.GDConfig.EndDate.Value
        ElseIf Not Settings.ValidityDate.DateIsNull Then
            StopDate.Value = Settings.ValidityDate.Value
        ElseIf Settings.ValidityDateType <> GDeclaration.EValidityDateMode.Duration Then
            StopDate.SetDateNull()
        Else
            Select Case Settings.DurationUnit
                Case GDeclaration.ERefUnit.hour : StopDate.Value = Start.AddHours(Units)
                Case GDeclaration.ERefUnit.day : StopDate.Value = Start.Date.AddDays(Units).AddSeconds(-1)
                Case GDeclaration.ERefUnit.week : StopDate.Value = Start.Date.AddDays(7 * Units).AddSeconds(-1)
                Case GDeclaration.ERefUnit.month : StopDate.Value = Start.Date.AddMonths(Units).AddSeconds(-1)
                Case GDeclaration.ERefUnit.year : StopDate.Value = Start.Date.AddYears(Units).AddSeconds(-1)
                Case Else : StopDate.SetDateNull()
            End Select
        End If
        Return True
    End Function

    ''' <summary>
    ''' True when the ticket may be sold for a date: it is valid, the date is not past its fixed
    ''' validity date and, sold by calendar, a period of its calendar holds the date.
    ''' </summary>
    Public Function ValidateSale(ByVal AtDate As GBDate) As Boolean
        If Not Valid.Value Then Return False
        If Not ValidityDate.DateIsNull AndAlso AtDate.Value > ValidityDate.Value Then Return False
        If SaleValidityRule = GDeclaration.ESaleValidityRule.Calendar AndAlso Calendar_Code.Value <> "" Then
            Return GPeriod.FindPeriodType(Calendar_CompanyCode.Value, Calendar_Code.Value, Calendar_Type.Value, AtDate.Value, Nothing)
        End If
        Return True
    End Function
End Class
