' GSession holds the state of one contractor service call. Open connects the database. The
' overload that takes an authentication header also resolves the partner contract, the partner and
' the config, and throws at the first lookup that fails. The single audit log record gets the
' contract and partner codes during Open, and each AddNewAuditLog call writes it through mdb, so
' Open must come before logging and Close comes last. Flow tracing, transaction locks and partner
' request ids all read partner codes, so they need the header-based Open to have succeeded.
Imports GDta.GDeclaration
Imports GWSDTACommon
Imports System.IO
Imports System.Xml

#Region "IContractorService"
''' <summary>
''' Each batch operation takes an array of call items and returns an array of per-item errors or
''' results.
''' </summary>
Public Interface IContractorService
    Function GetProductCatalog() As GWSDTACommon.Catalog
    Function GetContractorData() As GWSDTACommon.Contractor
    Function BookOrders(ByVal OrderInformations() As OrderInformation) As OrderConfirmation()
    Function CancelItems(ByVal ItemIdentifiers() As GWSDTACommon.ItemIdentifier) As CancelationError()
    Function CancelTicketItems(ByVal TicketItemIdentifiers() As GWSDTACommon.TicketItemIdentifier) As CancelationError()
    Function BlockIdentifications(ByVal BlockIdentificationCallItems() As GWSDTACommon.BlockIdentificationCallItem) As IdentificationError()
    Function UnblockIdentifications(ByVal Identifications() As GWSDTACommon.Identification) As IdentificationError()
    Function CheckOrderConsumptionStatus(ByVal ConsumptionIdentifierList() As ConsumptionIdentifier) As ConsumptionItem()
    Function CheckOnlineStatus() As GWSDTACommon.AccessLocationItem()
    Function GetPermission(ByVal PermissionSerialNumber As String) As GWSDTACommon.Permission
    Function GetPermissions(ByVal Identification As GWSDTACommon.Identification, ByVal StartDate As Date, ByVal StartDateSpecified As Boolean, ByVal EndDate As Date, ByVal EndDateSpecified As Boolean, ByVal OnlyValidOnes As Boolean) As GWSDTACommon.Permission()
    Function BlockPermissions(ByVal BlockPermissionCallItems() As GWSDTACommon.BlockPermissionCallItem) As GWSDTACommon.PermissionError()
    Function UnblockPermissions(ByVal PermissionSerialNumbers() As String) As GWSDTACommon.PermissionError()
    Function GetVersion() As GWSDTACommon.Version

End Interface
#End Region

#Region "GSession"
Public Interface ISession
    Sub Open(ByVal Service As EContractorService)
    Sub Open(ByVal Service As EContractorService, ByVal ahv As GWSDTACommon.AuthenticationHeader)
    Sub Close()
    ReadOnly Property ControlType() As EControlType
    Sub AddNewAuditLog(ByVal severity As ELogType, ByVal ex As Exception)
End Interface

''' <summary>
''' Callers are expected to open the session, do their work, and close it so the database handle is
''' released.
''' </summary>
Public Class GSession
    Implements ISession
    Private _controlType As EControlType
    Public pc As GDta.GPartnerContract
    Public partner As GDta.GPartner
    Public mdb As GBasic.GMDB
    ''' <summary>
    ''' This one record is reused for every audit entry, so the partner and contract codes set at
    ''' login carry into all later rows.
    ''' </summary>
    Private _auditLog As New GDta.GAuditLog

    ''' <summary>
    ''' The "?" codes keep audit rows attributable even when a login fails before the contract is
    ''' found.
    ''' </summary>
    Public Sub New()
        With _auditLog
            .Contract_CompanyCode.Value = "?"
            .Contract_Code.Value = "?"
            .Partner_CompanyCode.Value = "?"
            .Partner_Code.Value = "?"
        End With
    End Sub

    Public Sub Open(ByVal Service As EContractorService) Implements ISession.Open
        _auditLog.Service = Service
        mdb = New GBasic.GMDB
        ' A failed connect throws here, before _controlType is assigned, so ControlType keeps the
        ' enum's default value.
        If Not GDta.GGDta.ConnectDB(mdb) Then Throw New Exception("Login error (init mdb failed)")
        ' Admission control is the default, and the header-based Open replaces it with the
        ' configured type.
        _controlType = EControlType.AdmissionControl
    End Sub

    Public Sub Open(ByVal Service As EContractorService, ByVal ahv As GWSDTACommon.AuthenticationHeader) Implements ISession.Open
        ' init db
        Open(Service)

        ' get partner contract
        pc = New GDta.GPartnerContract
        ' The exception message names ClientId and UserName but not the password.
        If Not pc.Find(New GBasic.GBString(ahv.ClientId), New GBasic.GBString(ahv.UserName), New GBasic.GBString(ahv.Password), mdb) Then Throw New Exception("Login error (ClientId=" & ahv.ClientId & "; UserName=" & ahv.UserName & ")")

        With _auditLog
            .Partner_CompanyCode.Value = pc.Partner_CompanyCode.Value
            .Partner_Code.Value = pc.Partner_Code.Value
            .Contract_CompanyCode.Value = pc.Contract_CompanyCode.Value
            .Contract_Code.Value = pc.Contract_Code.Value
        End With

        ' get partner
        partner = New GDta.GPartner
        ' The partner must exist because GetPartnerRequestId, used by flow logs and locks, reads
        ' its codes.
        If Not partner.Find(pc.Partner_CompanyCode, pc.Partner_Code, mdb) Then _
            Throw New Exception("Login error (partner not found)")

        ' checker
        If ahv.ContractorId <> pc.Partner_CompanyCode.Value Then _
            Throw New Exception("Login error (invalid contractorId " & ahv.ContractorId & ")")

        ' get config
        Dim config = GDataProxy.GetConfig(partner.CompanyCode.Value)
        ' When GApplication is not initialized, the config read from the database replaces
        ' whatever GDataProxy returned.
        If Not GApplication.IsInitialized Then config = GDta.GGDta.GetConfig(partner.CompanyCode, mdb)
        If config Is Nothing Then Throw New Exception("Login error (config not found)")

        ' set controlType
        _controlType = config.ACType
    End Sub

    ''' <summary>
    ''' Setting mdb to Nothing makes a second Close do nothing.
    ''' </summary>
    Public Sub Close() Implements ISession.Close
        If Not mdb Is Nothing Then
            mdb.Dispose()
            mdb = Nothing
        End If
    End Sub

    ReadOnly Property ControlType() As EControlType Implements ISession.ControlType
        Get
            Return _controlType
        End Get
    End Property

    ''' <summary>
    ''' With partner codes "C1" and "P7" and contract code "K3", the trace gets contractId "C1-P7"
    ''' and requestId "K3", and both stay "?" until a contract is found.
    ''' </summary>
    Public Sub Trace(ByVal level As ELogType, ByVal msg As String)
        Dim contractId = "?"
        If Not pc Is Nothing Then
            If pc.Partner_CompanyCode.Value <> "" Then contractId = pc.Partner_CompanyCode.Value & "-" & pc.Partner_Code.Value
        End If

        Dim requestId = "?"
        If Not pc Is Nothing Then
            If pc.Contract_Code.Value <> "" Then requestId = pc.Contract_Code.Value
        End If

        GGlobal.LogMaker.Trace(level, requestId, contractId, GetServiceName() & ": " & msg)
    End Sub

#Region "WriteFlowLog"
    Public Sub TraceFromBookerFlow(requestId As String, o As Object)
        TraceFromBookerFlow(requestId, "", o)
    End Sub

    ''' <summary>
    ''' A non-empty booker request id is appended, so "42" gives the flow id "FromBooker-42".
    ''' </summary>
    Public Sub TraceFromBookerFlow(requestId As String, bookerRequestId As String, o As Object)
        Dim flowId = "FromBooker"
        If Not String.IsNullOrEmpty(bookerRequestId) Then flowId &= "-" & bookerRequestId
        TraceFlow(requestId, flowId, o)
    End Sub

    Public Sub TraceToBookerFlow(requestId As String, o As Object)
        TraceToBookerFlow(requestId, "", o)
    End Sub

    Public Sub TraceToBookerFlow(requestId As String, bookerRequestId As String, o As Object)
        Dim flowId = "ToBooker"
        If Not String.IsNullOrEmpty(bookerRequestId) Then flowId &= "-" & bookerRequestId
        TraceFlow(requestId, flowId, o)
    End Sub

    Public Sub TraceFromVendorFlow(requestId As String, o As Object)
        TraceFlow(requestId, "FromVendor", o)
    End Sub

    Public Sub TraceToVendorFlow(requestId As String, o As Object)
        TraceFlow(requestId, "ToVendor", o)
    End Sub

    Private Sub TraceFlow(requestId As String, flowId As String, o As Object)
        ' Serialization is skipped entirely when flow logging is off.
        If GGlobal.LogMaker.IsFlowLog Then TraceFlow(requestId, flowId, Serialize(o))
    End Sub

    ''' <summary>
    ''' The file name joins the flow id with the current timestamp in database format, so each write
    ''' gets its own log file per flow direction.
    ''' </summary>
    Private Sub TraceFlow(requestId As String, flowId As String, msg As String)
        ' get file name
        Dim file = flowId & "-" & New GBasic.GBDate().DateTimeFormatStringDB & ".log"

        ' write log
        GGlobal.LogMaker.WriteFlow(GetServiceName, GetPartnerRequestId(requestId), file, msg)
    End Sub
#End Region

#Region "Audit Log"
    ''' <summary>
    ''' Each call overwrites LogType and State on the shared record and then adds it as a new row
    ''' through mdb.
    ''' </summary>
    Public Sub AddNewAuditLog(ByVal severity As ELogType, ByVal state As String)
        ' trace only
        Me.Trace(severity, state)

        ' save auditlog
        With _auditLog
            .LogType = severity
            .State.Value = state
            .AddNew(mdb, True)
        End With
    End Sub

    Public Sub AddNewAuditLog(ByVal severity As ELogType, ByVal ex As Exception) Implements ISession.AddNewAuditLog
        AddNewAuditLog(severity, "", ex)
    End Sub

    ''' <summary>
    ''' The trace gets the full ex.ToString, while the stored state keeps only ex.Message; state
    ''' "Book" with message "x" stores "Book : x", and an empty state stores just "x".
    ''' </summary>
    Public Sub AddNewAuditLog(ByVal severity As ELogType, ByVal state As String, ByVal ex As Exception)
        ' trace only
        Me.Trace(severity, state & IIf(state = "", "", " : ") & ex.ToString)

        ' save auditlog
        With _auditLog
            .LogType = severity
            .State.Value = state & IIf(state = "", "", " : ") & ex.Message
            .AddNew(mdb, True)
        End With
    End Sub
#End Region

#Region "Synchronizer"
    ''' <summary>
    ''' The lock key combines the service name, the partner codes and the transaction id, so the
    ''' same id from another partner or service takes a separate lock; on a failed lock a warning
    ''' row is written and False is returned.
    ''' </summary>
    Public Function LockTransaction(ByVal transactionId As String) As Boolean
        Dim globalId = GetGlobalTransactionId(transactionId)
        Dim ret = GSynchronizer.Lock(globalId)
        If Not ret Then AddNewAuditLog(ELogType.Warning, GLogMaker.GetStateWithId("Transaction already locked", transactionId))
        Return ret
    End Function

    ''' <summary>
    ''' This must use the same transaction id as LockTransaction so that it produces the same global
    ''' key.
    ''' </summary>
    Public Sub UnlockTransaction(ByVal transactionId As String)
        Dim globalId = GetGlobalTransactionId(transactionId)
        GSynchronizer.Unlock(globalId)
    End Sub

    Private Function GetGlobalTransactionId(ByVal requestId As String) As String
        Return GetServiceName() & "-" & GetPartnerRequestId(requestId)
    End Function
#End Region

#Region "Auxs"
    Private Function GetPartnerRequestId(ByVal requestId As String) As String
        ' Partner "C1"/"P7" with request "R9" gives "C1-P7-R9"; partner must already be set by
        ' Open.
        Return partner.CompanyCode.Value & "-" & partner.Code.Value & "-" & requestId
    End Function

    Private Function GetServiceName() As String
        ' The first character of the enum member name is dropped, so a member named "xBooking"
        ' becomes "Booking".
        Return [Enum].GetName(GetType(EContractorService), _auditLog.Service).Substring(1)
    End Function

    ''' <summary>
    ''' XmlSerializer is built for the runtime type of obj, so derived objects serialize with their
    ''' own members.
    ''' </summary>
    Private Function Serialize(ByVal obj As Object) As String
        ' init memory stream
        Dim ms As New MemoryStream
        Dim xtw As New XmlTextWriter(ms, System.Text.Encoding.UTF8)

        Try
            ' seriaze the object
            Dim sr As New System.Xml.Serialization.XmlSerializer(obj.GetType)
            sr.Serialize(xtw, obj)

            ' convert to string with utf-8
            ms = xtw.BaseStream
            ' Decoding with UTF8Encoding keeps the byte-order mark the writer emitted, which Asc
            ' reports as 63, so the next step strips it.
            Dim ret = (New System.Text.UTF8Encoding).GetString(ms.ToArray)

            ' get rid of first char (read xml with ?)
            If Asc(Left(ret, 1)) = 63 Then ret = Mid(ret, 2)

            ' return
            Return ret
        Catch ex As Exception
            ' Any failure, including a Nothing object, yields an empty message instead of letting
            ' tracing throw.
            Return ""
        End Try
    End Function
#End Region
End Class
#End Region
