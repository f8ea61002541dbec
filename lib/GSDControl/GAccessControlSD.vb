''' <summary>
''' The access control of the ski area (its own server, or the server's simulator): the
''' permissions of key cards and barcodes are the server's; a key card is encoded by the key
''' detector or encoder of the request's printer, and its permission added to (or, for an
''' extension, updated on) the server.
''' </summary>
Public Class GAccessControlSD
    Inherits GAccessControl
    Implements GDevice.IEncoder

    Private ReadOnly mServer As SDControlServer.PermissionServer

    Public Sub New(ByVal serverStore As String)
        mServer = New SDControlServer.PermissionServer(serverStore)
    End Sub

    Public Overrides Function IsAccessControlFeatureSupported(ByVal Feature As AccessControlFeaturesEnum) As Boolean
        Return Feature = AccessControlFeaturesEnum.Activations
    End Function

    Public Overrides Function CheckOnlineServer(ByVal CompanyCode As String) As ValidationView
        If mServer.IsOnline Then Return New ValidationView(True, "")
        Return New ValidationView(False, "The access-control server is offline")
    End Function

    Public Overrides Function ConnectDB() As Boolean
        Return True
    End Function

    Private Shared Function ToView(ByVal p As SDControlServer.ServerPermission) As PermissionView
        Return New PermissionView With {.Id = p.Id, .SerialNumber = p.SerialNumber, .IssuerControlId = p.IssuerControlId,
            .IssuerG7CompanyCode = p.CompanyCode, .DomainNumber = p.DomainNumber, .TicketCode = p.TicketCode, .TicketUsage = p.TicketUsage,
            .TicketNumber = p.TicketNumber, .Label = p.Label, .CashDeskCode = p.CashDeskCode, .StartValidityDate = p.ValidFrom,
            .EndValidityDate = p.ValidTo, .LastUse = p.LastUse, .IsDepositTicket = p.Deposit, .IsBlocked = p.Blocked,
            .PriceGroupCode = p.PriceGroupCode, .PriceGroupCompanyCode = p.PriceGroupCompanyCode, .B2BCustomerCode = p.B2BCustomerCode,
            .B2BCustomerCompanyCode = p.B2BCustomerCompanyCode, .RemainingCredit = p.Credit}
    End Function

    Private Function GetPermissions(ByVal dataCarrierId As String) As PermissionResponseView
        Try
            Dim list As New List(Of PermissionView)
            For Each p As SDControlServer.ServerPermission In mServer.GetPermissions(dataCarrierId)
                list.Add(ToView(p))
            Next
            Return New PermissionResponseView(New ValidationView(True, ""), list)
        Catch ex As Exception
            Return New PermissionResponseView(New ValidationView(False, ex.Message), Nothing)
        End Try
    End Function

    Public Overrides Function GetKeycardPermissions(ByVal CompanyCode As String, ByVal DataCarrier As RFDataCarrier) As PermissionResponseView
        Return GetPermissions(New DataCarrierIdView(DataCarrier).ToString())
    End Function

    ''' <summary>
    ''' A barcode is known when the server holds a permission on it.
    ''' </summary>
    Public Overrides Function GetBarCodePermissions(ByVal CompanyCode As String, ByVal Barcode As String, ByRef DataCarrierId As DataCarrierIdView) As PermissionResponseView
        DataCarrierId = New DataCarrierIdView(DataCarrierIdView.BarcodeKind & "-" & Barcode)
        Dim resp As PermissionResponseView = GetPermissions(DataCarrierId.ToString())
        If resp.RequestStatus.Value AndAlso resp.Permissions.Count = 0 Then
            Return New PermissionResponseView(New ValidationView(False, "Unknown barcode " & Barcode), Nothing)
        End If
        Return resp
    End Function

    ''' <summary>
    ''' Every ticket product of the area is controlled at its gates.
    ''' </summary>
    Public Overrides Function IsProductControlled(ByVal Filter As GProductFilter) As Boolean
        Return Filter.Ticket IsNot Nothing
    End Function

    Public Overrides Function GetAccessControlProduct(ByVal Filter As GProductFilter) As GProductView
        Return New GProductView With {.Duration = Filter.TicketUsage}
    End Function

    ''' <summary>
    ''' The key card at the printer's source: the one on a key detector (Param "COM&lt;n&gt;,..."),
    ''' or a blank card from an encoder's stack.
    ''' </summary>
    Private Shared Function TakeCard(ByVal printer As GDevice.GPrinter, ByRef detector As BLLKDLib) As RFDataCarrier
        If printer.Param.StartsWith("COM", StringComparison.OrdinalIgnoreCase) Then
            Dim port As Integer = CInt(Val(printer.Param.Substring(3)))
            detector = New BLLKDLib(CType(port - 1, KDLibPort), 19200)
            detector.Connect()
            Return detector.ReadDataCarrier(ReadingUnit.ReadingUnitAll, GetBllReadFlags())
        End If
        Return New CardStack(CStr(printer.Code)).TakeCard()
    End Function

    ''' <summary>
    ''' Encodes a request on the key card at the printer's source: takes the card, checks that it
    ''' is the one read and not a used single-use card, has WriteTickets give each ticket its
    ''' permission (and the card its layers), gives the card back (from a key detector written
    ''' only when bWrite) and sets the request's serial number. False (the request's error status)
    ''' when it fails.
    ''' </summary>
    Public Shared Function EncodeKeyCard(ByVal printer As GDevice.GPrinter, ByVal request As GDevice.GRequest, ByVal WriteTickets As Action(Of RFDataCarrier, String), Optional ByVal bWrite As Boolean = True) As Boolean
        Dim detector As BLLKDLib = Nothing
        Try
            Dim card As RFDataCarrier
            Try
                card = TakeCard(printer, detector)
            Catch ex As BLLException
                request.Status = GDevice.GDeclaration.ERequestStatus.EReqStatusCannotRead
                request.StatusText = ex.Message
                Return False
            End Try
            Dim id As String = New DataCarrierIdView(card).ToString()
            If request.SerialNumberToCheck.Value <> "" AndAlso request.SerialNumberToCheck.Value <> id Then
                request.Status = GDevice.GDeclaration.ERequestStatus.EReqStatusCannotRead
                request.StatusText = "Not the key card that was read: " & id
                Return False
            End If
            If card.Descriptor.IsSingleUse AndAlso Array.Exists(card.Layers, Function(l) KDHelper.IsApplicationSki(l.ApplicationNumber)) Then
                request.Status = GDevice.GDeclaration.ERequestStatus.EReqStatusALPNotFree
                request.StatusText = "Single-use key card already used"
                Return False
            End If
            WriteTickets(card, id)
            If detector Is Nothing Then
                Call New CardStack(CStr(printer.Code)).Issue(card)
            ElseIf bWrite Then
                For Each l As RFLayer In card.Layers
                    detector.WriteLayer(card, l)
                Next
            End If
            request.SerialNumber.Value = id
            Return True
        Catch ex As Exception
            request.Status = GDevice.GDeclaration.ERequestStatus.EReqStatusCardDamaged
            request.StatusText = ex.Message
            Return False
        Finally
            If detector IsNot Nothing Then detector.Dispose()
        End Try
    End Function

    Public Function Encode(ByVal printer As GDevice.GPrinter, ByVal request As GDevice.GRequest) As Boolean Implements GDevice.IEncoder.Encode
        Return EncodeKeyCard(printer, request, Sub(card, id) WritePermissions(request, card, id))
    End Function

    ''' <summary>
    ''' Each ticket of the request as a permission on the server: the one read on the card updated,
    ''' or a new one on the card's id, written as a layer on the card.
    ''' </summary>
    Private Sub WritePermissions(ByVal request As GDevice.GRequest, ByVal card As RFDataCarrier, ByVal id As String)
        Dim ticketNumber As Integer
        Dim parts() As String = request.Code.Value.Split("-"c)
        If parts.Length > 1 Then Integer.TryParse(parts(1), ticketNumber)
        For Each rt As GDevice.GRTicketCode In request.RTicketsCodes
            Dim p As SDControlServer.ServerPermission = If(rt.PermissionUPID <> "", mServer.FindPermission(rt.PermissionUPID), Nothing)
            If p IsNot Nothing Then
                ' The permission read on the card: units for its pay-later account, or else
                ' extended to the new end of validity.
                If rt.NumberOfUnit > 0 Then
                    p.Units += rt.NumberOfUnit
                    p.Credit += rt.NumberOfUnit
                Else
                    p.ValidTo = rt.EndValidity
                End If
                mServer.UpdatePermission(p)
            Else
                Dim key As New GBasic.GTicketCodeUsage(request.CompanyCode.Value, rt.TicketCode)
                p = mServer.AddPermission(New SDControlServer.ServerPermission With {.DataCarrierId = id, .CompanyCode = request.CompanyCode.Value,
                    .TicketCode = key.Code, .TicketUsage = key.Usage, .TicketNumber = ticketNumber, .Label = rt.TicketCode,
                    .CashDeskCode = request.CashDeskCode.Value, .PriceGroupCode = request.PriceGroupCode.Value,
                    .PriceGroupCompanyCode = request.CompanyCode.Value, .B2BCustomerCode = request.ContractCustomerCode.Value,
                    .B2BCustomerCompanyCode = If(request.ContractCustomerCode.Value = "", "", request.CompanyCode.Value),
                    .ValidFrom = rt.StartValidity, .ValidTo = rt.EndValidity, .Units = rt.NumberOfUnit, .Deposit = request.IsDeposit})
                card.AddLayer(New RFLayer With {.ApplicationNumber = KDHelper.SkiApplication, .Data = p.Id})
            End If
            rt.PermissionUPID = p.Id
            rt.PermissionSerialNumber = p.SerialNumber
        Next
    End Sub
End Class
