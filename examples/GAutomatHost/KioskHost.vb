''' <summary>
''' An example kiosk program: it drives the sale automat as a kiosk does, in the order the
''' automat's comments give, and prints what the automat answers.
'''   GAutomatHost &lt;cash desk&gt; sale    init, open the shift, one customer buying two products
'''                                    paid cash (issued, recorded, fiscal receipt), a product
'''                                    out of its calendar refused, close the shift
'''   GAutomatHost &lt;cash desk&gt; cards   the same start, then a key card read, reloaded, extended
'''                                    and its pay-later account reloaded, a magnetic card sale,
'''                                    a CRM order picked up, an unknown reservation number
'''   GAutomatHost &lt;cash desk&gt; dta     the same start (a DTA access control), then the
'''                                    contractor's notifications, a DTA reservation picked up
'''                                    and a day pass sold at the contractor's price
'''   GAutomatHost - setup &lt;file&gt;, GAutomatHost - channel: see KioskSetup
''' </summary>
Module KioskHost
    Private Aut As New GAut
    Private Fiscal As SkiData.FiscalDevices.IFiscalDevice
    Private Cfg As New GConfigAutomat

    Function Main(ByVal args As String()) As Integer
        If args.Length < 2 Then
            Console.WriteLine("usage: GAutomatHost <cash desk> sale|cards|dta, GAutomatHost - setup <catalogue file>, GAutomatHost - channel")
            Return 2
        End If
        Try
            If args(1) = "setup" Then KioskSetup.Run(args(2)) : Return 0
            If args(1) = "channel" Then KioskSetup.ShowChannel() : Return 0
            Aut.SetSpecialFlags(args(0), False, False, False)
            Check(Aut.Init(False, True, Cfg), "Init")
            Console.WriteLine("init: cash desk {0}, season {1}, languages {2}", Aut.GetCashDeskCode(), Aut.GetSeasonCode(), Cfg.Languages.Length)
            If args(1) = "cards" Then Check(Aut.InitPrivilegeCards(True, True), "InitPrivilegeCards")
            Check(Aut.OpenCashDesk(), "OpenCashDesk")
            Fiscal = Aut.GetFiscalDeviceFromG7Config()
            Check(Aut.FiscalDeviceOpenShift(Fiscal), "FiscalDeviceOpenShift")
            Console.WriteLine("shift open")
            Select Case args(1)
                Case "sale" : CustomerSale()
                Case "cards" : CardSales()
                Case "dta" : DTASales()
            End Select
            CloseShift()
            Return 0
        Catch ex As ApplicationException
            Console.WriteLine("FAILED: " & ex.Message)
            Return 1
        End Try
    End Function

    Private Sub Check(ByVal ok As Boolean, ByVal what As String)
        If Not ok Then Throw New ApplicationException(what & ": " & Aut.GetLastError())
    End Sub

    Private Sub CloseShift()
        Dim turnOver, b2b As Decimal
        Aut.GetCashDeskAmount(turnOver, b2b)
        Console.WriteLine("shift: {0} tickets printed, {1} products, turnover {2}", Aut.GetNumberOfPrintedTickets(), Aut.GetNumberOfProducts(), Aut.FormatCurr(turnOver))
        Check(Aut.StopCashDesk(), "StopCashDesk")
        Check(Aut.FiscalDeviceCloseShift(Fiscal), "FiscalDeviceCloseShift")
        Check(Aut.FiscalDeviceEndOfDay(Fiscal), "FiscalDeviceEndOfDay")
        Console.WriteLine("shift closed")
    End Sub

    ''' <summary>
    ''' The products of the categories, with their prices (links included) for today.
    ''' </summary>
    Private Function Catalogue(ByVal categories As GPriceCategory()) As List(Of GTicketInfo)
        Dim products As New List(Of GTicketInfo)
        If categories Is Nothing Then Return products
        For Each cat As GPriceCategory In categories
            Console.WriteLine("category {0} '{1}': {2} products", cat.Code, cat.FindILabel(ELanguageAutomat.en), cat.GetProductsCount())
            For i As Integer = 0 To cat.GetProductsCount() - 1
                Dim product As GTicketInfo = cat.GetProduct(i)
                If product Is Nothing Then Continue For
                Dim withLinks, unit As Decimal
                If product.GetPriceWithLinkTickets(Now, 1, withLinks, unit) Then
                    Console.WriteLine("  {0} '{1}' {2}: {3} (with additional products {4})", product.TicketCode, product.GetProductLabel(ELanguageAutomat.en),
                        product.GetValidityLabel(ELanguageAutomat.en), Aut.FormatCurr(unit), Aut.FormatCurr(withLinks))
                    products.Add(product)
                Else
                    Console.WriteLine("  {0}: no price ({1})", product.TicketCode, Aut.GetLastError())
                End If
            Next
        Next
        Return products
    End Function

    ''' <summary>
    ''' Puts the products in the basket (quantity 1 each), shows the totals, issues them, then
    ''' records the sale paid cash and prints the fiscal receipt.
    ''' </summary>
    Private Sub Sell(ByVal products As IEnumerable(Of GTicketInfo))
        Check(Aut.CheckCalendar(), "CheckCalendar")
        For Each product As GTicketInfo In products
            Dim sale As GSaleInfo = product.PrepareSale()
            Check(sale IsNot Nothing AndAlso sale.ValidateSale(1, ""), "basket " & product.TicketCode)
        Next
        Pay()
        Aut.EndSale()
    End Sub

    Private Sub Pay(Optional ByVal reservation As Boolean = False)
        Dim count As Short, cash, customer As Decimal
        Aut.GetInfoTransaction(True, count, cash, customer)
        Console.WriteLine("basket: {0} tickets, {1} to pay, {2} on account, VAT {3}", count, Aut.FormatCurr(cash), Aut.FormatCurr(customer), Aut.FormatCurr(Aut.GetVATAmount(True, False)))
        For Each sale As GSaleInfo In Aut.GetSaleOperations()
            Dim state As EStatePrintTicket = sale.StartIssuing()
            Dim wait As Integer = 0
            While state = EStatePrintTicket.EPrintingInProgress AndAlso wait < 300
                state = sale.UpdateIssuing()
                wait += 1
            End While
            Dim main As GSaleOpeMain = sale.GetStatusMainProduct()
            Console.WriteLine("issued {0}: {1}, tickets {2}{3}", main.ProductCode, state, String.Join(",", Array.ConvertAll(main.TicketNumbers, Function(n) CStr(n))),
                If(main.UTIDs Is Nothing, "", ", media " & String.Join(",", main.UTIDs)))
            If state = EStatePrintTicket.EPrintingError Then Console.WriteLine("  error {0}: {1}", sale.GetPrintErrorDetail().ErrorCode, Aut.GetLastError())
        Next
        Dim transaction As Integer
        Check(Aut.WriteTransactionEx(EWriteTransactionMode.EWTM_Cash, "CASH" & vbLf & Aut.FormatCurr(cash), Nothing, transaction), "WriteTransactionEx")
        Console.WriteLine("transaction {0} recorded", transaction)
        ' A direct sale with a DTA access control (dynamic pricing) is the contractor's order too.
        If Cfg.DynamicPricingMode AndAlso Not reservation Then Check(Aut.CreateOrder(transaction), "CreateOrder")
        Check(Aut.FiscalDeviceWriteReceipt(Fiscal, False), "FiscalDeviceWriteReceipt")
    End Sub

    Private Sub CustomerSale()
        Check(Aut.InitSale(), "InitSale")
        Dim products As List(Of GTicketInfo) = Catalogue(Aut.GetPriceCategoriesFromContext(EContext.EContextCB))
        Dim onSale As List(Of GTicketInfo) = products.FindAll(Function(p) p.IsTicketOKForSale(Now, Now))
        For Each p As GTicketInfo In products.FindAll(Function(x) Not onSale.Contains(x))
            Console.WriteLine("not on sale now: {0}", p.TicketCode)
        Next
        Check(onSale.Count >= 2, "two products on sale")
        Sell(onSale.GetRange(0, 2))
    End Sub

    Private Sub CardSales()
        ' A key card on the key detector: its permissions, then a reload of it.
        Check(Aut.InitSale(), "InitSale")
        Dim kc As ReadKCView = Aut.ReadKC(ELanguageAutomat.en)
        Console.WriteLine("key card: {0}, reload {1}, {2} extendable, pay-later {3}", kc.ReadStatus.Status, kc.ReloadStatus, kc.NumberOfExtendablePermissions, kc.PaylaterStatus)
        For Each p As GPermission In kc.Permissions
            Console.WriteLine("  permission {0} '{1}' to {2:yyyy-MM-dd}", p.TicketCode, p.TicketLabel, p.EndValidity)
        Next
        ' The product of the card's first permission, or the reload context's first one when the card holds none.
        Dim reload As List(Of GTicketInfo) = If(kc.CanReload, Catalogue(Aut.GetPriceCategoriesFromContext(EContext.EContextReload)), New List(Of GTicketInfo))
        reload = If(kc.Permissions.Length > 0, reload.FindAll(Function(p) p.TicketCode = kc.Permissions(0).TicketCode), reload.GetRange(0, Math.Min(1, reload.Count)))
        If reload.Count > 0 Then Sell(reload) Else Console.WriteLine("nothing to reload") : Aut.EndSale()

        Check(Aut.InitSale(), "InitSale")
        kc = Aut.ReadKC(ELanguageAutomat.en)
        Dim extension As List(Of GTicketInfo) = Catalogue(kc.GetExtensionPriceCategories())
        If extension.Count > 0 Then Sell(extension.GetRange(0, 1)) Else Aut.EndSale()

        Check(Aut.InitSale(), "InitSale")
        kc = Aut.ReadKC(ELanguageAutomat.en)
        If kc.GetPayLaterPriceCategory() IsNot Nothing Then
            Console.WriteLine("pay-later: credit {0}, to reload {1}", kc.PayLaterCurrentCredit, kc.PayLaterCreditToBeReloaded)
            Sell(Catalogue({kc.GetPayLaterPriceCategory()}))
        Else
            Aut.EndSale()
        End If

        ' A magnetic privilege card: its sale, the card updated and written.
        Check(Aut.InitSale(), "InitSale")
        Dim info As New GCardInfo, err As String = ""
        Dim mag As ECheckMagCard = Aut.CheckMagCard(ELanguageAutomat.en, "", info, Now, err)
        Console.WriteLine("privilege card: {0} {1} number {2}, {3} of {4} taken", mag, err, info.CardNumber, info.CardTotQuantity, info.MaxQuantity)
        If mag = ECheckMagCard.EMC_OK Then
            Dim magProducts As List(Of GTicketInfo) = Catalogue(Aut.GetPriceCategoriesFromContext(EContext.EContextMagn))
            For Each product As GTicketInfo In magProducts.FindAll(Function(p) p.TicketCode = "DAY")
                Check(product.PrepareSale().ValidateSale(1, ""), "basket " & product.TicketCode)
            Next
            Dim track As String = "", swallow As Boolean
            Check(Aut.UpdateMagCard(track, True, swallow), "UpdateMagCard")
            Console.WriteLine("privilege card track: {0} (swallow {1})", track, swallow)
            Pay()
            Check(Aut.WriteKeyCard(), "WriteKeyCard")
            Aut.EndSale()
        Else
            Aut.EndSale()
        End If

        Reservation(EReservationNumberType.WebShopReservationNumber, "WEB-1")
        Console.WriteLine("reservation NOPE: {0}", Aut.GetReservations(EReservationNumberType.WebShopReservationNumber, "NOPE"))
    End Sub

    ''' <summary>
    ''' The contractor's reservation picked up, then a day pass sold at the contractor's price
    ''' (its order sent to the contractor).
    ''' </summary>
    Private Sub DTASales()
        Dim news As GetNotificationsAnswer = Aut.GetNotifications(Today, ELanguageAutomat.en)
        Console.WriteLine("notifications: {0}", news.Result)
        If news.Notifications IsNot Nothing Then
            For Each n As GNotification In news.Notifications
                Console.WriteLine("  {0} {1}: {2}", n.Severity, n.Name, n.Description)
            Next
        End If
        Reservation(EReservationNumberType.DTAReservationNumber, "DTA-1")
        Check(Aut.InitSale(), "InitSale")
        Sell(Catalogue(Aut.GetPriceCategoriesFromContext(EContext.EContextCB)).FindAll(Function(p) p.TicketCode = "DDAY"))
        Console.WriteLine("reservation DTA-1 again: {0}", Aut.GetReservations(EReservationNumberType.DTAReservationNumber, "DTA-1"))
    End Sub

    Private Sub Reservation(ByVal type As EReservationNumberType, ByVal number As String)
        Check(Aut.InitSale(), "InitSale")
        Dim status As GetReservationsStatus = Aut.GetReservations(type, number)
        Console.WriteLine("reservation {0}: {1}, {2} products", number, status, Aut.GetSaleOperations().Length)
        If status = GetReservationsStatus.Success Then Pay(True)
        Aut.EndSale()
    End Sub
End Module
