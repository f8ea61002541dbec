' Wraps the sale automat's operations in one class whose methods mostly delegate to shared state
' and services held in GGlobal, GDTA, GCRMOrder, GSL and GGC. A sale starts with reading a card or
' barcode (ReadKC, ReadBarcode) or fetching reservations. WriteTransactionEx then picks the
' payment type, writes the transaction, finishes DTA or CRM reservation work and clears the sale
' list through ResetSaleOperations. The transaction code it hands back feeds CreateOrder, and
' FiscalDeviceWriteReceipt rebuilds that same last transaction from stored operations for a fiscal
' device. The no-accounting flag set by SetSpecialFlags makes the order, cash-desk amount,
' counting and fiscal-device methods return neutral results instead of touching stored data or
' devices.
Imports System.Collections.Generic
Imports GBasic.GDeclaration
Imports GBasic.GRegistry
Imports GDevice.GDeclaration
Imports GADataImport
Imports GData.GDeclaration
Imports GSale.GDeclaration
Imports GSDControl

''' <summary>
''' Keeps no fields of its own; every call reads or changes shared globals, so the order of calls
''' (Init, OpenCashDesk, a sale, WriteTransactionEx, CreateOrder) matters more than the instance.
''' </summary>
Public Class GAut
    Public Function CheckKC() As CheckKCView
        Return GReload.CheckKC()
    End Function

    Public Function ReadKC(ByVal lang As ELanguageAutomat) As ReadKCView
        Return ReadKC(lang, GGlobal.GetCurrentDateHour())
    End Function

    ''' <summary>
    ''' The language is stored globally before any check, so it stays set even when the result is an
    ''' error view. There are three outcomes: InvalidOperation when no access control is active,
    ''' KeyDetectorNotFound when there is neither a key detector port nor an external support view,
    ''' and otherwise a real check through GReload.CheckKC.
    ''' </summary>
    Public Function ReadKC(ByVal lang As ELanguageAutomat, ByVal datetimeCheckValid As Date) As ReadKCView
        GGlobal.CurrentLanguage = lang

        If GAccessControl.CurrentAccessControl Is Nothing Then
            Return New ReadKCView(New CheckKCView(CheckKCStatus.InvalidOperation), datetimeCheckValid)
        Else
            ' Either source is enough: a port number above zero, or an external support view, lets
            ' the card check go ahead.
            If GGlobal.NumPortKd > 0 Or GGlobal.ViewSupportForExternal IsNot Nothing Then
                Return New ReadKCView(GReload.CheckKC(), datetimeCheckValid)
            Else
                Return New ReadKCView(New CheckKCView(CheckKCStatus.KeyDetectorNotFound), datetimeCheckValid)
            End If
        End If
    End Function

    Public Function ReadBarcode(ByVal barcode As String, ByVal lang As ELanguageAutomat) As ReadKCView
        Return ReadBarcode(barcode, lang, GGlobal.GetCurrentDateHour())
    End Function

    ''' <summary>
    ''' Unlike ReadKC, no key detector is needed here; only an active access control is required,
    ''' and the barcode text itself is passed into the view.
    ''' </summary>
    Public Function ReadBarcode(ByVal barcode As String, ByVal lang As ELanguageAutomat, ByVal datetimeCheckValid As Date) As ReadKCView
        GGlobal.CurrentLanguage = lang

        If GAccessControl.CurrentAccessControl Is Nothing Then
            Return New ReadKCView(New CheckKCView(CheckKCStatus.InvalidOperation), datetimeCheckValid)
        Else
            Return New ReadKCView(barcode, datetimeCheckValid)
        End If
    End Function

    ''' <summary>
    ''' The previous sale list, voucher number, contract customer and orders are cleared before
    ''' looking up reservations, so a lookup always starts a fresh sale. DTA mode uses the
    ''' reservation type, while the CRM path only uses the number.
    ''' </summary>
    Public Function GetReservations(ByVal type As EReservationNumberType, ByVal reservationNumber As String) As GetReservationsStatus
        ResetSaleOperations()
        If GGlobal.bDTAMode Then
            Return GDTA.GetReservations(type, reservationNumber)
        Else
            Return GCRMOrder.GetReservations(reservationNumber)
        End If
    End Function

    ''' <summary>
    ''' The cash desk code and both flags are always overwritten. When no-accounting is turned on, a
    ''' new GSOperation replaces the current transaction object, so later transaction codes come
    ''' from that fresh object.
    ''' </summary>
    Public Sub SetSpecialFlags(ByVal CashDeskCode As String, ByVal bNoPrinting As Boolean, ByVal bNoAccounting As Boolean, ByVal _NoMoreUsed As Boolean)
        GGlobal.ForcedCashDeskCode = CashDeskCode
        GGlobal.bNoPrint = bNoPrinting
        GGlobal.bNoAccount = bNoAccounting
        If GGlobal.bNoAccount Then
            GGlobal.SOpeTransaction = New GSale.GSOperation()
        End If
    End Sub


    Public Sub SetTrace(ByVal bOn As Boolean)
        ' The main automat never changes the traces
    End Sub

    ''' <summary>
    ''' The payment-terminal flag is stored before MInit.Init runs, so initialisation can already
    ''' see it; the result is MInit's result.
    ''' </summary>
    Public Function Init(ByVal bPhoto As Boolean, ByVal bPaymentTerminalOrCoin As Boolean, ByVal ConfigAutomat As GConfigAutomat) As Boolean
        GGlobal.bUseTPE = bPaymentTerminalOrCoin
        Return GGlobal.MInit.Init(ConfigAutomat)
    End Function

    ''' <summary>
    ''' Returns True whatever GetConfigAutomat does, so callers cannot detect a failure from the
    ''' return value.
    ''' </summary>
    Public Function GetConfig(ByVal ConfigAutomat As GConfigAutomat) As Boolean
        GGlobal.Cfg.GetConfigAutomat(ConfigAutomat)
        Return True
    End Function

    Public Function InitPrivilegeCards(ByVal bUseMagneticCard As Boolean, ByVal bUseKeycard As Boolean) As Boolean
        ' With neither card kind requested, nothing is initialised and the call counts as success.
        If Not (bUseMagneticCard Or bUseKeycard) Then
            Return True
        End If

        Return GGlobal.MagCard.Init(bUseMagneticCard, bUseKeycard)
    End Function

    Public Function InitSale() As Boolean
        Return GGlobal.MInit.InitSale()
    End Function

    Public Sub EndSale()
        GGlobal.MInit.EndSale()
    End Sub

    Public Function GetLastError() As String
        Return GGlobal.GetLastError()
    End Function

    Public Sub GetSizePhoto(ByRef width As Short, ByRef height As Short)
        ' Fixed values, independent of the configuration passed to Init.
        width = 210
        height = 240
    End Sub

    Public Function ReadG7Version() As String
        Dim registry As New GRegistry()
        ' Starts as an empty string, which is what the caller gets back if ReadString does not set
        ' a value.
        Dim version As String = ""
        registry.Init(HKEY_REGISTRY.HKEY_USERS, ".Default\Software\Ixnorel\Installation")
        registry.ReadString("Version", version)
        Return version
    End Function

    Public Function FormatCurr(ByVal value As Decimal) As String
        ' The Decimal is converted to Double because the currency formatter takes a Double.
        Return GD.MainCurrency.FormatCurr(CDbl(value))
    End Function

    Public Function GetGPath() As String
        Return GB.GPath
    End Function

    Public Function GetCashDeskCode() As String
        Return GGlobal.UI.CashDesk.Code.Value
    End Function

    Public Function CheckCalendar() As Boolean
        Return GGlobal.MInit.CheckCalendar()
    End Function

    Public Function GetSeasonCode() As String
        Return GB.ActiveSeasonCode
    End Function

    ''' <summary>
    ''' All three feeder flags are reset first, then set only from supports whose printer is of the
    ''' continuous type. Several flags can end up True when several supports exist. The returned
    ''' type always comes from the first support, whatever the loop found. Example: a first support
    ''' that is continuous with an Upper source and a second one that is continuous with a Lower
    ''' source gives bFeeder1 = True, bFeeder2 = True and the type of the first support's printer.
    ''' </summary>
    Public Function GetPrinterTypeEx(ByRef bFeeder1 As Boolean, ByRef bFeeder2 As Boolean, ByRef bFeederBoth As Boolean) As EAutPrinterType
        bFeeder1 = False
        bFeeder2 = False
        bFeederBoth = False
        Dim printSupports() As GData.GPrintSupport = GData.GPrintSupport.GetSupports(GDevice.GDeclaration.SupportTypeEnum.All)
        If printSupports Is Nothing OrElse printSupports.Length = 0 Then
            ' No printer has been defined => do not use
            Return EAutPrinterType.EPTNone
        End If

        ' Check if one of the supports is a continuous form printer
        For Each other As GData.GPrintSupport In printSupports
            If other.Printer.PrinterTypeCode = EPrinterType.Ptr_Continuous Then
                ' Automatic and Manual sources set no flag; Tractor counts as feeder 1,
                ' Sheetfeeder as feeder 2, and Custom1 as both.
                Select Case other.PrinterSource.Value
                    Case EPaperSource.Automatic, EPaperSource.Manual
                        ' do nothing

                    Case EPaperSource.Upper, EPaperSource.Tractor
                        bFeeder1 = True

                    Case EPaperSource.Lower, EPaperSource.Sheetfeeder
                        bFeeder2 = True

                    Case EPaperSource.Both, EPaperSource.Custom1
                        bFeederBoth = True

                End Select
            End If
        Next

        Return GGlobal.ConvertPrinterTypeFromGDevice(printSupports(0).Printer.PrinterType.Code)
    End Function

    Public Function GetPrinterType() As EAutPrinterType
        ' Same lookup as GetPrinterTypeEx, with the feeder flags thrown away.
        Dim bFeeder1 As Boolean, bFeeder2 As Boolean, bFeederBoth As Boolean
        Return GetPrinterTypeEx(bFeeder1, bFeeder2, bFeederBoth)
    End Function

    Public Function GetCashDeskKey() As String
        Dim key As New GBString()
        ' A failed lock gives an empty string rather than an error.
        If GB.LockKey(key) = False Then
            Return ""
        End If

        Return key.Value
    End Function

    ''' <summary>
    ''' Walks every cash desk of the current company and keeps the codes of those whose type code is
    ''' 32. The Do...Loop While form makes the first record found be tested before FindNextCashDesk
    ''' moves on. When no cash desk is found the result is an empty array, not Nothing.
    ''' </summary>
    Public Function FindAutomatCashDesks() As String()
        Dim list As New List(Of String)
        Dim cashDesk As New GData.GCashDesk()
        If GD.FindFirstCashDesk(GGlobal.UI.CompanyCode, cashDesk) Then
            Do
                If cashDesk.TypeCodeIs(32) Then
                    list.Add(cashDesk.Code.Value)
                End If
            Loop While GD.FindNextCashDesk(cashDesk)
        End If

        Return list.ToArray()
    End Function

    Public Function GetConfigTransmission() As ETransmissionAutomat
        ' Without a transmission object the mode is reported as none instead of failing.
        If GGlobal.TCAutomat Is Nothing Then
            Return ETransmissionAutomat.ECTNone
        Else
            Return GGlobal.ConvertTransmissionModeFromGTransmission(GGlobal.TCAutomat.Current)
        End If
    End Function

    ''' <summary>
    ''' Returns True only when the data-to-receive file in the WorkTrans folder exists and is not
    ''' empty. If it is missing or empty, or any error jumps to the label, the function ends without
    ''' assigning a result and so returns the Boolean default False.
    ''' </summary>
    Public Function IsDataToReceive() As Boolean
        On Error GoTo Err_IsModeReceived

        '+++++++++++++++++++++++++++++++++ To be used only with Automat +++++++
        '++++++++++++++++++++++++ Data to receive (from GatewayCash stores) ++++++
        'CAN BE USED EVEN IF IN STAND ALONE MODE

        Dim FileName As String = GGlobal.GPath + "\WorkTrans\" + GGlobal.DATATORECEIVEFILE

        ' Dir$ returns an empty string when the file does not exist, so FileLen is only called on
        ' an existing file.
        If Dir$(FileName) <> "" Then
            If FileLen(FileName) <> 0 Then
                Return True
            End If
        End If

Err_IsModeReceived:
    End Function

    ''' <summary>
    ''' The card check, update and key card write all go straight to the shared MagCard object that
    ''' InitPrivilegeCards set up.
    ''' </summary>
    Public Function CheckMagCard(ByVal lang As ELanguageAutomat, ByVal strTrack As String, ByVal CardInfo As GCardInfo, ByVal DateVal As Date, ByRef strError As String) As ECheckMagCard
        Return GGlobal.MagCard.CheckMagCard(lang, strTrack, CardInfo, DateVal, strError)
    End Function

    Public Function UpdateMagCard(ByRef strTrack As String, ByVal bTicketSold As Boolean, ByRef bSwallowCard As Boolean) As Boolean
        Return GGlobal.MagCard.UpdateMagCard(strTrack, bTicketSold, bSwallowCard)
    End Function

    Public Function WriteKeyCard() As Boolean
        Return GGlobal.MagCard.WriteKeyCard()
    End Function

    ''' <summary>
    ''' Callers must handle Nothing, which comes back for an unset card-payment list and for any
    ''' context not listed.
    ''' </summary>
    Public Function GetPriceCategoriesFromContext(ByVal context As EContext) As GPriceCategory()
        Select Case context
            Case EContext.EContextCB
                If GGlobal.CBPriceCategories Is Nothing Then
                    Return Nothing
                End If

                ' ToArray gives the caller a copy, so changing the returned array leaves the
                ' stored list untouched.
                Return GGlobal.CBPriceCategories.ToArray()

            Case EContext.EContextMagn
                ' Builds a single category on the fly from the magnetic price group and ticket
                ' list; the ReadKCView cast only chooses the constructor overload that takes no
                ' card view.
                Dim array(0) As GPriceCategory
                array(0) = New GPriceCategory(EContext.EContextMagn, CType(Nothing, ReadKCView), GGlobal.MagPriceGroup, GGlobal.ListMagTickets)
                Return array

            Case EContext.EContextReload
                ' Returned as stored, so the caller shares this array with the global state.
                Return GGlobal.ReloadPriceCategories

            Case Else
                Return Nothing

        End Select
    End Function

    ''' <summary>
    ''' Only the count and amounts are requested here; the VAT outputs are passed as Nothing. The
    ''' Double results are rounded to the main currency's precision while being turned into Decimal.
    ''' </summary>
    Public Sub GetInfoTransaction(ByVal bSold As Boolean, ByRef NbTickets As Short, ByRef CashAmount As Decimal, ByRef CustomerAmount As Decimal)
        Dim CashAmountDbl As Double, CustomerAmountDbl As Double
        GGlobal.MSale.GetInfoTransaction(bSold, False, NbTickets, CashAmountDbl, CustomerAmountDbl, Nothing, Nothing)
        CashAmount = GD.MainCurrency.RoundCurrencyPrecision_Decimal(CashAmountDbl)
        CustomerAmount = GD.MainCurrency.RoundCurrencyPrecision_Decimal(CustomerAmountDbl)
    End Sub

    Public Function GetVATAmount(ByVal bSold As Boolean, ByVal bCustomer As Boolean) As Decimal
        Dim VATCashAmount As Double, VATCustomerAmount As Double
        ' In DTA mode the customer VAT is always 0 and the cash VAT comes from the DTA order.
        ' Otherwise the transaction info call fills only the two VAT outputs, and one of them is
        ' chosen and rounded to the main currency's precision.
        If GGlobal.bDTAMode Then
            If bCustomer Then
                Return 0
            Else
                Return GDTA.CalculateOrderTaxAmount()
            End If
        Else
            GGlobal.MSale.GetInfoTransaction(bSold, False, 0, Nothing, Nothing, VATCashAmount, VATCustomerAmount)
            Dim VATAmount As Double
            If bCustomer Then
                VATAmount = VATCustomerAmount
            Else
                VATAmount = VATCashAmount
            End If
            Return GD.MainCurrency.RoundCurrencyPrecision_Decimal(VATAmount)
        End If
    End Function

    Public Function WriteTransactionEx(ByVal mode As EWriteTransactionMode, ByVal receipt As String) As Boolean
        ' No card issuer is passed here, and the transaction code is given as a literal, so the
        ' code produced by the write is not returned to the caller of this overload.
        Return WriteTransactionEx(mode, receipt, Nothing, 0)
    End Function

    ''' <summary>
    ''' An empty sale returns True without writing or resetting anything. The issuing status is read
    ''' before the write and before ResetSaleOperations clears the list. Any failing step returns
    ''' False at once and skips the final reset, so the sale list stays as it was.
    ''' </summary>
    Public Function WriteTransactionEx(ByVal mode As EWriteTransactionMode, ByVal receipt As String, ByVal cardIssuer As String, ByRef transactionCode As Integer) As Boolean
        If GGlobal.SaleInfos.Count = 0 Then
            ' Nothing in this sale
            Return True
        End If
        Dim reservation As Boolean = GGlobal.IsReservation()
        Dim issuingDoneWithoutErrors As Boolean = CheckIssuingDoneWithoutErrors()

        Dim type As GData.GPaymentType
        ' Payment type choice: for a reservation, DTA mode uses the card payment type; in CRM
        ' mode, a contract customer with internet term payment uses the customer type, and any
        ' other customer uses the CRM order type. For a direct sale, cash mode uses the cash type,
        ' and every other mode uses the card type.
        If reservation Then
            If GGlobal.bDTAMode Then
                type = GGlobal.CBPaymentType
            Else
                If GGlobal.ContractCustomer IsNot Nothing AndAlso GGlobal.ContractCustomer.TermPaymentForInternet.Value Then
                    type = GGlobal.CustomerPaymentType
                Else
                    type = GCRMOrder.CRMPaymentType
                End If
            End If
        Else
            If mode = EWriteTransactionMode.EWTM_Cash Then
                type = GGlobal.CashPaymentType
            Else
                type = GGlobal.CBPaymentType
            End If
        End If

        If Not GGlobal.MSale.WriteTransaction(type, receipt, cardIssuer) Then
            Return False
        End If

        ' After the write, the code of the written transaction is one below
        ' SOpeTransaction.TransactionCode; FiscalDeviceWriteReceipt uses the same derivation.
        ' Example: a counter of 1043 after the write hands back 1042 to the caller, who passes it
        ' to CreateOrder.
        transactionCode = GGlobal.SOpeTransaction.TransactionCode - 1

        ' Only direct DTA sales prepare an order here; DTA reservations are finished in the block
        ' below instead.
        If GGlobal.bDTAMode And Not reservation Then
            If Not GDTA.PrepareOrder(transactionCode, cardIssuer) Then
                Return False
            End If
        End If

        If reservation Then
            If GGlobal.bDTAMode Then
                ' DTA
                GDTA.UpdateBarcodeId()
                ' The barcode id is updated in every case, but the reserved order is committed
                ' only when every sale line was issued with no printing error.
                If issuingDoneWithoutErrors Then
                    If Not GDTA.CommitReservedOrder() Then
                        Return False
                    End If
                End If
            Else
                ' CRM
                If Not GCRMOrder.UpdateReservedOrder() Then
                    Return False
                End If
            End If
        End If

        ' Clearing happens only after every earlier step succeeded.
        ResetSaleOperations()

        Return True
    End Function

    ''' <summary>
    ''' A sale line passes when nothing was printed or printing went OK; any other status fails the
    ''' whole sale. An empty sale list counts as done without errors.
    ''' </summary>
    Private Function CheckIssuingDoneWithoutErrors() As Boolean
        For Each s As GSaleInfo In GetSaleOperations()
            Select Case s.IssuingStatus
                Case EStatePrintTicket.EprintingNone, EStatePrintTicket.EPrintingOK
                Case Else
                    Return False
            End Select
        Next
        Return True
    End Function


    ''' <summary>
    ''' Expects the transaction code handed back by WriteTransactionEx. In no-accounting mode
    ''' nothing is closed and the call reports success.
    ''' </summary>
    Public Function CreateOrder(ByVal transactionCode As Integer) As Boolean
        If GGlobal.bNoAccount Then
            Return True
        End If
        Return GDTA.CloseTransaction(transactionCode)
    End Function

    Public Function GetSaleOperations() As GSaleInfo()
        ' Returns a snapshot array, so later changes to the shared list do not show up in it.
        Return GGlobal.SaleInfos.ToArray()
    End Function

    Public Function GetB2BCode() As String
        If GGlobal.ContractCustomer Is Nothing Then
            Return String.Empty
        Else
            Return GGlobal.ContractCustomer.Code.Value
        End If
    End Function

    ''' <summary>
    ''' A fresh list is assigned rather than the old one being cleared, so arrays taken earlier from
    ''' GetSaleOperations keep their contents. The voucher number, contract customer, CRM client and
    ''' CRM order are cleared along with it.
    ''' </summary>
    Public Sub ResetSaleOperations()
        GGlobal.SaleInfos = New List(Of GSaleInfo)()
        GGlobal.NumVoucher.Value = ""
        GGlobal.ContractCustomer = Nothing
        GGC.Client = Nothing
        GCRMOrder.CRMOrder = Nothing
    End Sub

    Public Function CheckOnlineServer() As Boolean
        ' Check if connection to the online server is OK
        If GAccessControl.CurrentAccessControl Is Nothing OrElse
            Not GAccessControl.CurrentAccessControl.IsAccessControlFeatureSupported(GAccessControl.AccessControlFeaturesEnum.Activations) Then
            ' With no access control, or one without the Activations feature, there is nothing to
            ' check and the call reports success.
            Return True
        End If

        Dim val As ValidationView = GAccessControl.CurrentAccessControl.CheckOnlineServer(GGlobal.MyCompany.Code.Value)
        ' On failure the server's own error message is logged before False is returned.
        If val.Value = False Then
            GGlobal.LogError("CheckOnlineServer: " & val.ErrorMessage)
            Return False
        Else
            Return True
        End If
    End Function

    Public Function CheckConnectionRemoteDB() As Boolean
        ' The connection status is traced both before and after the test, so the log shows whether
        ' the test changed it.
        GGlobal.TraceRemoteDBConnectionStatus()

        ' A connection already marked as down fails at once, without running a test.
        If Not GSL.IsConnected Then
            GGlobal.LogError("CheckConnectionRemoteDB: not connected")
            Return False
        End If

        ' The test's own result is ignored; success is judged only from IsConnected read again
        ' afterwards.
        GSL.TestConnection(True)

        GGlobal.TraceRemoteDBConnectionStatus()
        If Not GSL.IsConnected Then
            GGlobal.LogGError("CheckConnectionRemoteDB")
            Return False
        End If

        Return True
    End Function


    Public Function ReconnectRemoteDB() As Boolean
        ' The outcome is always traced at warning level, success or not, before being returned.
        Dim bRes As Boolean = GSL.Reconnect()
        GGlobal.Trace(GBasicCS.TraceLevel.Warning, "ReconnectRemoteDB: " & bRes)
        GGlobal.TraceRemoteDBConnectionStatus()
        Return bRes
    End Function

    Public Function CheckConnectionCRM() As Boolean
        Dim bTestOK As Boolean
        If Not GGC.IsConnected Then
            GGlobal.LogError("CheckConnectionCRM: not connected")
            Return False
        End If

        ' Unlike the remote database check, success here comes from the test's return value.
        bTestOK = GGC.TestConnection(True)
        If Not bTestOK Then
            GGlobal.LogGError("CheckConnectionCRM")
            Return False
        End If

        Return True
    End Function

    Public Function ReconnectCRM() As Boolean
        ' The company configuration is reloaded only when reconnection succeeds. The result is the
        ' connection state afterwards, not any value from Reconnect itself.
        GGC.Reconnect()
        If GGC.IsConnected Then
            GGC.CConfig.Find(GGlobal.UI.CompanyCode)
        End If
        Return (GGC.IsConnected)
    End Function

    Public Function OpenCashDesk() As Boolean
        Return GGlobal.MSale.OpenCashDesk()
    End Function

    Public Function IsCashDeskNotClosed() As Boolean
        Return GGlobal.MSale.IsCashDeskNotClosed()
    End Function

    Public Function StopCashDesk() As Boolean
        Return GGlobal.MSale.StopCashDesk()
    End Function

    Public Sub GetCashDeskAmount(ByRef TurnOver As Decimal, ByRef B2BAmount As Decimal)
        ' In no-accounting mode both totals are reported as zero without querying the cash desk.
        If GGlobal.bNoAccount Then
            TurnOver = 0
            B2BAmount = 0
            Return
        End If

        Dim CashAmount As Double, CustomerAmount As Double
        GGlobal.MSale.GetCashDeskAmount(CashAmount, CustomerAmount)
        ' Both totals are rounded to the main currency's precision while being converted from
        ' Double to Decimal.
        TurnOver = GD.MainCurrency.RoundCurrencyPrecision_Decimal(CashAmount)
        B2BAmount = GD.MainCurrency.RoundCurrencyPrecision_Decimal(CustomerAmount)
    End Sub

    ''' <summary>
    ''' Counts tickets as the inclusive range between the first and last ticket numbers of the cash
    ''' state. Example: first 100 and last 149 give 149 - 100 + 1 = 50. A failed query or any row
    ''' count other than one gives 0, and so does no-accounting mode.
    ''' </summary>
    Public Function GetNumberOfPrintedTickets() As Integer
        If GGlobal.bNoAccount Then
            Return 0
        End If

        Dim SQL As String
        Dim FromTicket As Integer, ToTicket As Integer
        SQL = "SELECT NumFirstTicket, NumLastTicket FROM SCashState"
        Dim rs As DAO.Recordset = Nothing
        Dim ReadCount As Integer, Res As Boolean
        Res = GSL.ExecuteQueryWithResult(SQL, rs, ReadCount)
        If Res AndAlso ReadCount = 1 Then
            FromTicket = CInt(rs.Fields("NumFirstTicket").Value)
            ToTicket = CInt(rs.Fields("NumLastTicket").Value)
            Return ToTicket - FromTicket + 1
        End If
        Return 0
    End Function

    Public Function GetNumberOfProducts() As Integer
        If GGlobal.bNoAccount Then
            Return 0
        End If

        Dim SQL As String
        ' Sums the quantity over sales, rebates, sold reservations and held items only. The enum
        ' values are put into the SQL as integers.
        SQL = "SELECT Sum(Quantity) as Qty " +
              "FROM SOperation " +
              "WHERE OperationType IN (" & CInt(EOperationType.IT_Sale) & "," &
                CInt(EOperationType.IT_Rebate) & "," &
                CInt(EOperationType.IT_ReservationSold) & "," &
                CInt(EOperationType.IT_ToHold) &
                ")"

        Dim rs As DAO.Recordset = Nothing
        Dim ReadCount As Integer, Res As Boolean
        Res = GSL.ExecuteQueryWithResult(SQL, rs, ReadCount)
        If Res AndAlso ReadCount = 1 Then
            ' SUM yields NULL when no operation matches, which is reported as 0.
            If IsDBNull(rs.Fields("Qty").Value) Then
                Return 0
            Else
                Return CInt(rs.Fields("Qty").Value)
            End If
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Rebuilds the last written transaction for the fiscal device in a fixed order:
    ''' OpenTransaction, one AddItem per sale operation, one AddPayment per payment, then
    ''' CloseTransaction. The first device step that fails logs an error and returns False without
    ''' calling the later steps. Any exception is logged in full and also gives False. A missing
    ''' device or no-accounting mode reports success.
    ''' </summary>
    Public Function FiscalDeviceWriteReceipt(ByVal fiscalDevice As SkiData.FiscalDevices.IFiscalDevice, ByVal isDuplicate As Boolean) As Boolean
        If GGlobal.bNoAccount Or fiscalDevice Is Nothing Then
            Return True
        End If
        Try
            ' Same derivation as in WriteTransactionEx, so this must run after that write and
            ' before another transaction is written.
            Dim transactionCode As Integer = GGlobal.SOpeTransaction.TransactionCode - 1

            Dim lsSOpe As New List(Of GSale.GSOperation)
            GSL.SCashState.FindAllSOperationsFromTransactionEx(transactionCode, GSale.GDeclaration.FindFirstSOperationFromTransactionModeEnum.EarlyFirst, lsSOpe)

            Dim lsSOpePayments As New List(Of GSale.GSOperation)
            GSL.SCashState.FindAllPaymentOperationsFromTransaction(transactionCode, lsSOpePayments)

            Dim contact As SkiData.FiscalDevices.Contact = Nothing
            Dim s1 As GSale.GSOperation = New GSale.GSOperation()
            GSL.FindSOperationTransaction(transactionCode, s1)
            ' A contact is attached only when the transaction header names a contract customer;
            ' its last field is always an empty string.
            If Not String.IsNullOrEmpty(s1.ContractCustomerCode.Value) Then
                Dim contractCustomer As GData.GContractCustomer = GData.GDataProxy.GetContractCustomer(s1.CompanyCode, s1.ContractCustomerCode)
                contact = New SkiData.FiscalDevices.Contact(contractCustomer.Name.Value, contractCustomer.Address1.Value,
                                                            contractCustomer.Address2.Value, contractCustomer.Town.Value,
                                                            contractCustomer.PostCode.Value, contractCustomer.Country.Value, "")
            End If
            Dim transactionData As New SkiData.FiscalDevices.TransactionData(s1.OperationDate.Value, s1.Voucher.Value, contact, isDuplicate, s1.InternalRef.ToString())

            If Not fiscalDevice.OpenTransaction(transactionData).MethodSuccessful Then
                GGlobal.LogError("FiscalDeviceError: OpenTransaction failed")
                Return False
            End If

            For Each s2 As GSale.GSOperation In lsSOpe
                Dim skiTaxId As String = ""
                Dim description As String = s2.Label.Value
                ' When the ticket is found, its label replaces the operation label. Its tax's
                ' fiscal id is used only when a tax code is set and the tax is found; otherwise
                ' the tax id stays empty.
                Dim ticket As GData.GTicket = GData.GDataProxy.GetTicket(New GBasic.GCodeAndCompany(s2.PriceGroupCode.Value, s2.CompanyCode.Value), New GBasic.GTicketCodeUsage(s2.CompanyCode.Value, s2.TicketCode.Value, s2.Usage))
                If ticket IsNot Nothing Then
                    description = ticket.Label.Value
                    Dim tax As New GData.GTax()
                    If Not String.IsNullOrEmpty(ticket.TaxCode.Value) AndAlso GD.FindTax(ticket.Tax_CompanyCode, ticket.TaxCode, tax) Then
                        skiTaxId = tax.FiscalId.Value
                    End If
                End If

                Dim quantity As Integer = s2.Quantity
                Dim amount As Decimal = CDec(s2.Amount.Value)

                ' Example: a cancelled line with quantity 2 and amount 30 is sent as -2 and -30.
                If GSL.IsCancelOperation(s2.OperationType) Then
                    ' Inverse quantity and amount for a void item
                    quantity = -quantity
                    amount = -amount
                End If

                Dim discount As New SkiData.FiscalDevices.Discount(0, "")
                ' The array is sized from the absolute quantity, so a void of -2 still gets two
                ' slots. A quantity of 0 gives an upper bound of -1, which is an empty array.
                Dim serialNumbers(Math.Abs(quantity) - 1) As String
                For i As Integer = 0 To serialNumbers.Length - 1
                    serialNumbers(i) = ""
                Next

                Dim lsSSaleMoreInfo As List(Of GSale.GSSaleMoreInfo) = Nothing
                s2.FindAllSSaleMoreInfos(lsSSaleMoreInfo, False, New GBasic.GBString("CTNUM"), 0)
                If lsSSaleMoreInfo IsNot Nothing Then
                    For Each saleMoreInfo As GSale.GSSaleMoreInfo In lsSSaleMoreInfo
                        ' Serial numbers are placed by their 1-based order number: NumOrder 1
                        ' fills slot 0, and an order number beyond the quantity, such as 3 for a
                        ' quantity of 2, is skipped.
                        Dim index As Integer = saleMoreInfo.NumOrder - 1
                        If index >= 0 And index < serialNumbers.Length Then
                            serialNumbers(index) = saleMoreInfo.Info.Value
                        End If
                    Next
                End If
                ' The item code joins the ticket code with the numeric usage. Example: ticket code
                ' AD with usage 2 gives AD2. The unit price comes from TicketPrice, while the
                ' total uses the possibly negated amount.
                Dim skiItem As New SkiData.FiscalDevices.SkiItem(s2.InternalRef.ToString(), s2.TicketCode.Value & CStr(CInt(s2.Usage)), description, "", New Decimal(s2.TicketPrice.Value), amount, skiTaxId, SkiData.FiscalDevices.ItemType.Ticket, discount, serialNumbers)

                If Not fiscalDevice.AddItem(skiItem).MethodSuccessful Then
                    GGlobal.LogError("FiscalDeviceError: AddItem failed")
                    Return False
                End If
            Next

            For Each s3 As GSale.GSOperation In lsSOpePayments
                Dim paymentDescription As String = s3.Amountlabel.Value
                Dim paymentType As GData.GPaymentType = GData.GDataProxy.GetPaymentType(s3.CompanyCode, s3.PaymentTypeCode)
                If paymentType IsNot Nothing Then
                    paymentDescription = paymentType.Label.Value
                End If
                Dim type As SkiData.FiscalDevices.PaymentType
                ' Codes are compared in order, cash first, then the configured term payment, then
                ' the card type; any other code is sent as Other.
                If s3.PaymentTypeCode.Value = GGlobal.CashPaymentType.Code.Value Then
                    type = SkiData.FiscalDevices.PaymentType.Cash
                ElseIf s3.PaymentTypeCode.Value = GD.GDConfig.TermPayment_Code.Value Then
                    type = SkiData.FiscalDevices.PaymentType.CustomerCredit
                ElseIf s3.PaymentTypeCode.Value = GGlobal.CBPaymentType.Code.Value Then
                    type = SkiData.FiscalDevices.PaymentType.CreditOrDebitCart
                Else
                    type = SkiData.FiscalDevices.PaymentType.Other
                End If
                Dim foreignCurrencyAmount As SkiData.FiscalDevices.ForeignCurrencyAmount = Nothing
                Dim currency As New GData.GCurrency()

                ' A foreign amount is sent only when the payment currency differs from the main
                ' one, is found, and has an ISO code.
                If s3.CurrencyCode.Value <> s3.MainCurrencyCode.Value AndAlso GD.FindCurrency(s3.CompanyCode, s3.CurrencyCode, currency) Then
                    If currency.CodeIso.Value <> "" Then
                        foreignCurrencyAmount = New SkiData.FiscalDevices.ForeignCurrencyAmount(CDec(s3.CurrencyAmount.Value), currency.CodeIso.Value)
                    End If
                End If

                ' The amount sent to the device is the payment amount plus its difference value.
                Dim payment As New SkiData.FiscalDevices.Payment(CDec(s3.Amount.Value + s3.Difference.Value), type, s3.PaymentTypeCode.Value, paymentDescription, foreignCurrencyAmount, 0D)

                If Not fiscalDevice.AddPayment(payment).MethodSuccessful Then
                    GGlobal.LogError("FiscalDeviceError: AddPayment failed")
                    Return False
                End If
            Next

            If Not fiscalDevice.CloseTransaction().MethodSuccessful Then
                GGlobal.LogError("FiscalDeviceError: CloseTransaction failed")
                Return False
            End If
        Catch ex As Exception
            GGlobal.LogError("FiscalDeviceError: " & ex.ToString())
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Requires the cash state to be connected, which OpenCashDesk provides; no-accounting mode or
    ''' a missing device is checked first and reports success. A device without shift support also
    ''' counts as success. The cashier comes from the current user together with the cash state's
    ''' internal reference.
    ''' </summary>
    Public Function FiscalDeviceOpenShift(ByVal fiscalDevice As SkiData.FiscalDevices.IFiscalDevice) As Boolean
        If GGlobal.bNoAccount Or fiscalDevice Is Nothing Then
            Return True
        End If


        If Not GSL.IsSCashStateConnected() Then
            GGlobal.LogError("FiscalDeviceError: Cash Desk is not opened: please call OpenCashDesk")
            Return False
        End If

        Dim shiftDevice As SkiData.FiscalDevices.IShift = TryCast(fiscalDevice, SkiData.FiscalDevices.IShift)
        If shiftDevice Is Nothing Then
            Return True
        End If

        Dim cashier As New SkiData.FiscalDevices.Cashier(GGlobal.UI.Cashier.Name.Value, GGlobal.UI.Cashier.Code.Value, GSL.SCashState.InternalRef.Value)
        If Not shiftDevice.OpenShift(cashier).MethodSuccessful Then
            GGlobal.LogError("FiscalDeviceError: OpenShift failed!")
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Unlike opening, closing a shift does not check that the cash state is connected.
    ''' </summary>
    Public Function FiscalDeviceCloseShift(ByVal fiscalDevice As SkiData.FiscalDevices.IFiscalDevice) As Boolean
        If GGlobal.bNoAccount Or fiscalDevice Is Nothing Then
            Return True
        End If

        Dim shiftDevice As SkiData.FiscalDevices.IShift = TryCast(fiscalDevice, SkiData.FiscalDevices.IShift)
        If shiftDevice Is Nothing Then
            Return True
        End If

        If Not shiftDevice.CloseShift().MethodSuccessful Then
            GGlobal.LogError("FiscalDeviceError: CloseShift failed!")
            Return False
        End If

        Return True
    End Function

    Public Function FiscalDeviceEndOfDay(ByVal fiscalDevice As SkiData.FiscalDevices.IFiscalDevice) As Boolean
        If GGlobal.bNoAccount Or fiscalDevice Is Nothing Then
            Return True
        End If

        ' Called on any device; shift support is not required for the end of day.
        If Not fiscalDevice.EndOfDay().MethodSuccessful Then
            GGlobal.LogError("FiscalDeviceError: EndOfDay failed!")
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Nothing here pairs with the fiscal methods above, which treat a missing device as success.
    ''' </summary>
    Public Function GetFiscalDeviceFromG7Config() As SkiData.FiscalDevices.IFiscalDevice
        If GDev.FiscalDevice Is Nothing Then
            Return Nothing
        Else
            Return GDev.FiscalDevice.Adapter
        End If
    End Function

    Public Function GetNotifications(ByVal timestamp As Date, ByVal lang As ELanguageAutomat) As GetNotificationsAnswer
        ' Pure pass-through: the timestamp and language go straight to GDTA.
        Return GDTA.GetNotifications(timestamp, lang)
    End Function
End Class
