Imports GDevice.GDeclaration
Imports GData

''' <summary>
''' Holds one price group for a given context, plus its ticket code strings and a set of caution
''' tickets keyed by support code. Both constructors fill the caution set last, because LoadCautions
''' reads _priceGroup.
''' </summary>
Public Class GPriceCategory
    Private _context As GDeclaration.EContext
    Private _kcview As ReadKCView
    Private _priceGroup As GData.GPriceGroup
    ''' <summary>
    ''' Each entry is a string that GetProduct splits into a ticket code and a usage. Entries are
    ''' read with 1-based indexes. The field may be Nothing when the second constructor is given
    ''' Nothing.
    ''' </summary>
    Private _tickets As GBasic.GCollectionString
    ''' <summary>
    ''' This initial instance is always replaced by the one LoadCautions builds during construction.
    ''' </summary>
    Private _collCautions As GCollectionGTicket = New GCollectionGTicket

    ' general init: kcview and tickets are optionals
    Friend Sub New(ByVal context As GDeclaration.EContext, ByVal kcview As ReadKCView, _
        ByVal priceGroup As GData.GPriceGroup)
        _context = context
        _kcview = kcview
        _priceGroup = priceGroup

        _tickets = New GBasic.GCollectionString
        ' lecture des tickets de la categorie de prix (chaine de caractere simple)
        If Not GGlobal.MTicket.LoadTickets(_priceGroup, _tickets) Then
            ' A failed load swaps in a fresh empty collection, so any partly filled entries are
            ' dropped and GetProductsCount returns 0.
            _tickets = New GBasic.GCollectionString
        End If

        LoadCautions()
    End Sub
    Friend Sub New(ByVal context As GDeclaration.EContext, ByVal kcview As ReadKCView, _
            ByVal priceGroup As GData.GPriceGroup, _
            ByVal tickets As GBasic.GCollectionString)
        _context = context
        _kcview = kcview
        _priceGroup = priceGroup
        ' The caller's collection is kept as given, without a copy. Nothing is allowed:
        ' GetProductsCount then returns 0 and GetProduct returns Nothing.
        _tickets = tickets

        LoadCautions()
    End Sub

    Private Sub LoadCautions()
        _collCautions = New GCollectionGTicket

        ' Cautions are only built when the context's underlying value is zero. For any other
        ' context the set stays empty and GetCaution always yields Nothing.
        If Context = 0 Then
            ' supports du CashOnTerminal
            Dim aSupports() As GData.GPrintSupport = GData.GPrintSupport.GetSupports(GDevice.GDeclaration.SupportTypeEnum.SupportCashOnTerminal)
            For i As Integer = 0 To aSupports.Length - 1
                Dim pSup As GData.GPrintSupport = aSupports(i)

                ' Cash-on-terminal supports without a ticket code are skipped. So are supports
                ' whose ticket is not found in this price group, so the set can hold fewer entries
                ' than there are supports.
                If pSup.Support.Ticket_Code.Value <> "" Then
                    Dim PKGTicket As New GData.GTicket
                    If UpgradeSupport.GD.FindTicketInPG(_priceGroup.CompanyCode, _priceGroup.Code, pSup.Support.Ticket_CompanyCode,
                                    pSup.Support.Ticket_Code, pSup.Support.Ticket_MinUnit.Value, PKGTicket) = True Then
                        _collCautions.Add(PKGTicket, pSup.Support.Code.Value)
                    End If
                End If
            Next
        End If
    End Sub

    Friend Function GetCaution(SSupportCode As String) As GData.GTicket
        ' If the support code is not a key, the failing lookup is swallowed and the function falls
        ' through to its default, returning Nothing.
        On Error Resume Next
        Return _collCautions(SSupportCode)
    End Function

    ''' <summary>
    ''' Reload is always true. Extension and PayLater are true only when the read view holds a data
    ''' carrier. Those two contexts dereference _kcview, so they need a non-null view even though
    ''' the constructors accept one as optional.
    ''' </summary>
    Friend ReadOnly Property IsReloadExtensionPayLater() As Boolean
        Get
            Select Case _context
                Case GDeclaration.EContext.EContextReload
                    Return True

                Case GDeclaration.EContext.EContextExtension, GDeclaration.EContext.EContextPayLater
                    If _kcview.ReadStatus.DataCarrier Is Nothing = False Then
                        Return True
                    Else
                        Return False
                    End If

                Case Else
                    Return False
            End Select
        End Get
    End Property

    Friend ReadOnly Property KCView() As ReadKCView
        Get
            Return _kcview
        End Get
    End Property

    Public ReadOnly Property Context() As GDeclaration.EContext
        Get
            Return _context
        End Get
    End Property

    Public ReadOnly Property Code() As String
        Get
            Return _priceGroup.Code.Value
        End Get
    End Property

    Public ReadOnly Property CompanyCode() As String
        Get
            Return _priceGroup.CompanyCode.Value
        End Get
    End Property
    Public ReadOnly Property Label() As String
        Get
            Return _priceGroup.Label.Value
        End Get
    End Property
    Public ReadOnly Property SortOrder() As Long
        Get
            Return _priceGroup.SortOrder
        End Get
    End Property

    Public Function FindILabel(lang As ELanguageAutomat) As String
        Dim pilabel As GData.GPILabel
        pilabel = GData.GPriceGroup.FindBestLabel(_priceGroup, GGlobal.ConvertLanguageToGData(lang))
        Return pilabel.Label
    End Function

    Public Function GetProductsCount() As Integer
        If _tickets Is Nothing Then Return 0

        Return _tickets.Count
    End Function

    ''' <summary>
    ''' Callers pass a zero-based index that is shifted onto the 1-based collection, so index 0
    ''' reads _tickets(1). Each failure returns Nothing: a bad index (logged), a ticket missing from
    ''' the price group for the UI company (logged), or a failed Init (traced with the last error).
    ''' </summary>
    Public Function GetProduct(index As Integer) As GTicketInfo
        If _tickets Is Nothing Then Return Nothing

        ' On affecte un index relatif [+1], commence a 1
        Dim STicketCode As String
        Try
            STicketCode = _tickets(index + 1)
        Catch e As Exception
            ' can throw error because index is too big
            GGlobal.LogError("GPriceCategory.GetProduct - Index out of range: " & index)
            Return Nothing
        End Try

        Dim TicketCode As New GBasic.GBString
        Dim ticketUsage As Short

        ' The stored string is parsed into code and usage, and both are used for the price-group
        ' lookup below.
        Dim tkuse As New GBasic.GTicketCodeUsage("", STicketCode)
        TicketCode.Value = tkuse.Code
        ticketUsage = tkuse.Usage
        tkuse = Nothing

        Dim ticket As New GData.GTicket
        If UpgradeSupport.GD.FindTicketWithoutKeyInPG(_priceGroup.CompanyCode, _priceGroup.Code, GGlobal.UI.CompanyCode, TicketCode, ticketUsage, ticket) = False Then
            Dim eltName As String = "<" & _priceGroup.Code.Value & "> <" & STicketCode & ">"
            GGlobal.LogGError("Error FindTicketWithoutKeyInPG " & eltName)
            Return Nothing
        End If

        Dim obj As New GTicketInfo(Me, _priceGroup, ticket, ticketUsage)
        ' The second number is Count - 1, the last valid zero-based index. For example, index 2 of
        ' 5 tickets prints "2/4".
        Dim infoMsg As String = String.Format("GetProduct {0}/{1} - {2} - {3}", index, _tickets.Count - 1, Context.ToString(), obj.PriceGroupTicketId)
        If obj.Init() = False Then
            GGlobal.Trace(GBasicCS.TraceLevel.trcl_Activity, infoMsg & " : ERROR " & GGlobal.GetLastError())
            Return Nothing
        Else
            GGlobal.Trace(GBasicCS.TraceLevel.trcl_Activity, infoMsg & " OK")
            Return obj
        End If
    End Function

    Public Overrides Function ToString() As String
        Return Label
    End Function
End Class

''' <summary>
''' Reads a keycard in one of two ways: through a reader on a configured serial port, or through an
''' external view support's reader. Either way the outcome is wrapped in a CheckKCView status.
''' </summary>
Friend Class GReload

    Private Shared Function GetReadingUnits() As GKDLibCS.ReadingUnit
        ' In duo standalone mode only reading unit B is polled; otherwise all units are polled.
        If GGlobal.bKDDuoStandAlone Then
            Return GKDLibCS.ReadingUnit.ReadingUnitB
        Else
            Return GKDLibCS.ReadingUnit.ReadingUnitAll
        End If
    End Function

    Public Shared Function CheckKC() As CheckKCView
        ' A configured port takes priority over the external view support. When neither is set,
        ' the result is KeyDetectorNotFound without touching any device.
        If GGlobal.NumPortKd > 0 Then
            Return ReadKCDirect()
        ElseIf GGlobal.ViewSupportForExternal Is Nothing = False Then
            Return ReadKCTsk(GGlobal.ViewSupportForExternal)
        Else
            Return New CheckKCView(CheckKCStatus.KeyDetectorNotFound)
        End If
    End Function

    Private Shared Function ReadKCDirect() As CheckKCView
        ' NumPortKd counts from 1, so it is reduced by one for the port enum; a setting of 1
        ' becomes port value 0. The link runs at 19200 baud.
        Dim driver As New GKDLibCS.BLLKDLib(CType(GGlobal.NumPortKd - 1, GKDLibCS.KDLibPort), 19200)
        Dim datacarrier As GKDLibCS.RFDataCarrier


        Try
            driver.Connect()
        Catch ex As Exception
            ' The Using block is not entered yet, so a failed Connect must dispose the driver
            ' here.
            driver.Dispose()
            Return New CheckKCView(CheckKCStatus.CommunicationDeviceError, ex.Message)
        End Try

        Dim ReadingUnits As GKDLibCS.ReadingUnit = GetReadingUnits()
        ' Using disposes the driver on every exit path, including the early returns inside the
        ' Catch blocks.
        Using driver
            Try
                'On lit le support RF
                datacarrier = driver.ReadDataCarrier(ReadingUnits, GSDControl.GAccessControl.GetBllReadFlags())

            Catch ex As GKDLibCS.BLLException
                ' A missing carrier is reported as NoKeycard. Any other driver error means a card
                ' was present but could not be read. Non-driver exceptions map to DeviceNotReady.
                If ex.BllError = GKDLibCS.KDLibError.BLLErrorNoDataCarrier Then
                    Return New CheckKCView(CheckKCStatus.NoKeycard)
                Else
                    Return New CheckKCView(CheckKCStatus.UnreadableKeycard, ex.Message)
                End If

            Catch ex As Exception
                Return New CheckKCView(CheckKCStatus.DeviceNotReady, ex.Message)
            End Try
        End Using

        ' This line is reached only after a successful read, because every Catch branch returns,
        ' so datacarrier is always assigned here.
        Return New CheckKCView(datacarrier)
    End Function

    Public Shared Function ReadKCTsk(ByVal viewSupport As GData.GViewSupport) As CheckKCView
        Dim rd As GDevice.GReader = viewSupport.Reader
        ' Each call installs a new driver instance on the reader, replacing whatever driver it
        ' held before.
        rd.ReaderDriver = New GDrvPReader.GGDrvPReader

        If rd.ReaderDriver.Init(rd) = False Then
            Return New CheckKCView(CheckKCStatus.InvalidOperation, "ReaderDriver.Init failed")
        End If

        Dim readerPermission As GSDControl.IReaderPermission = rd.ReaderDriver
        Dim readPermission As GSDControl.IReaderPermission.ReadPermissionData = GACPermission.GGACPermission.ReadPermissions(readerPermission, _
            GGlobal.UI.CompanyCode.Value, viewSupport.ReaderSource.Value, False)
        ' The read permission session is ended straight after the read, before its result is
        ' examined, so it is closed on every outcome.
        readerPermission.EndReadPermission(GDevice.GDeclaration.EPaperSource.EPaperSourceNone)

        ' A failed read means no card. A read that succeeded but left an error text means an
        ' unreadable card. Only a read with no error text is a success.
        If readPermission.ReadedOk = False Then
            Return New CheckKCView(CheckKCStatus.NoKeycard, readPermission.ErrorStatus)
        End If

        If String.IsNullOrEmpty(readPermission.ErrorStatus) = False Then
            Return New CheckKCView(CheckKCStatus.UnreadableKeycard, readPermission.ErrorStatus)
        End If

        Return New CheckKCView(readPermission)
    End Function

End Class

''' <summary>
''' Plain container with no logic. Its fields keep their defaults (Nothing or False) until a caller
''' sets them.
''' </summary>
Friend Class GReloadTicket
    Public TicketCode As String
    Public ACSkiTicket As GSDControl.GACSkiTicket
    Public ACSkiCustomerType As GSDControl.GACSkiCustomerType
    Public ACSkiValidity As GSDControl.GACSkiValidity
    Public bKeepFixedData As Boolean
    Public bFreeTime As Boolean
End Class
