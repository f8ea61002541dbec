''' <summary>
''' Seeding of an empty main database for a sale automat that takes its catalogue from a contractor
''' (DTA): the rows the automat and the catalogue import work on before any import.
''' </summary>
Partial Public Class GGData
    Private Const FirstCode As String = "00001"

    ''' <summary>
    ''' When the database holds no company, creates one company ("00001") with its configuration
    ''' (the season of GBasic's settings, the currencies and payment types below), the main currency
    ''' of this machine's region, the presentation of each data kind, the automat's user "AUTO" and
    ''' this machine's central automat cash desk (its lock key), which sells with cash desk model
    ''' "00000": the sale profile that the first catalogue import makes (GCodeGenerator's first
    ''' cash desk model code). Then reads the configuration again. True when the database is ready.
    ''' </summary>
    Public Function InitSkibadgeDTA() As Boolean
        If NumberOfCompany() > 0 Then Return ReadConfig()
        Dim Company As New GCompany
        Company.Code.Value = FirstCode
        Company.Name.Value = FirstCode
        Dim Culture As Globalization.CultureInfo = Globalization.CultureInfo.CurrentCulture
        Dim Currency As New GCurrency With {.CurrencyPrecision = New GBDouble(0.01), .CashPrecision = New GBDouble(0.01), .Rate = New GBDouble(1)}
        Currency.CompanyCode.Value = FirstCode
        Currency.Code.Value = FirstCode
        Currency.CodeIso.Value = New Globalization.RegionInfo(If(Culture.IsNeutralCulture OrElse Culture.LCID = 127, "US", Culture.Name)).ISOCurrencySymbol
        Currency.CodeAlpha.Value = Culture.NumberFormat.CurrencySymbol
        Currency.Label.Value = Currency.CodeIso.Value
        Currency.CFormat.Value = "###,###,##0.00"
        Dim Config As New GDConfig
        Config.StartDate.Value = GBGlobal.GB.SeasonStartDate
        Config.EndDate.Value = GBGlobal.GB.SeasonEndDate
        Config.MainCurrency_CompanyCode.Value = FirstCode
        Config.MainCurrency_Code.Value = FirstCode
        Config.CashPayment_CompanyCode.Value = FirstCode
        Config.CashPayment_Code.Value = "00001"
        Config.TermPayment_CompanyCode.Value = FirstCode
        Config.TermPayment_Code.Value = "00003"
        Dim Cashier As New GCashier
        Cashier.CompanyCode.Value = FirstCode
        Cashier.Code.Value = "AUTO"
        Cashier.Name.Value = "Automat"
        Dim Desk As New GCashDesk
        Desk.CompanyCode.Value = FirstCode
        Desk.Code.Value = FirstCode
        GBGlobal.GB.LockKey(Desk.LockKey)
        Desk.Label.Value = Desk.LockKey.Value
        Desk.Central.Value = True
        Desk.TypeCode = 32
        Desk.AutomatType.Value = GDeclaration.ECashDeskAutomatType.TicketMachine
        Desk.AutomatUserCode.Value = Cashier.Code.Value
        Desk.AutomatCaskDeskModelCode.Value = "00000"
        Desk.AutomatPaymentType.Value = "00002"
        Desk.AutomatCashPaymentType.Value = "00001"
        Dim Done As Boolean = Company.AddNew() AndAlso Currency.AddNew() AndAlso Config.AddNew() AndAlso Cashier.AddNew() AndAlso Desk.AddNew()
        Dim Labels() As String = {"Cash", "Card", "Term payment"}
        For i As Integer = 0 To Labels.Length - 1
            Dim Payment As New GPaymentType
            Payment.CompanyCode.Value = FirstCode
            Payment.Code.Value = (i + 1).ToString("00000")
            Payment.Label.Value = Labels(i)
            Done = Done AndAlso Payment.AddNew()
        Next
        For Each DataType As GDeclaration.EDataType In [Enum].GetValues(GetType(GDeclaration.EDataType))
            Dim Presentation As New GDataPresentation With {.DataType = DataType, .SortOrder = GDeclaration.ESortOrder.SortKey}
            Presentation.CompanyCode.Value = FirstCode
            Done = Done AndAlso Presentation.AddNew()
        Next
        Return Done AndAlso ReadConfig()
    End Function
End Class
