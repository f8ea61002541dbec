''' <summary>
''' A price group (price category): the tickets it sells (ParamTicket rows), their prices (Price rows)
''' and, for a time price group, the calendar whose period types price them.
''' </summary>
Public Class GPriceGroup
    Inherits GDataObject

    Public Code As New GBString
    Public CompanyCode As New GBString
    Public Label As New GBString
    Public ExternalRef As New GBString
    Public Group_Code As New GBString
    Public Group_CompanyCode As New GBString
    Public Group_Type As New GBString
    Public Calendar_Code As New GBString
    Public Calendar_CompanyCode As New GBString
    Public Calendar_Type As GDeclaration.ECalendarType
    Public PGType As GDeclaration.EPriceGroupType
    Public SortOrder As Integer

    Public Sub New()
        MyBase.New("PriceGroup", "CompanyCode,Code")
    End Sub

    Private ReadOnly mTickets As New GCursor

    Public ReadOnly Property PriceGroupCodeAndCompany() As GCodeAndCompany
        Get
            Return New GCodeAndCompany(Code.Value, CompanyCode.Value)
        End Get
    End Property

    Public Shared Function FindByExternalRef(ByVal Ref As GBString) As GGenericCollection(Of GPriceGroup)
        Return ByExternalRef(Of GPriceGroup)(Ref)
    End Function

    Public Shared Function MakeItemListWithoutCode(ByVal Company As GCompany, ByVal WithEmpty As Boolean) As GItemList
        Return ItemList(Of GPriceGroup)(WithEmpty, "Label", "CompanyCode=?", Company.Code.Value)
    End Function

    ''' <summary>The price group's label in a language, else its own label.</summary>
    Public Shared Function FindBestLabel(ByVal PriceGroup As GPriceGroup, ByVal Language As GDeclaration.EListLanguage) As GPILabel
        Return New GPILabel With {.Label = PriceGroup.BestLabel(Language), .Language = Language}
    End Function

    ''' <summary>The first ticket the group sells (by code and unit), with its settings in the group.</summary>
    Public Function FindFirstTicket(ByRef Ticket As GTicket) As Boolean
        Dim Rows As DataTable = GDB.Rows("SELECT T.* FROM Ticket T JOIN ParamTicket P ON P.Ticket_CompanyCode=T.CompanyCode AND P.Ticket_Code=T.Code AND P.Ticket_MinUnit=T.MinUnit" &
                                         " WHERE P.PriceGroup_CompanyCode=? AND P.PriceGroup_Code=? ORDER BY T.Code, T.MinUnit", CompanyCode.Value, Code.Value)
        If Ticket Is Nothing Then Ticket = New GTicket
        Return mTickets.First(Rows, Ticket) AndAlso Ticket.ApplyPriceGroup(CompanyCode.Value, Code.Value)
    End Function

    Public Function FindNextTicket(ByRef Ticket As GTicket) As Boolean
        Return mTickets.Next(Ticket) AndAlso Ticket.ApplyPriceGroup(CompanyCode.Value, Code.Value)
    End Function

    ''' <summary>The period type of the group's calendar that a date falls in (time price groups).</summary>
    Public Function FindPeriodType(ByVal AtDate As GBDate, ByRef PeriodType As GPeriodType) As Boolean
        Return GPeriod.FindPeriodType(Calendar_CompanyCode.Value, Calendar_Code.Value, Calendar_Type, AtDate.Value, PeriodType)
    End Function

    ''' <summary>
    ''' The price of a ticket of the group on a date, in a currency: for a time price group the price
    ''' of the period type the date falls in, else the group's one price. Main and link tickets
    ''' (MainTicket) and every usage have the same price.
    ''' </summary>
    Public Function FindPriceWithDate(ByVal Ticket As GTicket, ByVal Usage As Short, ByVal CurrencyCode As GBString, ByVal AtDate As GBDate, ByRef Price As GBDouble, ByVal MainTicket As Boolean) As Boolean
        Dim Found As New GPrice
        Dim Where As String = "PriceGroup_CompanyCode=? AND PriceGroup_Code=? AND Ticket_CompanyCode=? AND Ticket_Code=? AND Ticket_MinUnit=? AND Currency_Code=?"
        Dim Args As New List(Of Object) From {CompanyCode.Value, Code.Value, Ticket.CompanyCode.Value, Ticket.Code.Value, CInt(Ticket.MinUnit), CurrencyCode.Value}
        If PGType = GDeclaration.EPriceGroupType.Time Then
            Dim PeriodType As New GPeriodType
            If Not FindPeriodType(AtDate, PeriodType) Then Return False
            Where &= " AND Calendar_Code=? AND Calendar_Type=? AND PeriodType_Code=?"
            Args.AddRange({PeriodType.Calendar_Code.Value, CInt(PeriodType.Calendar_Type), PeriodType.Code.Value})
        End If
        If Not Found.LoadWhere(Where, Args.ToArray()) Then Return False
        If Price Is Nothing Then Price = New GBDouble
        Price.Value = Found.Price.Value
        Return True
    End Function
End Class
