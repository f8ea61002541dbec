''' <summary>
''' The look-ups of GD: each fills the object it is given from the row with the given key and
''' answers False (with Error set) when there is none. FindFirst/FindNext pairs walk several rows.
''' </summary>
Partial Public Class GGData
    ''' <summary>
    ''' Each cursor keeps the position of one FindFirst/FindNext walk over one kind of row. A
    ''' FindNext continues only the walk that the matching FindFirst opened, and calling FindFirst
    ''' again restarts it. Because GD holds a single cursor per kind, two walks of the same kind
    ''' cannot run side by side.
    ''' </summary>
    Private ReadOnly mCashDesks As New GCursor
    Private ReadOnly mSupports As New GCursor
    Private ReadOnly mTickets As New GCursor

    ''' <summary>
    ''' Shared by the keyed Find methods. The target is created when the caller passes Nothing, so
    ''' the ByRef argument comes back as an object even when the load fails. The key values are
    ''' handed on in the order given.
    ''' </summary>
    Private Shared Function Load(Of T As {GDataObject, New})(ByRef Target As T, ByVal ParamArray Key() As Object) As Boolean
        If Target Is Nothing Then Target = New T
        Return Target.LoadKey(Key)
    End Function

    Public Function FindCompany(ByVal Code As GBString, ByRef Company As GCompany) As Boolean
        Return Load(Company, Code.Value)
    End Function

    Public Function FindCashier(ByVal Company As GBString, ByVal Code As GBString, ByRef Cashier As GCashier) As Boolean
        Return Load(Cashier, Company.Value, Code.Value)
    End Function

    Public Function FindCashDesk(ByVal Company As GBString, ByVal Code As GBString, ByRef CashDesk As GCashDesk) As Boolean
        Return Load(CashDesk, Company.Value, Code.Value)
    End Function

    ''' <summary>The cash desk that the machine key LockKey (GB.LockKey) names.</summary>
    Public Function FindCashDeskWithLockKey(ByVal Company As GBString, ByVal LockKey As GBString, ByRef CashDesk As GCashDesk) As Boolean
        If CashDesk Is Nothing Then CashDesk = New GCashDesk
        ' LockKey is not part of the cash desk's key, so the desk is found by a condition on
        ' company and LockKey instead of LoadKey.
        Return CashDesk.LoadWhere("CompanyCode=? AND LockKey=?", Company.Value, LockKey.Value)
    End Function

    ''' <summary>The company's central cash desk.</summary>
    Public Function FindCentral(ByVal Company As GBString, ByRef CashDesk As GCashDesk) As Boolean
        If CashDesk Is Nothing Then CashDesk = New GCashDesk
        ' The central flag is tested with True, which finds the desk marked Central, such as the
        ' one InitSkibadgeDTA creates.
        Return CashDesk.LoadWhere("CompanyCode=? AND Central=?", Company.Value, True)
    End Function

    Public Function FindFirstCashDesk(ByVal Company As GBString, ByRef CashDesk As GCashDesk) As Boolean
        If CashDesk Is Nothing Then CashDesk = New GCashDesk
        ' The company's desks are read in Code order. First positions mCashDesks on the first row
        ' and loads it into CashDesk, and FindNextCashDesk continues from there.
        Return mCashDesks.First(GDB.Rows("SELECT * FROM CashDesk WHERE CompanyCode=? ORDER BY Code", Company.Value), CashDesk)
    End Function

    Public Function FindNextCashDesk(ByRef CashDesk As GCashDesk) As Boolean
        ' Moves on in the rows that the last FindFirstCashDesk opened, so FindFirstCashDesk must
        ' be called first.
        Return mCashDesks.Next(CashDesk)
    End Function

    Public Function FindCashDeskModel(ByVal Company As GBString, ByVal Code As GBString, ByRef Model As GCashDeskModel) As Boolean
        Return Load(Model, Company.Value, Code.Value)
    End Function

    Public Function FindPaymentType(ByVal Company As GBString, ByVal Code As GBString, ByRef PaymentType As GPaymentType) As Boolean
        Return Load(PaymentType, Company.Value, Code.Value)
    End Function

    ''' <summary>A payment type of the connected company.</summary>
    Public Function FindPaymentType(ByVal Code As GBString, ByRef PaymentType As GPaymentType) As Boolean
        ' The connected company's CompanyCode supplies the company part of the key.
        Return FindPaymentType(CompanyCode, Code, PaymentType)
    End Function

    Public Function FindPriceGroup(ByVal Company As GBString, ByVal Code As GBString, ByRef PriceGroup As GPriceGroup) As Boolean
        Return Load(PriceGroup, Company.Value, Code.Value)
    End Function

    Public Function FindTicket(ByVal Company As GBString, ByVal Code As GBString, ByVal MinUnit As Short, ByRef Ticket As GTicket) As Boolean
        ' MinUnit is part of the ticket's key, so one code can have several rows, one for each
        ' unit range.
        Return Load(Ticket, Company.Value, Code.Value, MinUnit)
    End Function

    ''' <summary>A ticket as sold in a price group: its own row with the settings of its ParamTicket row there.</summary>
    Public Function FindTicketInPG(ByVal PGCompany As GBString, ByVal PGCode As GBString, ByVal Company As GBString, ByVal Code As GBString, ByVal MinUnit As Short, ByRef Ticket As GTicket) As Boolean
        ' The plain ticket row is loaded first and then overlaid with its price group settings.
        ' False can come from either step, and Ticket may already hold the plain row when
        ' ApplyPriceGroup fails.
        If Not FindTicket(Company, Code, MinUnit, Ticket) Then Return False
        Return Ticket.ApplyPriceGroup(PGCompany.Value, PGCode.Value)
    End Function

    ''' <summary>The ticket whose unit range (MinUnit to MaxUnit) holds Usage.</summary>
    Public Function FindTicketWithoutKey(ByVal Company As GBString, ByVal Code As GBString, ByVal Usage As Short, ByRef Ticket As GTicket) As Boolean
        If Ticket Is Nothing Then Ticket = New GTicket
        ' Both bounds are inclusive and Usage is widened to Integer for both parameters. For
        ' example, usage 5 matches a row with MinUnit 1 and MaxUnit 5.
        Return Ticket.LoadWhere("CompanyCode=? AND Code=? AND MinUnit<=? AND MaxUnit>=?", Company.Value, Code.Value, CInt(Usage), CInt(Usage))
    End Function

    Public Function FindTicketWithoutKeyInPG(ByVal PGCompany As GBString, ByVal PGCode As GBString, ByVal Company As GBString, ByVal Code As GBString, ByVal Usage As Short, ByRef Ticket As GTicket) As Boolean
        If Not FindTicketWithoutKey(Company, Code, Usage, Ticket) Then Return False
        Return Ticket.ApplyPriceGroup(PGCompany.Value, PGCode.Value)
    End Function

    Public Function FindParamTicket(ByVal PGCompany As GBString, ByVal PGCode As GBString, ByVal Company As GBString, ByVal Code As GBString, ByVal MinUnit As Short, ByRef ParamTicket As GParamTicket) As Boolean
        ' The price group's company and code come first, followed by the ticket's company, code
        ' and MinUnit.
        Return Load(ParamTicket, PGCompany.Value, PGCode.Value, Company.Value, Code.Value, MinUnit)
    End Function

    ''' <summary>The company's tickets with an external reference (WithExternalRef) or without one, by code.</summary>
    Public Function FindFirstTicketWithExternalRef(ByVal Company As GCompany, ByVal WithExternalRef As Boolean, ByRef Ticket As GTicket) As Boolean
        If Ticket Is Nothing Then Ticket = New GTicket
        ' With a reference means a non-empty ExternalRef, and without one means a NULL
        ' ExternalRef. Under SQL rules, a row holding an empty string meets neither condition.
        Dim Condition As String = If(WithExternalRef, "ExternalRef<>''", "ExternalRef IS NULL")
        ' Ordering by Code and then MinUnit keeps the unit ranges of one code together. The
        ' company is taken from the GCompany object's Code.
        Return mTickets.First(GDB.Rows("SELECT * FROM Ticket WHERE CompanyCode=? AND " & Condition & " ORDER BY Code, MinUnit", Company.Code.Value), Ticket)
    End Function

    Public Function FindNextTicketWithExternalRef(ByRef Ticket As GTicket) As Boolean
        Return mTickets.Next(Ticket)
    End Function

    Public Function FindCurrency(ByVal Company As GBString, ByVal Code As GBString, ByRef Currency As GCurrency) As Boolean
        Return Load(Currency, Company.Value, Code.Value)
    End Function

    Public Function FindCurrencyByCodeIso(ByVal CodeIso As GBString, ByRef Currency As GCurrency) As Boolean
        If Currency Is Nothing Then Currency = New GCurrency
        ' There is no company condition, so CodeIso is matched across every company.
        Return Currency.LoadWhere("CodeIso=?", CodeIso.Value)
    End Function

    Public Function FindGroup(ByVal Company As GBString, ByVal GroupType As GBString, ByVal Code As GBString, ByRef Group As GGroup) As Boolean
        Return Load(Group, Company.Value, GroupType.Value, Code.Value)
    End Function

    Public Function FindCalendar(ByVal Company As GBString, ByVal Code As GBString, ByVal CalendarType As GDeclaration.ECalendarType, ByRef Calendar As GCalendar) As Boolean
        ' The calendar type is part of the key, so one code can name one calendar of each type.
        Return Load(Calendar, Company.Value, Code.Value, CInt(CalendarType))
    End Function

    ''' <summary>The calendars of one type, of every company.</summary>
    Public Function FindAllCalendar(ByVal CalendarType As GDeclaration.ECalendarType) As GGenericCollection(Of GCalendar)
        Dim Result As New GGenericCollection(Of GCalendar)
        ' A failed ListOf gives Nothing. Any list it returns, even an empty one, is copied into a
        ' collection ordered by company and then code.
        Dim Found As List(Of GCalendar) = GDataObject.ListOf(Of GCalendar)("Type=?", "CompanyCode, Code", CInt(CalendarType))
        If Found Is Nothing Then Return Nothing
        For Each Calendar As GCalendar In Found
            Result.Add(Calendar)
        Next
        Return Result
    End Function

    Public Function FindTax(ByVal Company As GBString, ByVal Code As GBString, ByRef Tax As GTax) As Boolean
        Return Load(Tax, Company.Value, Code.Value)
    End Function

    ''' <summary>The rate of a tax on a date: the TaxPeriod row that starts last on or before it.</summary>
    Public Function FindTaxRate(ByVal Company As GBString, ByVal Code As GBString, ByVal AtDate As GBDate, ByRef Rate As GBDouble) As Boolean
        ' The rows are sorted newest first, so the first row's rate is the answer. With periods
        ' starting on day 1 and day 180, a date on day 90 takes the rate of day 1.
        Dim Found As Object = GDB.Scalar("SELECT Rate FROM TaxPeriod WHERE CompanyCode=? AND Tax_Code=? AND StartDate<=? ORDER BY StartDate DESC", Company.Value, Code.Value, AtDate.Value)
        ' When no period has started by AtDate, Error is set, False is returned and Rate is left
        ' as it was.
        If Found Is Nothing Then
            SetError("GGData", "FindTaxRate", "No rate for tax " & Code.Value)
            Return False
        End If
        ' Rate is created or overwritten only after a rate has been found.
        If Rate Is Nothing Then Rate = New GBDouble
        Rate.Value = CDbl(Found)
        Return True
    End Function

    ''' <summary>The price of a ticket of a price group, for a period type and a currency.</summary>
    Public Function FindPrice(ByVal PGCompany As GBString, ByVal PGCode As GBString, ByVal TicketCompany As GBString, ByVal TicketCode As GBString, ByVal TicketMinUnit As Short,
                              ByVal PTCompany As GBString, ByVal CalendarCode As GBString, ByVal CalendarType As GDeclaration.ECalendarType, ByVal PTCode As GBString,
                              ByVal CurrencyCompany As GBString, ByVal CurrencyCode As GBString, ByRef Price As GPrice) As Boolean
        ' The eleven key values run in this order: price group, ticket with its MinUnit, period
        ' type with its calendar and calendar type, and currency. The calendar type is converted
        ' to Integer.
        Return Load(Price, PGCompany.Value, PGCode.Value, TicketCompany.Value, TicketCode.Value, TicketMinUnit, PTCompany.Value, CalendarCode.Value, CInt(CalendarType), PTCode.Value, CurrencyCompany.Value, CurrencyCode.Value)
    End Function

    Public Function FindSupport(ByVal Company As GBString, ByVal Code As GBString, ByRef Support As GSupport) As Boolean
        Return Load(Support, Company.Value, Code.Value)
    End Function

    Public Function FindFirstSupport(ByVal Company As GBString, ByRef Support As GSupport) As Boolean
        If Support Is Nothing Then Support = New GSupport
        ' This walk uses its own cursor, mSupports, so it does not disturb a cash desk or ticket
        ' walk in progress.
        Return mSupports.First(GDB.Rows("SELECT * FROM Support WHERE CompanyCode=? ORDER BY Code", Company.Value), Support)
    End Function

    Public Function FindNextSupport(ByRef Support As GSupport) As Boolean
        ' Continues only the walk opened by FindFirstSupport.
        Return mSupports.Next(Support)
    End Function

    Public Function FindMoreInfo(ByVal Company As GBString, ByVal Code As GBString, ByRef MoreInfo As GMoreInfo) As Boolean
        Return Load(MoreInfo, Company.Value, Code.Value)
    End Function

    Public Function FindPrintingFormat(ByVal Company As GBString, ByVal Code As GBString, ByRef Format As GPrintingFormat) As Boolean
        Return Load(Format, Company.Value, Code.Value)
    End Function

    Public Function FindUnit(ByVal Company As GBString, ByVal Code As GBString, ByRef Unit As GUnit) As Boolean
        Return Load(Unit, Company.Value, Code.Value)
    End Function

    Public Function FindAccount(ByVal Company As GBString, ByVal Code As GBString, ByRef Account As GAccount) As Boolean
        Return Load(Account, Company.Value, Code.Value)
    End Function

    Public Function FindContractCustomer(ByVal Company As GBString, ByVal Code As GBString, ByRef Customer As GContractCustomer) As Boolean
        Return Load(Customer, Company.Value, Code.Value)
    End Function

    ''' <summary>The more-infos (of every company) that hold personal data; Nothing when the query fails.</summary>
    Public Function FindAllMoreInfoCodesForPersonalData() As List(Of GCodeAndCompany)
        ' Matches more-infos marked PersonalData in every company, ordered by company and then
        ' code. A failed ListOf gives Nothing.
        Dim Found As List(Of GMoreInfo) = GDataObject.ListOf(Of GMoreInfo)("PersonalData=?", "CompanyCode, Code", True)
        If Found Is Nothing Then Return Nothing
        ' GCodeAndCompany is built with the code first and the company second.
        Return Found.ConvertAll(Function(M) New GCodeAndCompany(M.Code.Value, M.CompanyCode.Value))
    End Function
End Class
