' Holds the automat's process-wide state as module members: configuration, sale and payment
' objects, mode flags, price groups and the cash-desk context that other code reads and sets
' directly. The logging helpers send everything through one trace source and keep the most recent
' error text, which GetLastError returns until ResetLastError or the next error replaces it. The
' conversion helpers pass enums across libraries by their numeric value. GetCurrentDateHour needs
' UI.CashDesk to be filled before it is called, and TraceRemoteDBConnectionStatus keeps the last
' connection state between calls so it logs only changes.
Imports GSale
Imports GData
Imports GBasic
Imports GDevice
Module GGlobal

#Region "Declaration"

    Public Enum EAutomatDomain
        DomMisc = 2
    End Enum

    Public Enum EDomMisc
        EPayment = 0
    End Enum

#End Region

#Region "Members Declaration"

    ''' <summary>
    ''' Written by LogGError and by error-level LogWarningOrError; warnings leave it unchanged.
    ''' </summary>
    Dim strLastLogErrorMsg As String

    Dim MyTrace As New GBasicCS.GTrace(GBasicCS.TraceSourceEnum.GAutomat)

    Public Cfg As New GConfigAut

    Public MMessage As New GMMessage

    ''' <summary>
    ''' IsReservation decides from the first entry only.
    ''' </summary>
    Public SaleInfos As New List(Of GSaleInfo)
    ''' <summary>
    ''' Copied into an operation's voucher by SetContractCustomerAndVoucherToSOperation, but only
    ''' when ContractCustomer is set.
    ''' </summary>
    Public NumVoucher As New GBString
    Public MyCompany As New GCompany
    Public CBPaymentType As New GPaymentType
    Public CustomerPaymentType As New GPaymentType
    Public CashPaymentType As New GPaymentType
    Public ExtensionPriceGroup As New GPriceGroup
    Public MagPriceGroup As New GPriceGroup
    Public ListMagTickets As New GCollectionString
    Public bUseTPE As Boolean
    Public bUseMonetic As Boolean
    Public bUseReload As Boolean
    Public bUseExtension As Boolean
    Public bUsePayLater As Boolean
    Public bDTAMode As Boolean
    Public bDTA370Mode As Boolean

    Public ContractCustomer As GContractCustomer
    Public bNoAccount As Boolean
    Public bNoPrint As Boolean
    Public ForcedCashDeskCode As String

    Public MDB As New GMDBDAO
    Public MTicket As New GMTicket
    Public MInit As New GInit
    Public MSale As New GSaleAutomat
    Public MagCard As New GMagCard
    Public UI As New GGUIAutomat
    Public CBPriceCategories As List(Of GPriceCategory)
    Public ReloadPriceCategories As GPriceCategory()
    Public PayLaterFilter As GData.GGroup 'price categories filter


    Public ReloadNoCheckCompany As Integer
    Public NumControlTicket As Integer
    Public SCSNumLastTicket As Integer
    Public SOpeInternalRef As Double

    Public MSCashStateControl As New GMSCashStateControl
    Public SCashStateControl As New GSCashStateControl
    Public MSCashDesk As New GMSCashDesk
    Public SCashDesk As New GSCashdesk

    Public Const SNCODE As String = "CTNUM"
    Public Const PIDCODE As String = "UPID"
    Public Const PSERNUM As String = "PSRNM"
    Public Const CARD_ISSUER As String = "ICARD"
    Public Const DATATORECEIVEFILE As String = "DataToReceive.dat"


    Public SOpeTransaction As GSOperation
    Public TCAutomat As GTransmission.GTransmissionConfig
    Public PrintSupportForExternal As GData.GPrintSupport
    Public ViewSupportForExternal As GData.GViewSupport
    Public NumPortKd As Short
    Public bKDDuoStandAlone As Boolean

    Public CurrentLanguage As GDeclaration.ELanguageAutomat

#End Region

#Region "Validity / Cleaning"

    Public ReadOnly Property GPath() As String
        Get
            Return GB.GPath
        End Get
    End Property

    Public Function GetLastError() As String
        GetLastError = strLastLogErrorMsg
    End Function

    Public Sub ResetLastError()
        strLastLogErrorMsg = ""
    End Sub

#End Region

#Region "Log"

    ''' <summary>
    ''' Builds the text from GB.Error: msg "Save", message "Failed", Info "x", ErrNumber 5, Class
    ''' "C", Method "M" and an empty System give "Save Failed &lt;x&gt; (5) &lt;C&gt; &lt;M&gt;".
    ''' </summary>
    Public Sub LogGError(ByVal msg As String)
        Dim err As GError

        ' Cleared first so an earlier message never leaks into this one.
        strLastLogErrorMsg = ""
        If msg <> "" Then
            strLastLogErrorMsg = msg & " "
        End If
        err = GB.Error
        strLastLogErrorMsg = strLastLogErrorMsg & err.message.Message
        If (err.Info <> "") Then strLastLogErrorMsg = strLastLogErrorMsg & " <" & err.Info & ">"
        If (err.System <> "") Then strLastLogErrorMsg = strLastLogErrorMsg & " " & err.System
        If (err.ErrNumber <> 0) Then strLastLogErrorMsg = strLastLogErrorMsg & " (" & CStr(err.ErrNumber) & ")"
        strLastLogErrorMsg = strLastLogErrorMsg & " <" & err.Class & "> <" & err.Method & ">"

        err = Nothing

        MyTrace.Print(GBasicCS.TraceLevel.Error, strLastLogErrorMsg)
    End Sub

    Public Sub LogWarningOrError(bError As Boolean, ByVal format As String, ByVal ParamArray params As Object())
        Dim strMessage As String
        Dim level As GBasicCS.TraceLevel
        ' Formatting runs only when parameters are given, so a plain message that contains braces
        ' is printed as is instead of throwing.
        If Not (params Is Nothing) AndAlso params.Length > 0 Then
            strMessage = String.Format(format, params)
        Else
            strMessage = format
        End If
        If bError Then
            level = GBasicCS.TraceLevel.Error
            strLastLogErrorMsg = strMessage
        Else
            level = GBasicCS.TraceLevel.Warning
        End If
        MyTrace.Print(level, strMessage)
    End Sub

    Public Sub LogError(ByVal format As String, ByVal ParamArray params As Object())
        LogWarningOrError(True, format, params)
    End Sub

    ''' <summary>
    ''' Prints msg unformatted; the ParamArray overload below hands the format and its parameters to
    ''' the trace source.
    ''' </summary>
    Public Sub Trace(ByVal level As GBasicCS.TraceLevel, ByVal msg As String)
        MyTrace.Print(level, msg)
    End Sub
    Public Sub Trace(ByVal level As GBasicCS.TraceLevel, ByVal format As String, ByVal ParamArray params As Object())
        MyTrace.Print(level, format, params)
    End Sub

#End Region

#Region "Translation"

    Public Function GetLanguageString(ByVal Language As GDeclaration.ELanguageAutomat) As String
        GetLanguageString = GD.GetLanguageString(Language)
        ' An empty string for the requested language falls back to the NoLng string.
        If GetLanguageString = "" Then GetLanguageString = GD.GetLanguageString(GData.GDeclaration.EListLanguage.NoLng)
    End Function

    Public Function ConvertLanguageToGData(ByVal lng As GDeclaration.ELanguageAutomat) As GData.GDeclaration.EListLanguage
        ' The enum is converted by its numeric value, so the members of both enums have to keep
        ' matching values.
        Return lng
    End Function


#End Region

#Region "Convert"

    Public Function ConvertPrinterTypeFromGDevice(ByVal printerType As GDevice.GDeclaration.EPrinterType) _
            As GDeclaration.EAutPrinterType
        ' Uses the same numeric-value mapping as ConvertLanguageToGData.
        Return printerType
    End Function

    Public Function ConvertTransmissionModeFromGTransmission(ByVal mode As GTransmission.GDeclaration.ECurrentTransmission) _
            As GDeclaration.ETransmissionAutomat
        Return mode
    End Function

#End Region

#Region "Date/Hour"

    ''' <summary>
    ''' Returns the current moment, or tomorrow at midnight once the time of day reaches the cash
    ''' desk's validity hour. Example: with a validity hour of 22:00, at 23:15 the result is
    ''' tomorrow 00:00, and at 21:00 it is the current moment. A validity hour of midnight turns the
    ''' switch off.
    ''' </summary>
    Public Function GetCurrentDateHour() As Date
        GetCurrentDateHour = Date.Now
        Dim dt As Date
        dt = GetTimeOfDay(UI.CashDesk.AutomatChangeValidityHour.Value)
        If dt <> #12:00:00 AM# And TimeOfDay >= dt Then GetCurrentDateHour = Today.AddDays(1)
    End Function

    ''' <summary>
    ''' Keeps only the hour, minute and second on the default date, so the result compares with
    ''' TimeOfDay, which has the same date part. Example: any date at 22:30:15 becomes 22:30:15.
    ''' </summary>
    Private Function GetTimeOfDay(ByVal dt As Date) As Date
        GetTimeOfDay = #12:00:00 AM#
        GetTimeOfDay = GetTimeOfDay.AddHours(dt.Hour)
        GetTimeOfDay = GetTimeOfDay.AddMinutes(dt.Minute)
        GetTimeOfDay = GetTimeOfDay.AddSeconds(dt.Second)
    End Function

#End Region

#Region "Tax"
    Public Sub SetContractCustomerAndVoucherToSOperation(SOpe As GSale.GSOperation)
        If Not ContractCustomer Is Nothing Then
            SOpe.ContractCustomerCode.Value = ContractCustomer.Code.Value
            SOpe.Voucher.Value = GGlobal.NumVoucher.Value
        End If
    End Sub

    ''' <summary>
    ''' Returns an empty string when the ticket is Nothing, when it has no tax code, or when the tax
    ''' is not found.
    ''' </summary>
    Public Function GetTaxFiscalId(ticket As GTicket) As String
        If ticket Is Nothing OrElse String.IsNullOrEmpty(ticket.TaxCode.Value) Then
            Return ""
        End If
        Dim tax As GTax = GDataProxy.GetTax(ticket.Tax_CompanyCode, ticket.TaxCode)
        If tax Is Nothing Then
            Return ""
        Else
            Return tax.FiscalId.Value
        End If
    End Function

#End Region

#Region "Device"

    ''' <summary>
    ''' Only ever sets flags to True, so callers initialise them and may combine several supports.
    ''' Supports on printers other than RTP01, or with other paper sources, change nothing. Example:
    ''' EPaperPathCut2 sets bFeeder2.
    ''' </summary>
    Public Sub SetFeederUsed(ByVal SSupport As GData.GPrintSupport, ByRef bFeeder1 As Boolean, ByRef bFeeder2 As Boolean, ByRef bFeederBoth As Boolean)
        If Not SSupport Is Nothing AndAlso SSupport.Printer.PrinterType.Code = GDevice.GDeclaration.EPrinterType.RTP01 Then
            Select Case SSupport.PrinterSource.Value
                Case GDevice.GDeclaration.EPaperSource.EPaperPath1, GDevice.GDeclaration.EPaperSource.EPaperPathCut1
                    bFeeder1 = True
                Case GDevice.GDeclaration.EPaperSource.EPaperPath2, GDevice.GDeclaration.EPaperSource.EPaperPathCut2
                    bFeeder2 = True
                Case GDevice.GDeclaration.EPaperSource.EPaperPath1_2, GDevice.GDeclaration.EPaperSource.EPaperPathCut1_2, _
                    GDevice.GDeclaration.EPaperSource.EPaperPath1_2_Automatic, GDevice.GDeclaration.EPaperSource.EPaperPathCut1_2_Automatic
                    bFeederBoth = True
            End Select
        End If
    End Sub

    Public Function IsReservation() As Boolean
        If SaleInfos Is Nothing OrElse SaleInfos.Count = 0 Then
            Return False
        End If
        Return SaleInfos(0).ITick.Context = GDeclaration.EContext.EContextReservation
    End Function
#End Region

#Region "Remote DB (GSale)"
    ''' <summary>
    ''' Starts True, so the first call logs only when the database is disconnected.
    ''' </summary>
    Private _oldRemoteDBConnectionStatus As Boolean = True
    Public Sub TraceRemoteDBConnectionStatus()
        Dim isConnected As Boolean = GSL.IsConnected
        If isConnected <> _oldRemoteDBConnectionStatus Then
            If Not isConnected Then
                Trace(GBasicCS.TraceLevel.Warning, "Shared database (GSale) connection error (see gsale.log/gmdb.log)")
            Else
                Trace(GBasicCS.TraceLevel.Warning, "Shared database (GSale) connection OK")
            End If
        End If
        ' Updated on every call, so each change of state is logged once.
        _oldRemoteDBConnectionStatus = isConnected
    End Sub
#End Region

#Region "Windows API"
    Public Sub Sleep(ByVal dwMilliseconds As Integer)
        System.Threading.Thread.Sleep(dwMilliseconds)
    End Sub

    ''' <summary>
    ''' Environment.TickCount wraps to negative values after about 24.9 days of uptime.
    ''' </summary>
    Public Function GetTickCount() As Integer
        Return Environment.TickCount
    End Function
#End Region

End Module

''' <summary>
''' Company and cash-desk context; CashDesk supplies the validity hour used by GetCurrentDateHour.
''' </summary>
Friend Class GGUIAutomat
#Region "Members"
    Public CompanyCode As New GBString
    Public CompanyLabel As New GBString
    Public CashDeskModel As New GCashDeskModel
    Public Cashier As New GCashier
    Public CashDesk As New GCashDesk
#End Region
End Class
