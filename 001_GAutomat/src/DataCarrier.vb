Imports GSDControl
Imports GKDLibCS
Imports GAutomat.UpgradeSupport
Imports GTransmission

''' <summary>
''' Provides the result of the check of a user keycard
''' </summary>
Public Class ReadKCView
    ''' <summary>
    ''' Filled only by LoadPermissions. The Permissions property returns a copy, so callers cannot
    ''' add to or remove from this list.
    ''' </summary>
    Private _permissions As List(Of GPermission)
    Private _kcview As CheckKCView

    Private _reloadStatus As ReloadStatusEnum
    Private _isNoLongerValid As Boolean

    ''' <summary>
    ''' Only ever set to True, never reset. CheckPermissions reads it for the DataCarrierFull
    ''' decision, so it must be final before Init runs.
    ''' </summary>
    Private _isAtLeastOneLayerValid As Boolean ' One valid persmission

    Private _payLaterStatus As PayLaterStatusEnum
    Private _payLaterRemainingCredit As Integer

    Private _payLaterPriceGroup As GData.GPriceGroup

    Friend PermissionToBeExtended As GPermission
    Friend PayLaterPermission As GPermission

    Friend PayLaterData As PaylaterView
    Friend PayLaterContractCustomer As GData.GContractCustomer

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="kcview">Result of the check of the user keycard</param>
    ''' <param name="datetimeCheckValid">DateTime of when the value '_isNoLongerValid' was checked</param>
    ''' <remarks></remarks>
    Friend Sub New(kcview As CheckKCView, datetimeCheckValid As DateTime)
        ' Set first because LoadPermissions reads MyDataCarrierId from it.
        _kcview = kcview
        _permissions = New List(Of GPermission)

        ' Both statuses stay NotApplicable when the read fails, because Init is then never called.
        _payLaterStatus = PayLaterStatusEnum.NotApplicable
        _reloadStatus = ReloadStatusEnum.NotApplicable

        If kcview.Status = CheckKCStatus.Success Then

            ' In DTA370 mode a carrier with no layers gets no permissions and no layer check, but
            ' Init still runs on the empty list.
            If Not (bDTA370Mode AndAlso _kcview.DataCarrier.Layers.Length = 0) Then
                'Load permissions on the read data carrier object
                If kcview._permissionData IsNot Nothing Then
                    LoadPermissions(kcview._permissionData.Permissions, datetimeCheckValid)
                Else
                    'After the launch of the skidata simulator, there should be no occurence of this branch.

                    Dim permissionResp = GAccessControl.CurrentAccessControl.GetKeycardPermissions(GGlobal.UI.CompanyCode.Value, _kcview.DataCarrier)
                    LoadPermissions(permissionResp, datetimeCheckValid)
                End If

                ' Must run before Init because a non-ski layer counts as a valid layer for the
                ' DataCarrierFull check in CheckPermissions.
                CheckExistingLayers()
            End If
            ' Runs last because CheckPermissions and CheckPayLater work on the loaded permissions.
            Init()
        End If
    End Sub
    ''' <summary>
    ''' Overloaded constructor. Use read data using SDGetKeyCardPermissionsView.
    ''' It is used in 2 cases: ParkingLot reload and barcode read with credibility check
    ''' </summary>
    ''' <param name="barcode"></param>
    ''' <param name="datetimeCheckValid">The time at which the system will verify is permissions are valid or not</param>
    Friend Sub New(barcode As String, datetimeCheckValid As DateTime)
        _permissions = New List(Of GPermission)

        _payLaterStatus = PayLaterStatusEnum.NotApplicable
        _reloadStatus = ReloadStatusEnum.NotApplicable

        Dim dtCarrier As DataCarrierIdView = Nothing
        Dim permissionResp = GAccessControl.CurrentAccessControl.GetBarCodePermissions(GGlobal.UI.CompanyCode.Value, _
                                                                                       barcode, _
                                                                                       dtCarrier)


        ' On failure no permission is loaded and Init is skipped. Reload and paylater stay
        ' NotApplicable, and ReadStatus carries the error text.
        If permissionResp.RequestStatus.Value = False Then
            _kcview = New CheckKCView(CheckKCStatus.InvalidBarcode, permissionResp.RequestStatus.ErrorMessage)
        Else
            ' Must be assigned before LoadPermissions, which reads MyDataCarrierId from it. This
            ' path never calls CheckExistingLayers.
            _kcview = New CheckKCView(dtCarrier)
            'Load permissions on the read data carrier object
            LoadPermissions(permissionResp, datetimeCheckValid)
            Init()
        End If

    End Sub

    ''' <summary>
    ''' Marks the carrier as holding a valid layer when any layer belongs to a non-ski application.
    ''' A missing carrier or layer array leaves the flag unchanged.
    ''' </summary>
    Private Sub CheckExistingLayers()
        Dim datacarrier = Me._kcview.DataCarrier
        If datacarrier IsNot Nothing AndAlso datacarrier.Layers IsNot Nothing Then
            For Each layer In datacarrier.Layers
                If KDHelper.IsApplicationSki(layer.ApplicationNumber) = False Then
                    Me._isAtLeastOneLayerValid = True
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Initializes the reading data carrier information.
    ''' Users (keycards) and barcode use this function.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Init()
        ' B2B can be tested even if the PlusOC module is not availible
        If ContractCustomer IsNot Nothing Then
            ' A current B2B customer ends the check here. Reload and extension are not evaluated,
            ' so ReloadStatus stays NotApplicable and IsNonLongerValid stays False.
            _payLaterStatus = PayLaterStatusEnum.ErrorB2B
            Exit Sub
        End If

        ' Reload and extension need more settings on GPermission object
        If bUseReload Or bUseExtension Then
            CheckPermissions()
        End If

        ' Paylater use directly the DailyTicketToBeSold
        If bUsePayLater Then
            CheckPayLater()
        End If

    End Sub

    Public ReadOnly Property ReadStatus() As CheckKCView
        Get
            Return Me._kcview
        End Get
    End Property

    Public ReadOnly Property CanReload() As Boolean
        Get
            Return _reloadStatus = ReloadStatusEnum.ReloadOK
        End Get
    End Property

    Public ReadOnly Property IsNonLongerValid() As Boolean
        Get
            ' False unless CheckPermissions ran, which happens only when reload or extension is
            ' enabled.
            Return Me._isNoLongerValid
        End Get
    End Property

#Region "Permission data"
    Public ReadOnly Property ReloadStatus() As ReloadStatusEnum
        Get
            Return Me._reloadStatus
        End Get
    End Property

    Public ReadOnly Property PaylaterStatus() As PayLaterStatusEnum
        Get
            Return Me._payLaterStatus
        End Get
    End Property

    Public ReadOnly Property PayLaterCurrentCredit() As Integer
        Get
            Return Me._payLaterRemainingCredit
        End Get
    End Property

    Public ReadOnly Property PayLaterCreditToBeReloaded() As Integer
        Get
            ' PayLaterData is always set when the status is NeedToBeExtended, because
            ' CheckPayLater sets that status only after finding it.
            Select Case Me._payLaterStatus
                Case PayLaterStatusEnum.NeedToBeExtended
                    Return PayLaterData.PermissionNumberOfUnits
                Case Else
                    Return 0
            End Select
        End Get
    End Property

#End Region

#Region "Extension data"
    Public ReadOnly Property NumberOfExtendablePermissions() As Integer
        Get
            Dim count = 0
            For Each permission As GPermission In _permissions
                ' Once CheckPermissions has run, only permissions that passed CheckExtension still
                ' carry CanExtend. With extension off and reload on, none do.
                If permission.PReloadStatus = PReloadStatusEnum.CanExtend Then
                    count += 1
                End If
            Next
            Return count
        End Get
    End Property
#End Region

#Region "Permissions"
    Public ReadOnly Property Permissions() As GPermission()
        Get
            ' Returns a new array on each call, so changing it does not touch the internal list.
            Return Me._permissions.ToArray
        End Get
    End Property
#End Region


#Region "Price group"
    ''' <summary>
    ''' Returns the price categories based on the permissions extension
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetExtensionPriceCategories() As GPriceCategory()
        ' Returns Nothing, not an empty array, when no permission can be extended.
        If NumberOfExtendablePermissions > 0 Then

            Return {New GPriceCategory(GDeclaration.EContext.EContextExtension,
                                       Me,
                                       ExtensionPriceGroup,
                                       Me.PermissionToBeExtended.collExtTicketCodes)}
        Else
            Return Nothing
        End If
    End Function


    ''' <summary>
    ''' Returns the price category based on the permission for B2C paylater
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetPayLaterPriceCategory() As GPriceCategory
        Select Case Me._payLaterStatus
            Case PayLaterStatusEnum.NeedToBeExtended
                Dim collUsedTicketCodes As New GBasic.GCollectionString
                ' The key joins ticket code and usage number with no separator, so code "DAY" with
                ' usage 2 gives "DAY2".
                collUsedTicketCodes.Add(Me.PayLaterData.TicketCodeUsage.Code + Me.PayLaterData.TicketCodeUsage.Usage.ToString(), Nothing, Nothing, Nothing)

                Return New GPriceCategory(GDeclaration.EContext.EContextPayLater,
                                                   Me,
                                                   Me._payLaterPriceGroup,
                                                   collUsedTicketCodes)

            ' Any other status yields Nothing.
            Case Else
                Return Nothing
        End Select
    End Function

#End Region

    Public Function DTAValidateDataCarrier() As GDeclaration.DTAValidateDataCarrierStatus

        Return GDTA.ValidateDataCarrier(Me._kcview.DataCarrier)

    End Function

    Public Function DTAValidateDataCarrier(ticketInfo As GTicketInfo) As GDeclaration.DTAValidateDataCarrierStatus
        ' The main ticket is checked first. The first non-OK result is returned and the remaining
        ' tickets are not checked.
        Dim resp = GDTA.ValidateDataCarrierWithTicketAndPriceGroup(Me._kcview.DataCarrier, ticketInfo._Ticket, ticketInfo._PriceGroup)
        If (resp <> GDeclaration.DTAValidateDataCarrierStatus.OK) Then
            Return resp
        End If

        For Each linkTicket In ticketInfo._LinkTickets
            ' Link tickets are validated with the main ticket's price group, not a group of their
            ' own.
            resp = GDTA.ValidateDataCarrierWithTicketAndPriceGroup(Me._kcview.DataCarrier, linkTicket._Ticket, ticketInfo._PriceGroup)
            If (resp <> GDeclaration.DTAValidateDataCarrierStatus.OK) Then
                Return resp
            End If
        Next

        Return GDeclaration.DTAValidateDataCarrierStatus.OK

    End Function

    Private Sub LoadPermissions(resp As PermissionResponseView, datetimeCheckValid As DateTime)
        ' A missing response or permission list adds nothing and skips the remote connection
        ' trace.
        If resp IsNot Nothing AndAlso resp.Permissions IsNot Nothing Then
            LoadPermissions(resp.Permissions.ToArray, datetimeCheckValid)
        End If
    End Sub

    Private Sub LoadPermissions(permissions() As PermissionView, datetimeCheckValid As DateTime)
        If permissions Is Nothing Then
            Exit Sub
        End If

        For Each permission In permissions

            'If someone read a DTA370 Keycard, there will be 3 permissions and one with the ReloadNoCheck Company, just pass this one
            If GAccessControl.CurrentAccessControlType = GAccessControl.AccessControlTypeEnum.accessControlDTA370 Then

                'If found a ReloadNoCheckCompany permission skip.
                'it is in the previous version (convert tools), we store DTA370 layer into ReloadNoCheck permission
                If permission.IssuerControlId = ReloadNoCheckCompany Then
                    ' In DTA370 mode a ReloadNoCheckCompany permission only marks the carrier as
                    ' holding a layer. It is never added to the list.
                    Me._isAtLeastOneLayerValid = True
                    Trace(GBasicCS.TraceLevel.CONFIG, "LoadPermissions: Skip permission -ReloadNoCheckCompany- IssuerControlId=" & CStr(permission.IssuerControlId))
                    Continue For
                Else
                    'This condition is to simplify because in the case of DTA37x,
                    'bTicketWithoutKCHasAllowedCompany is not a default company 
                    'everything will be considered as a good permission
                    If permission.IsValid(datetimeCheckValid) Then
                        ' The validity test uses datetimeCheckValid and still counts for a
                        ' permission that is dropped just below for domain 0.
                        Me._isAtLeastOneLayerValid = True
                    End If

                    ' DTA370 permissions with domain 0 are left out of the list.
                    If permission.DomainNumber = 0 Then
                        Trace(GBasicCS.TraceLevel.CONFIG, "LoadPermissions: Skip permission -Unknown Domain- IssuerControlId=" & CStr(permission.IssuerControlId))
                        Continue For
                    End If
                End If

            End If

            ' If the permission belongs to the local company and has ticket usage,
            ' update it with the data of the remote database
            If bNoAccount = False _
                                    AndAlso permission.IssuerG7CompanyCode = GGlobal.UI.CompanyCode.Value _
                                    AndAlso (permission.TicketCode <> "" Or permission.TicketCodes IsNot Nothing) Then
                ' Applies only to local-company permissions that have a ticket code or a ticket
                ' code list, and only when bNoAccount is False. The update runs before the
                ' GPermission is built from this view.
                GACPermission.GGACPermission.UpdatePermissionWithRemoteDatabase(permission,
                                                                                _kcview.MyDataCarrierId)
            End If

            ' Outside DTA370 mode every permission is added, whatever its validity.
            Dim perm As New GPermission(permission, Me, datetimeCheckValid)
            Me._permissions.Add(perm)

        Next

        TraceRemoteDBConnectionStatus()
    End Sub


    ''' <summary>
    ''' Picks the first permission whose paylater account must be reloaded and stops there. A
    ''' StillValid set by an earlier permission is overwritten if a later one needs reloading.
    ''' </summary>
    Private Sub CheckPayLater()
        Dim bFoundRemoteDatabaseRetrievingError = False

        'Parse all layers to check if data are relevant
        For Each permission In Permissions

            Dim permissionView = permission.PermissionView

            'If the parsed permission has a missing ticket code or/and a dtaIssuerG7CompanyCode and dtaIssuerCode, pass
            If permissionView.TicketCode = "" Or permissionView.IssuerG7CompanyCode = "" Then
                Continue For
            End If

            'If the permission has reached its max number of use or its expiration date has passed
            'then pass.
            If permissionView.IsPaylaterAble = False Then
                'This permission is not anymore able to paylater reload
                Continue For
            End If

            ' A permission without price group could not be retrieved from the remote database
            If String.IsNullOrEmpty(permissionView.PriceGroupCode) Then
                ' An empty price group counts as a failed remote lookup. This only affects the
                ' result when no permission qualifies and the remote side is connected.
                bFoundRemoteDatabaseRetrievingError = True
                Continue For
            End If

            Dim subGroupCodeAndCompanyCode As New GBasic.GCodeAndCompany(permissionView.PriceGroupCode, permissionView.PriceGroupCompanyCode)

            ' Get local price group
            Me._payLaterPriceGroup = GData.GDataProxy.GetPriceGroup(subGroupCodeAndCompanyCode)
            If Me._payLaterPriceGroup Is Nothing Then
                ' When no local price group is found, the permission is skipped without counting
                ' as an error.
                Continue For
            End If

            ' Get local ticket
            Dim ticket = GData.GDataProxy.GetTicket(subGroupCodeAndCompanyCode, New GBasic.GTicketCodeUsage(permissionView.IssuerG7CompanyCode, permissionView.TicketCode, permissionView.TicketUsage))

            ' Check if ticket is not disabled
            If ticket.PaylaterContractOver_Type = GData.GDeclaration.ETicketPaylaterContractType.ETicketPaylaterContractNone Then
                ' Tickets with paylater contract type None are not reloaded by paylater.
                Continue For
            End If

            If PayLaterFilter IsNot Nothing Then
                ' When a filter is set, only tickets the filter links are considered.
                If PayLaterFilter.FindLinkTicket(ticket) = False Then
                    Continue For
                End If
            End If

            ' Check the paylater account of the permission
            PayLaterData = permissionView.FindPaylaterData(ticket, Me._payLaterPriceGroup)

            If PayLaterData Is Nothing Then
                'If no account ticket defined to reload the paylater account
                'just control the current credit
                If permissionView.RemainingCredit >= 0 Then
                    ' A non-negative remaining credit marks the account StillValid, while a
                    ' negative one leaves the status unchanged. The loop goes on, so a later
                    ' permission can still require a reload.
                    _payLaterStatus = PayLaterStatusEnum.StillValid
                    Me._payLaterRemainingCredit = permissionView.RemainingCredit
                End If

                Continue For
            End If

            'if we are here it's necessary to reload the paylater account

            PayLaterPermission = permission
            Me._payLaterRemainingCredit = permissionView.RemainingCredit

            ' Cleared so that a customer found for an earlier permission is not carried over.
            PayLaterContractCustomer = Nothing

            If permissionView.IsKnownB2BCustomer Then
                'the permission matches with a B2B customer or not?

                If SaleInfos.Count > 0 Then
                    'When a B2B customer already bought some items, he cannot buy items for another customer

                    If String.IsNullOrEmpty(permissionView.B2BCustomerCode) Then
                        'If the permission does not match with a customer we check the current B2B customer
                        If ContractCustomer IsNot Nothing Then
                            'If a current customer is defined we can't buy items for the other customer
                            Me._payLaterStatus = PayLaterStatusEnum.ErrorB2B
                            ' Once items have been sold, a permission without a customer code is
                            ' refused while a current B2B customer exists. Scanning then stops
                            ' with ErrorB2B.
                            Exit Sub
                        End If
                    ElseIf ContractCustomer Is Nothing OrElse ContractCustomer.Code.Value <> permissionView.B2BCustomerCode OrElse ContractCustomer.CompanyCode.Value <> permissionView.B2BCustomerCompanyCode Then
                        'If the permission matches with a customer, we check the current B2B customer
                        'and if they are different we can't buy items for this customer
                        Me._payLaterStatus = PayLaterStatusEnum.ErrorB2B
                        ' A permission with a customer code must match both the code and the
                        ' company of the current customer. Having no current customer counts as a
                        ' mismatch.
                        Exit Sub
                    End If
                Else
                    'If the B2B customer is not defined we have to search for it
                    If Not String.IsNullOrEmpty(permissionView.B2BCustomerCode) Then
                        ' When nothing has been sold yet, the customer is looked up from the
                        ' permission and kept in PayLaterContractCustomer.
                        PayLaterContractCustomer = GData.GDataProxy.GetContractCustomer(New GBasic.GCodeAndCompany(permissionView.B2BCustomerCode, permissionView.B2BCustomerCompanyCode))
                    End If
                End If
            End If

            ' Reached only with PayLaterData set. PayLaterPermission and the remaining credit
            ' refer to this same permission.
            Me._payLaterStatus = PayLaterStatusEnum.NeedToBeExtended

            ' The first match wins, and later permissions are not examined.
            Exit Sub
        Next

        'It is not necessary to reload the paylater account
        If Me._payLaterStatus = PayLaterStatusEnum.NotApplicable Then
            ' Applies only when no permission gave StillValid. A disconnected remote side takes
            ' precedence over a missing price group; otherwise the status stays NotApplicable.
            If UpgradeSupport.GSL.IsConnected = False Then
                Me._payLaterStatus = PayLaterStatusEnum.RemoteDatabaseDisconnected
            ElseIf bFoundRemoteDatabaseRetrievingError = True Then
                Me._payLaterStatus = PayLaterStatusEnum.FailedToRetrievePermissionDataFromRemoteDatabase
            End If
        End If
    End Sub

    Private Sub CheckPermissions()
        Dim extendCount As Integer = 0

        ' Starts True, so an empty permission list counts as no longer valid, which allows a
        ' reload.
        Me._isNoLongerValid = True

        'Parse permission list, if a valid permission with extension rule exists then set it as the permission to be extended
        For Each permission In Permissions
            If permission.PReloadStatus <> PReloadStatusEnum.NoLongerValid Then
                Me._isNoLongerValid = False
            End If

            If permission.PReloadStatus = PReloadStatusEnum.CanExtend Then
                'Check with the extension rule the case
                If bUseExtension AndAlso CheckExtension(permission) Then
                    If extendCount = 0 Then
                        ' Only the first permission that passes CheckExtension is selected.
                        ' extendCount serves only this test.
                        permission.SelectToBeExtended()
                    End If
                    extendCount += 1
                Else
                    ' Also reached for every CanExtend permission when extension is off, so none
                    ' stay extendable.
                    permission.PReloadStatus = PReloadStatusEnum.CannotExtend
                End If
            End If

        Next


        ' If the screen is configured to reload the data carrier, check whether the carrier is free or not
        If bUseReload Then
            Dim bIsSingleUse As Boolean = False
            Dim reloadDataCarrierIsFullEnabled = False

            Dim datacarrier = _kcview.DataCarrier

            If Not (datacarrier Is Nothing) Then
                ' A carrier with no layers is treated as neither single-use nor full.
                If datacarrier.Layers.Length > 0 Then
                    If bDTA370Mode Then
                        bIsSingleUse = datacarrier.Descriptor.IsSingleUse
                    Else
                        ' Outside DTA370 mode, only chip id 26 is treated as single use.
                        bIsSingleUse = datacarrier.Descriptor.ChipId = 26
                    End If


                    ' The carrier counts as full only under DTA370 access control, for a reusable
                    ' single-layer carrier that already holds a valid layer.
                    If GAccessControl.CurrentAccessControl.AccessControlType = GAccessControl.AccessControlTypeEnum.accessControlDTA370 AndAlso
                        (bIsSingleUse = False And datacarrier.Descriptor.IsSingleLayer = True And
                        Me._isAtLeastOneLayerValid) Then

                        reloadDataCarrierIsFullEnabled = True

                    End If
                End If
            End If

            Dim bReloadIfHasValidPermission As Boolean
            Select Case GAccessControl.CurrentAccessControl.AccessControlType
                Case GAccessControl.AccessControlTypeEnum.accessControlSkiData
                    ' SkiData and the simulator allow a reload even over a still valid permission.
                    bReloadIfHasValidPermission = True
                Case GAccessControl.AccessControlTypeEnum.accessControlSDSimulator
                    bReloadIfHasValidPermission = True
                Case Else
                    bReloadIfHasValidPermission = False
            End Select

            ' The order sets the priority: NotReusable, then DataCarrierFull, then ReloadOK,
            ' otherwise AlreadyValidPermission.
            If bIsSingleUse Then
                Me._reloadStatus = ReloadStatusEnum.NotReusable
            ElseIf reloadDataCarrierIsFullEnabled Then
                Me._reloadStatus = ReloadStatusEnum.DataCarrierFull
            ElseIf Me._isNoLongerValid Or bReloadIfHasValidPermission Then

                Me._reloadStatus = ReloadStatusEnum.ReloadOK

            Else
                Me._reloadStatus = ReloadStatusEnum.AlreadyValidPermission
            End If

        End If

    End Sub
    ''' <summary>
    ''' Returns True only when the ticket is found in the extension price group and at least one
    ''' reload ticket exists.
    ''' </summary>
    Private Function CheckExtension(permission As GPermission) As Boolean
        ' This function is only called if bUseExtension = True

        ' This function checks if the ticket usage present in each layer can be extended or not
        ' and set each possible tickets in GPermission, if the number of possible ticket to extend is greater than 0 (if permission.collExtTicketCodes.Count > 0) then:
        ' Return(True)
        ' Else Return(False)

        Dim blnCanExtend As Boolean

        ' Find local ticket before testing if this ticket has reload tickets

        Dim ticket As New GData.GTicket
        If GD.FindTicketWithoutKeyInPG(ExtensionPriceGroup.CompanyCode, ExtensionPriceGroup.Code, GGlobal.UI.CompanyCode, New GBasic.GBString(permission.PermissionView.TicketCode), permission.PermissionView.TicketUsage, ticket) Then

            ' Find the reload tickets in the ExtensionPriceGroup
            Dim tickets = permission.PermissionView.FindReloadTickets(GGlobal.UI.CompanyCode.Value,
                                                                      GGlobal.UI.CashDeskModel.Code.Value,
                                                                      ticket,
                                                                      GGlobal.ExtensionPriceGroup,
                                                                      Nothing)

            If tickets Is Nothing OrElse tickets.Count = 0 Then
                blnCanExtend = False
            Else
                ' The list is replaced, not appended to. On a False result, a list from an earlier
                ' call stays in place.
                permission.collExtTicketCodes = New GBasic.GCollectionString
                For Each t In tickets
                    permission.collExtTicketCodes.Add(t.Code, Nothing, Nothing, Nothing)
                Next
                blnCanExtend = permission.collExtTicketCodes.Count > 0
            End If
        Else
            blnCanExtend = False
        End If


        Return blnCanExtend

    End Function

End Class

''' <summary>
''' Holds a print error code together with the serial number concerned and the blocked serial
''' numbers.
''' </summary>
Public Class PrintErrorDetail

    Private _code As GDeclaration.EPrintError
    Private _blockedSerialNumbers As List(Of String)
    Private _serialNumber As String

    Friend Sub New(code As GDeclaration.EPrintError, serialNumber As String, blockedSerialNumbers As List(Of String))
        _code = code
        _serialNumber = serialNumber
        ' The list is kept by reference, so later changes by the caller show up in
        ' BlockedSerialNumbers.
        _blockedSerialNumbers = blockedSerialNumbers
    End Sub

    Public ReadOnly Property ErrorCode As GDeclaration.EPrintError
        Get
            Return _code
        End Get
    End Property

    Public ReadOnly Property SerialNumber As String
        Get
            Return _serialNumber
        End Get
    End Property

    Public ReadOnly Property BlockedSerialNumbers() As String()
        Get
            ' Nothing stays Nothing; otherwise a new array is returned on each call.
            If Me._blockedSerialNumbers Is Nothing Then
                Return Nothing
            Else
                Return Me._blockedSerialNumbers.ToArray
            End If
        End Get
    End Property

End Class

''' <summary>
''' Holds the connection settings of a sale channel.
''' </summary>
Public Class SaleChannelConfig

    Private _shortName As String
    Private _userName As String
    Private _password As String
    Private _baseURL As String
    Private _encodeAtReader As Boolean
    Private _readSerialNumberOnly As Boolean
    Private _pointOfSaleName As String
    Private _workingClient As String

    Public Sub New(
        shortName As String,
        userName As String,
        password As String,
        baseURL As String,
        encodeAtReader As Boolean,
        pointOfSaleName As String,
        workingClient As String,
        readSerialNumberOnly As Boolean)

        _shortName = shortName
        _userName = userName
        _password = password
        _baseURL = baseURL
        _encodeAtReader = encodeAtReader
        _readSerialNumberOnly = readSerialNumberOnly

        ' Only the point of sale name and the working client are turned from Nothing into empty
        ' strings. The other strings are kept as given.
        If pointOfSaleName Is Nothing Then
            _pointOfSaleName = String.Empty
        Else
            _pointOfSaleName = pointOfSaleName
        End If

        If workingClient Is Nothing Then
            _workingClient = String.Empty
        Else
            _workingClient = workingClient
        End If

    End Sub

    Public ReadOnly Property ShortName() As String
        Get
            Return _shortName
        End Get
    End Property
    Public ReadOnly Property UserName() As String
        Get
            Return _userName
        End Get
    End Property

    Public ReadOnly Property PointOfSaleName() As String
        Get
            Return _pointOfSaleName
        End Get
    End Property

    Public ReadOnly Property Password() As String
        Get
            Return _password
        End Get
    End Property

    Public ReadOnly Property WorkingClient() As String
        Get
            Return _workingClient
        End Get
    End Property

    Public ReadOnly Property BaseURL() As String
        Get
            Return _baseURL
        End Get
    End Property

    Public ReadOnly Property EncodeAtReader() As Boolean
        Get
            Return _encodeAtReader
        End Get
    End Property

    Public ReadOnly Property ReadSerialNumberOnly() As Boolean
        Get
            Return _readSerialNumberOnly
        End Get
    End Property

    Friend ReadOnly Property EncodingMode() As GAccessControl.EncodingModeEnum
        Get
            If EncodeAtReader Then
                Return GAccessControl.EncodingModeEnum.encodingReader
            Else
                Return GAccessControl.EncodingModeEnum.encodeP6Alone
            End If
        End Get
    End Property

    Private Function MakeURL(servicename As String) As String
        ' All trailing slashes are removed before joining, so base "svc/" with name "Sale" gives
        ' "svc/DTASaleServiceInterfacePort". A BaseURL of Nothing throws here.
        Return String.Concat(BaseURL.TrimEnd("/"c), "/DTA", servicename, "ServiceInterfacePort")
    End Function

    Public Function ToExtendedString() As String
        ' The password is not part of this text.
        Return String.Format("BaseURL:{0} ShortName:{1} " & _
             "UserName:{2} WorkingClient:{3} PointOfSaleName:{4} EncodeAtReader:{5} " & _
             "ReadSerialNumberOnly:{6}", _
             BaseURL, ShortName, UserName, WorkingClient, PointOfSaleName, EncodeAtReader, _
             ReadSerialNumberOnly)
    End Function
End Class
