' Carries one sale of a ticket product, a main operation plus its linked additional products, from
' validation through printing or encoding to the stored sale records. The constructor builds the
' main operation and the mandatory links. PrepareSale loads the printing formats. A ValidateSale
' overload sets quantities, copies photos, fills every operation (PrepareEdit) and registers the
' instance in SaleInfos. StartIssuing queues one device request per ticket unit and picks the
' first operation to watch. The caller then polls UpdateIssuing until it returns OK or error,
' while EditSaleOpe, NumEditSOpe and EditOpes track which operation is being followed. UpdateSale
' finally writes the operations with their more-info, support and caution records. PrepareSale
' must run before StartIssuing, because EditOperation looks up each printing format in
' collPrintingFormats.
Imports System.IO
Imports GAutomat.GDeclaration
Imports GBasic.gbasicasystemb
Imports GData.GDeclaration
Imports GSale.gdeclaration
Imports System.Collections.Generic
Imports GBasic.GBlowFish
Imports GTransmission
Imports GSDControl
Imports GKDLibCS.PhotoConverter

''' <summary>
''' Holds the state of one sale across several calls: validation, issuing polls and the final write.
''' Several methods read and write the same operations in a fixed order.
''' </summary>
Public Class GSaleInfo

#Region "Internal Variables"

    ''' <summary>
    ''' Source of prices, validity rules, linked tickets and context. Its context decides whether
    ''' card data is copied and whether permissions are extended or paid later.
    ''' </summary>
    Friend ITick As GTicketInfo
    ''' <summary>
    ''' Read only while building requests in the Extension and PayLater contexts, for the data
    ''' carrier to check and the permission to update.
    ''' </summary>
    Friend KCview As ReadKCView

    ''' <summary>
    ''' Operation for the main product. It is created in the constructor, so it is never Nothing
    ''' once construction has finished.
    ''' </summary>
    Friend MainOpe As GSaleOpeMain

    ''' <summary>
    ''' Mandatory links are added at construction and optional ones through
    ''' ValidateAdditionalProduct. The list order matters: InfoToEdit appends the carried links'
    ''' ticket codes in this order, and UpdateIssuing_ maps them back by position.
    ''' </summary>
    Friend LinkOpes As List(Of GSaleOpeLink)
    ''' <summary>
    ''' The three card fields are filled only in the magnetic-card context. An empty CardNumber
    ''' makes AddMoreInfoCard write nothing.
    ''' </summary>
    Friend OwnerCompanyCode As String
    Friend CardType As GData.GDeclaration.ECardType
    Friend CardNumber As String

    Public SkibadgeObject As Object

    ''' <summary>
    ''' Builds a new list on every read, with the main operation first and then the links in
    ''' LinkOpes order. Adding to the returned list does not change LinkOpes.
    ''' </summary>
    Friend ReadOnly Property MainAndLinkOpes As List(Of GSaleOpe)
        Get
            Dim List As New List(Of GSaleOpe)
            List.Add(MainOpe)
            For Each Op In LinkOpes
                List.Add(Op)
            Next
            Return List
        End Get
    End Property

    ''' <summary>
    ''' Taken from GGC.Client at construction. It may be Nothing, which PrepareEdit checks before
    ''' copying the client codes.
    ''' </summary>
    Private Client As GGCLient.GClient
    ''' <summary>
    ''' Filled by PrepareSale and read by EditOperation, which looks up each format by ticket code
    ''' followed by usage.
    ''' </summary>
    Private collPrintingFormats As New GBasic.GGenericCollection(Of GData.GPrintingFormat)


    ''' <summary>
    ''' Operation whose requests UpdateIssuing_ is following at the moment. Nothing means there is
    ''' nothing left to watch.
    ''' </summary>
    Private EditSaleOpe As GSaleOpe
    ''' <summary>
    ''' One-based position of EditSaleOpe in EditOpes. It is -1 until FindFirstEditOperation resets
    ''' it to 0 and advances it.
    ''' </summary>
    Private NumEditSOpe As Integer = -1
    ''' <summary>
    ''' Operations that print their own tickets, so it excludes those with NumberOfPrinted = -2.
    ''' They are followed one after another during issuing.
    ''' </summary>
    Private EditOpes As List(Of GSaleOpe)


#End Region

#Region "Public Function"

    ''' <summary>
    ''' Captures the ticket, its KC view and the current client, builds the main operation, then
    ''' adds every non-optional linked ticket.
    ''' </summary>
    Friend Sub New(ByVal IListTicket As GTicketInfo)
        ITick = IListTicket
        KCview = IListTicket.PriceCategory.KCView
        Client = GGC.Client
        ' Card data comes from GC.MPrivateCard only in this context. In all other contexts the
        ' card fields stay unset.
        If ITick.Context = GDeclaration.EContext.EContextMagn Then
            Dim MPrivateCard As GBCard.GMoneticCard
            MPrivateCard = GC.MPrivateCard.Card
            Me.OwnerCompanyCode = MPrivateCard.OwnerCompanyCode
            Me.CardType = MPrivateCard.CardType
            Me.CardNumber = MPrivateCard.CardNumber
        End If
        ' The main operation must exist before CopyNotOptionalLinkTickets, because each link
        ' operation is built with a reference to it.
        MainOpe = New GSaleOpeMain(Me)

        LinkOpes = New List(Of GSaleOpeLink)

        CopyNotOptionalLinkTickets()
    End Sub

    ''' <summary>
    ''' Loads the formats that EditOperation later needs. On failure it logs the error and returns
    ''' False, and no format is available for issuing.
    ''' </summary>
    Friend Function PrepareSale() As Boolean
        If Not ITick.GetPrintingFormats(collPrintingFormats) Then
            LogGError("Error GetPrintingFormats.")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Sets the asked quantity on the main operation and on each link, then copies the photo for
    ''' the main operation only. For example, a quantity of 3 with LinkQuantity 2 asks for 6 units
    ''' of that link. Returns False without registering the sale if the photo copy fails.
    ''' </summary>
    Public Function ValidateSale(ByVal quantity As Short, ByVal photoFilename As String) As Boolean
        ' In dynamic-price mode the quantity must equal the one last used to calculate the price,
        ' so the computed price stays valid for what is sold.
        If bDTAMode And quantity <> ITick._LastQuantityCalculatePrice Then
            LogError("Validate Error: when Dynamic price is in use, quantity must be the same than CalculatePrice - old=" & ITick._LastQuantityCalculatePrice & " new=" & quantity)
            Return False
        End If
        Me.MainOpe.QtyAsked = quantity
        For Each link In Me.LinkOpes
            link.QtyAsked = quantity * link.LinkQuantity
        Next
        If Not SetPhoto(Me.MainOpe, photoFilename) Then
            Return False
        End If
        ValidateSale_()
        Return True
    End Function

    ''' <summary>
    ''' Quantities and photos come from the order item of each operation. Each link is expected to
    ''' carry its own _OrderItem, which is read without a Nothing check. The first failing photo
    ''' copy stops validation before the sale is registered.
    ''' </summary>
    Friend Function ValidateSale(ByVal orderItem As GACDTA.GOrderItem) As Boolean
        Me.MainOpe.QtyAsked = orderItem.Operation.Quantity
        If Not SetPhoto(Me.MainOpe, orderItem.PhotoPath) Then
            Return False
        End If
        For Each link In Me.LinkOpes
            link.QtyAsked = link._OrderItem.Operation.Quantity
            If Not SetPhoto(link, link._OrderItem.PhotoPath) Then
                Return False
            End If
        Next
        ValidateSale_()
        Return True
    End Function

    ''' <summary>
    ''' Returns True and does nothing when there is no file or the operation has no photo more-info
    ''' code. Otherwise it stores the file name without its extension and copies the file,
    ''' overwriting, into the Photo and PRINT\PHOTO folders. For example, C:\in\abc.jpg stores abc
    ''' and writes abc.jpg to both folders. A copy failure is logged and returns False.
    ''' </summary>
    Friend Function SetPhoto(ByVal saleOpe As GSaleOpe, ByVal photoFilename As String) As Boolean
        If String.IsNullOrEmpty(photoFilename) Or String.IsNullOrEmpty(saleOpe.CodeMIPhoto) Then
            Return True
        End If
        Dim fi As New IO.FileInfo(photoFilename)
        saleOpe.PhotoFilename = fi.Name.Substring(0, fi.Name.Length - fi.Extension.Length)
        Try
            File.Copy(photoFilename, Path.Combine(GB.GLocalPath, "Photo\" & fi.Name), True)
            File.Copy(photoFilename, Path.Combine(GB.GLocalPath, "PRINT\PHOTO\" & fi.Name), True)
        Catch ex As Exception
            LogError("Copy photo filename failed: " & ex.Message)
            Return False
        End Try
        Return True
    End Function


    ''' <summary>
    ''' Fills every operation from the ticket data, then adds this sale to SaleInfos. It runs only
    ''' after all quantities and photos have been set.
    ''' </summary>
    Private Sub ValidateSale_()
        PrepareEdit()
        SaleInfos.Add(Me)
    End Sub

    ''' <summary>
    ''' Accepts only an item from ITick.GetAdditionalProducts() that is marked optional. Calling it
    ''' twice with the same product adds two link operations. The link is added after any mandatory
    ''' ones, which affects the position mapping during issuing.
    ''' </summary>
    Public Function ValidateAdditionalProduct(ByVal additionalProduct As GLinkTicketInfo) As Boolean
        If Array.IndexOf(ITick.GetAdditionalProducts(), additionalProduct) < 0 Then
            LogError("Cannot validate this additional product since it does not belong to the main product.")
            Return False
        End If
        If Not additionalProduct.LinkOptional Then
            LogError("Cannot validate this additional product since it's not an optional product.")
            Return False
        End If
        LinkOpes.Add(New GSaleOpeLink(additionalProduct, MainOpe))
        Return True
    End Function

    ''' <summary>
    ''' Records the sale as already issued to the given carrier. An id without a dash gets the 01-
    ''' prefix, so ABC becomes 01-ABC. The main operation counts all asked units as printed and
    ''' keeps that id as its only UTID.
    ''' </summary>
    Public Function DtaReloadAtGate(ByVal dataCarrierId As String) As Boolean
        If Not dataCarrierId.Contains("-") Then dataCarrierId = "01-" & dataCarrierId
        Me.MainOpe.SOpe.RealNumberOfPrinted = Me.MainOpe.QtyAsked
        Me.MainOpe._UTIDs = New String(0) {}
        Me.MainOpe._UTIDs(0) = dataCarrierId
        Return True
    End Function

    ''' <summary>
    ''' The three fields hold the details of the last issuing failure. StartIssuing resets them, and
    ''' UpdateIssuing_ fills them when a request ends in error.
    ''' </summary>
    Private _lastPrintErrorCode As EPrintError
    Private _lastprintBlockedSerialNumbers As List(Of String)
    Private _lastprintErrorSerialNumber As String
    ''' <summary>
    ''' Last state returned by StartIssuing or UpdateIssuing. Not every early return updates it.
    ''' </summary>
    Friend IssuingStatus As EStatePrintTicket
    ''' <summary>
    ''' Clears the error details and locks the reserved order. Unless printing is turned off, it
    ''' queues requests for the main product and for the links printed apart. It then selects the
    ''' first operation to follow. OK means there is nothing to wait for, and InProgress means the
    ''' caller must poll UpdateIssuing.
    ''' </summary>
    Public Function StartIssuing() As EStatePrintTicket
        Me._lastPrintErrorCode = EPrintError.ERSSuccess
        Me._lastprintErrorSerialNumber = ""
        Me._lastprintBlockedSerialNumbers = New List(Of String)
        If Not LockReservedOrder() Then
            Me._lastPrintErrorCode = EPrintError.ERSReservedOrderLocked
            Return EStatePrintTicket.EPrintingError
        End If

        ' With printing turned off, no request is queued. UpdateIssuing_ later marks the asked
        ' quantities as printed.
        If Not GGlobal.bNoPrint Then
            'We edit only the main product if it has quantity
            'in order to avoid double ticket numbers
            If Me.MainOpe.Ticket.Printable.Value Then
                'Avoid printing a ticket with quantity 0
                If Me.MainOpe.QtyAsked = 0 Then
                    ' This returns before any printed-apart link is queued and before
                    ' IssuingStatus is set.
                    Return EStatePrintTicket.EPrintingOK
                End If
                EditOperation(Me.MainOpe)
            End If
            For Each op As GSaleOpeLink In Me.LinkOpes
                ' Links not printed apart get no request of their own. InfoToEdit adds them as
                ' extra ticket codes on each main request.
                If op.AdditionalProduct._bPrintApart Then
                    EditOperation(op)
                End If
            Next
        End If

        ' Init des numéro de ticket qui vont etre modifer
        If Not FindFirstEditOperation() Then
            Me.IssuingStatus = EStatePrintTicket.EPrintingOK
            Return IssuingStatus
        End If
        ' At least one operation has its own tickets, so the caller must keep calling
        ' UpdateIssuing until it leaves InProgress.
        Me.IssuingStatus = EStatePrintTicket.EPrintingInProgress
        Return Me.IssuingStatus
    End Function

    ''' <summary>
    ''' Returns the details recorded by the last failing poll, or the success values set by
    ''' StartIssuing.
    ''' </summary>
    Public Function GetPrintErrorDetail() As PrintErrorDetail
        Return New PrintErrorDetail(Me._lastPrintErrorCode, Me._lastprintErrorSerialNumber, Me._lastprintBlockedSerialNumbers)
    End Function

    ''' <summary>
    ''' Re-locks the reserved order on every poll. If the lock fails it returns error without
    ''' touching IssuingStatus.
    ''' </summary>
    Public Function UpdateIssuing() As EStatePrintTicket
        If Not LockReservedOrder() Then
            Return EStatePrintTicket.EPrintingError
        End If
        Me.IssuingStatus = UpdateIssuing_()
        Return Me.IssuingStatus
    End Function

    ''' <summary>
    ''' Makes one polling step. It looks up the device request for the next unit of EditSaleOpe and
    ''' acts on its status. It advances to the next operation once all units of the current one are
    ''' done, and on a failure it rolls back and reports an error.
    ''' </summary>
    Private Function UpdateIssuing_() As EStatePrintTicket

        ' Without printing, the main operation and every link printed apart are counted as fully
        ' printed. Carried links (-2) stay untouched.
        If GGlobal.bNoPrint Then
            MainOpe.SOpe.RealNumberOfPrinted = MainOpe.QtyAsked
            For Each SOpeLink As GSaleOpeLink In LinkOpes
                With SOpeLink.SOpe
                    If .NumberOfPrinted <> -2 Then
                        .RealNumberOfPrinted = .Quantity
                    End If
                End With
            Next
            Return EStatePrintTicket.EPrintingOK
        End If

        ' This is reached when StartIssuing found no operation to follow.
        If EditSaleOpe Is Nothing Then
            Return EStatePrintTicket.EPrintingOK
        End If

        ' Short pause so that repeated polls do not hammer the device request store.
        Sleep(100)

        With EditSaleOpe.SOpe
            Dim Request As New GDevice.GRequest
            ' The code targets the next unprinted unit and matches the code EditOperation built
            ' for it. For example, NumFirstTicket 500, NumControlTicket 800 and one unit printed
            ' give NumOrder 2 and the code 999999-501-801.
            Request.Code.Value = MakeRequestCode(EditSaleOpe.SOpe, .RealNumberOfPrinted + 1)
            ' If the request is not found, it counts as still being handled, and the poll returns
            ' InProgress without changing anything.
            If Not GDev.FindRequestInProcess(GSL.SCashState.CashDeskCode, Request.Code, EditSaleOpe.SSupport.Printer.LocalPrinterCode, EditSaleOpe.SSupport.Printer.DistantPrinterCode, Request) Then

                '//////////////////////////////////////////////////////////////////////////////////////////

                '    La demande est en cours de traitement dans la borne
                'on attend la mise a jour de la demande de la part de l'UI

                '//////////////////////////////////////////////////////////////////////////////////////////
                Return EStatePrintTicket.EPrintingInProgress
            End If

            ' Identifiers are stored only once the device reports the unit done and has given it a
            ' serial number.
            If Request.Status = GDevice.GDeclaration.ERequestStatus.EReqStatusExecDone And Request.SerialNumber.Value <> "" Then

                If EditSaleOpe Is MainOpe Then
                    Dim NumControlTicket As Integer
                    Dim RTicketCode As GDevice.GRTicketCode
                    Dim SaleOpe As GSaleOpe
                    ' Carried links are those not printed on their own. InfoToEdit put their
                    ' ticket codes on the main request after the main code.
                    Dim CarriedOpes As List(Of GSaleOpeLink) = LinkOpes.FindAll(Function(l) l.SOpe.NumberOfPrinted = -2)
                    For Each RTicketCode In Request.RTicketsCodes
                        NumControlTicket = Request.RTicketsCodes.IndexOf(RTicketCode)
                        SaleOpe = Nothing
                        ' Position 1 in RTicketsCodes is the main product's own ticket. Positions
                        ' 2 and up map in order onto the carried links, and positions past the end
                        ' of that list are skipped. This relies on InfoToEdit adding the carried
                        ' link codes after the main code, in LinkOpes order.
                        If NumControlTicket = 1 Then
                            SaleOpe = MainOpe
                        ElseIf NumControlTicket - 2 < CarriedOpes.Count Then
                            SaleOpe = CarriedOpes(NumControlTicket - 2)
                        End If
                        If Not SaleOpe Is Nothing Then
                            SaveUTID_UPID(Request, RTicketCode, SaleOpe)
                        End If
                    Next
                Else
                    ' A printed-apart link's request carries only its own code, at the first
                    ' position of the one-based collection.
                    If Request.RTicketsCodes.Count > 0 Then
                        SaveUTID_UPID(Request, Request.RTicketsCodes(1), EditSaleOpe)
                    End If
                End If

                'Photo control if the access control version is on
                DoPhotoControl(Request, EditSaleOpe)

            End If

            ' The status decides whether to keep waiting, count a unit as printed, or treat the
            ' request as failed.
            Select Case Request.Status

                ' Paper confirmation moves the request on to execution, and the new status is
                ' written back to the stored request.
                Case GDevice.GDeclaration.ERequestStatus.EReqStatusPaperOk
                    Request.Status = GDevice.GDeclaration.ERequestStatus.EReqStatusExecInProgress
                    Request.UpdateInProcess()

                ' The finished request is removed and counted. For example, with Quantity 3 the
                ' third done request moves on to the next operation in EditOpes, or ends issuing
                ' with OK when there is none left.
                Case GDevice.GDeclaration.ERequestStatus.EReqStatusExecDone
                    Request.DeleteInProcess(False)
                    .RealNumberOfPrinted += 1
                    If .RealNumberOfPrinted = .Quantity Then
                        If Not FindNextEditOperation() Then

                            KillPhotos()

                            '//////////////////////////////////////////////////////////////////////////////////////////
                            'FIN IMPRESSION
                            '//////////////////////////////////////////////////////////////////////////////////////////

                            Return EStatePrintTicket.EPrintingOK

                        End If
                    End If

                ' These statuses are intermediate, so the code falls through and returns
                ' InProgress.
                Case GDevice.GDeclaration.ERequestStatus.EReqStatusChange, GDevice.GDeclaration.ERequestStatus.EReqStatusSent, GDevice.GDeclaration.ERequestStatus.EReqStatusExecInProgress, GDevice.GDeclaration.ERequestStatus.EReqStatusWaiting, GDevice.GDeclaration.ERequestStatus.EReqStatusInit, GDevice.GDeclaration.ERequestStatus.EReqStatusPaperOut

                ' Every other status is a failure. It is translated into an EPrintError code that
                ' GetPrintErrorDetail reports.
                Case Else

                    Select Case Request.Status

                        Case GDevice.GDeclaration.ERequestStatus.EReqStatusSDBadFormated
                            Me._lastPrintErrorCode = EPrintError.ERSDataCarrierNotAllowed

                        Case GDevice.GDeclaration.ERequestStatus.EReqStatusSDExist
                            Me._lastPrintErrorCode = EPrintError.ERSSDExist

                        Case GDevice.GDeclaration.ERequestStatus.EReqStatusALPNotFree
                            Me._lastPrintErrorCode = EPrintError.ERSSingleUse

                        Case GDevice.GDeclaration.ERequestStatus.EReqStatusSDKCFull
                            Me._lastPrintErrorCode = EPrintError.ERSSDKCFull

                        Case GDevice.GDeclaration.ERequestStatus.EReqStatusAutorisationNotOK
                            Me._lastPrintErrorCode = EPrintError.ERSNotEnoughAutorisation

                        Case GDevice.GDeclaration.ERequestStatus.EReqStatusCannotRead
                            Me._lastPrintErrorCode = EPrintError.ERSBadOrMissingKeycard

                        Case GDevice.GDeclaration.ERequestStatus.EReqStatusCardDamaged
                            Me._lastPrintErrorCode = EPrintError.ERSDamagedKeycard

                        Case GDevice.GDeclaration.ERequestStatus.EReqStatusSDTooFar
                            Me._lastPrintErrorCode = EPrintError.ERSCodingFailedKeycardTooFarFromAntenna

                        Case Else
                            Me._lastPrintErrorCode = EPrintError.UnknownError

                    End Select
                    ' Serial number of the unit that failed, reported through GetPrintErrorDetail.
                    Me._lastprintErrorSerialNumber = Request.SerialNumber.Value

                    ' In dynamic-price mode, with printable additional products and outside a
                    ' reservation, one failure cancels the whole sale. Every operation already
                    ' encoded has its permissions revoked and its keycards blocked. Its printed
                    ' count drops to 0, and its UTIDs move into the blocked list. Operations
                    ' without their own print get Quantity 0, so a main operation of that kind
                    ' writes no record in UpdateSale.
                    If bDTAMode AndAlso MainOpe.HasPrintableAdditionalProducts AndAlso Not GGlobal.IsReservation() Then
                        If MainOpe.IsPrintable Then
                            RevokePermissionAndBlockKeycard(MainOpe)
                            MainOpe.SOpe.RealNumberOfPrinted = 0
                            If MainOpe.UTIDs IsNot Nothing Then
                                Me._lastprintBlockedSerialNumbers.AddRange(MainOpe.UTIDs)
                                MainOpe._UTIDs = Nothing
                            End If
                        Else
                            MainOpe.SOpe.Quantity = 0
                        End If
                        For Each ad In LinkOpes
                            If ad.IsPrintable Then
                                RevokePermissionAndBlockKeycard(ad)
                                ad.SOpe.RealNumberOfPrinted = 0
                                If ad.UTIDs IsNot Nothing Then
                                    Me._lastprintBlockedSerialNumbers.AddRange(ad.UTIDs)
                                    ad._UTIDs = Nothing
                                End If
                            Else
                                ad.SOpe.Quantity = 0
                            End If
                        Next
                    End If

                    ' Updates the reserved order after the rollback, before the last ticket number
                    ' is computed.
                    UpdateReservedOrder()

                    ' Last ticket number actually used. For example, a first ticket of 500 with 2
                    ' units printed gives 501.
                    GGlobal.SCSNumLastTicket = .NumFirstTicket + .RealNumberOfPrinted - 1

                    LogError("Print error " & .TicketCode.Value & .Usage & " " & GDevice.GRequest.GetStatus(Request.Status) & " " & Request.StatusText)

                    ' Cancels every pending request of this cash desk, so no later unit of this
                    ' sale is produced.
                    GDev.CancelRequest(GSL.SCashState.CashDeskCode.Value & "_*.*")
                    ' The failed request is reset to its initial status and written back to the
                    ' stored request.
                    Request.Status = GDevice.GDeclaration.ERequestStatus.EReqStatusInit
                    Request.UpdateInProcess()

                    ' Removes the photo copies, since issuing stops here.
                    KillPhotos()

                    '//////////////////////////////////////////////////////////////////////////////////////////
                    ' ERREUR D'IMPRESSION
                    '//////////////////////////////////////////////////////////////////////////////////////////

                    Return EStatePrintTicket.EPrintingError

            End Select

        End With

        '//////////////////////////////////////////////////////////////////////////////////////////

        '    La demande est en cours de traitement dans la borne
        'on attend la mise a jour de la demande de la part de l'UI

        '//////////////////////////////////////////////////////////////////////////////////////////
        Return EStatePrintTicket.EPrintingInProgress
    End Function

    ''' <summary>
    ''' Stores the data carrier serial number, and any permission ids, at the unit index of the
    ''' operation. The index is the request's control number minus the operation's first control
    ''' number. For example, 803 - 801 gives index 2, the third unit. Indexes outside 0 to
    ''' Quantity-1 are ignored.
    ''' </summary>
    Private Sub SaveUTID_UPID(ByVal request As GDevice.GRequest, ByVal rticket As GDevice.GRTicketCode, ByVal saleope As GSaleOpe)
        Dim NumControlTicket As Integer = request.GetControlNumber() - saleope.SOpe.NumControlTicket
        If NumControlTicket < 0 Or NumControlTicket >= saleope.SOpe.Quantity Then
            Return
        End If
        ' ReDim Preserve resizes the array to index+1 elements and keeps the entries that fit, so
        ' units can be filled one at a time as they finish.
        ReDim Preserve saleope._UTIDs(NumControlTicket)
        saleope._UTIDs(NumControlTicket) = request.SerialNumber.Value
        If Not String.IsNullOrEmpty(rticket.PermissionUPID) Then
            ReDim Preserve saleope._UPIDs(NumControlTicket)
            saleope._UPIDs(NumControlTicket) = rticket.PermissionUPID
            ' The permission serial array is sized to the full quantity on first use, so later
            ' units never resize it.
            If saleope._PSRNMs Is Nothing Then
                ReDim saleope._PSRNMs(saleope.SOpe.Quantity - 1)
            End If
            ' When no permission serial number is given, the permission UPID is stored in its
            ' place.
            If Not String.IsNullOrEmpty(rticket.PermissionSerialNumber) Then
                saleope._PSRNMs(NumControlTicket) = rticket.PermissionSerialNumber
            Else
                saleope._PSRNMs(NumControlTicket) = rticket.PermissionUPID
            End If
        End If

        ' Barcode ids are filled only for order items whose serial number starts with 12-. The
        ' first three characters are dropped, so 12-ABC gives ABC.
        If saleope._OrderItem IsNot Nothing And request.SerialNumber.Value.StartsWith("12-") Then
            If saleope._OrderItem.BarcodeIds Is Nothing Then
                ReDim saleope._OrderItem.BarcodeIds(saleope.SOpe.Quantity - 1)
            End If
            If Not String.IsNullOrEmpty(rticket.PermissionUPID) Then
                saleope._OrderItem.BarcodeIds(NumControlTicket).SerialNumber = request.SerialNumber.Value.Substring(3)
                saleope._OrderItem.BarcodeIds(NumControlTicket).PermissionId = rticket.PermissionUPID
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the main operation itself, not a copy, so its state stays live while issuing goes
    ''' on.
    ''' </summary>
    Public Function GetStatusMainProduct() As GSaleOpeMain
        Return MainOpe
    End Function

#End Region

#Region "Private Function"

    ''' <summary>
    ''' Each mandatory linked ticket gets its own link operation bound to the main operation.
    ''' Optional tickets wait for ValidateAdditionalProduct.
    ''' </summary>
    Private Sub CopyNotOptionalLinkTickets()
        Dim LinkTicket As GLinkTicketInfo
        Dim NewSOpeLink As GSaleOpeLink
        For Each LinkTicket In ITick._LinkTickets
            If Not LinkTicket._LinkOptional Then
                NewSOpeLink = New GSaleOpeLink(LinkTicket, Me.MainOpe)
                LinkOpes.Add(NewSOpeLink)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds EditOpes from the main operation and the links that print on their own, in that
    ''' order. It then selects the first entry. An empty list returns False.
    ''' </summary>
    Private Function FindFirstEditOperation() As Boolean
        EditSaleOpe = Nothing
        NumEditSOpe = 0

        EditOpes = New List(Of GSaleOpe)

        ' Operations marked -2 produce no requests of their own, so there is nothing to poll for
        ' them.
        If MainOpe.SOpe.NumberOfPrinted <> -2 Then EditOpes.Add(MainOpe)
        For Each opeLink In Me.LinkOpes
            If opeLink.SOpe.NumberOfPrinted <> -2 Then EditOpes.Add(opeLink)
        Next

        Return FindNextEditOperation()
    End Function

    ''' <summary>
    ''' Advances the one-based cursor. With two entries, calls give entry 0, then entry 1, then
    ''' False. On False, EditSaleOpe still points at the last entry.
    ''' </summary>
    Private Function FindNextEditOperation() As Boolean
        NumEditSOpe += 1
        If NumEditSOpe > EditOpes.Count Then
            Return False
        End If

        EditSaleOpe = EditOpes(NumEditSOpe - 1)
        Return True

    End Function

    ''' <summary>
    ''' Deletes the copies that SetPhoto made for every operation. In the print folder it matches
    ''' any extension, while in the Photo folder it removes only the .JPG name. Any error is
    ''' ignored, so cleanup never stops issuing.
    ''' </summary>
    Private Sub KillPhotos()
        For Each SaleOpe In MainAndLinkOpes
            Dim photoFileName As String = SaleOpe.PhotoFilename
            If Not String.IsNullOrEmpty(photoFileName) Then
                'Ajout try pour ne pas avoir les erreurs
                Try
                    For Each printPhoto As String In Directory.GetFiles(GB.GLocalPath & "\PRINT\PHOTO", photoFileName & ".*")
                        File.Delete(printPhoto)
                    Next
                    System.IO.File.Delete(GB.GLocalPath & "\Photo\" & photoFileName & ".JPG")
                Catch
                    'Le try est là pour éviter que le programme ne crash mais
                    'pas pour qu'il log une erreur.
                    'Entre autres le fichier peut avoir déjà été supprimé.
                End Try
            End If
        Next
    End Sub

#End Region

#Region "Add Sale"

    ''' <summary>
    ''' Turns the issued state into stored records. Printed operations are recorded with their real
    ''' printed counts, and carried links with their ticket counts. Each record then gets its
    ''' support, serial, photo, card, reservation and caution details. The first failing step
    ''' returns False, and records already added stay added.
    ''' </summary>
    Friend Function UpdateSale(ByVal bVoucher As Boolean) As Boolean
        ' One internal reference identifies the main operation, and every link records it as
        ' MainInternalRef.
        Dim SOpeInternalRef As Double = GGlobal.MSale.GetSOpeInternalRef()

        With Me.MainOpe.SOpe
            If bVoucher Then
                .OperationType = EOperation.OpeVoucher
            Else
                .OperationType = EOperation.OpeSale
            End If

            .InternalRef = SOpeInternalRef

            ' A printed operation records what was really printed, not what was asked. For
            ' example, 3 asked and 2 printed at 20 gives Quantity 2 and Amount 40.
            If .NumberOfPrinted <> -2 Then
                .Quantity = .RealNumberOfPrinted
                .NumberOfPrinted = .RealNumberOfPrinted
            End If
            .Amount.Value = .Quantity * .TicketPrice.Value
            .CurrencyAmount.Value = .Amount.Value
            .Amountlabel.Value = GD.MainCurrency.FormatCurr(.Amount.Value)
        End With

        ' A main operation with nothing to record returns True before any link is processed.
        If Me.MainOpe.SOpe.Quantity = 0 Then Return True
        If Not Me.MainOpe.SOpe.AddNew() Then Return False
        If Not AddSSaleSupport(MainOpe) Then Return False
        If Not AddMISerialNumber(MainOpe) Then Return False
        If Not AddMIPhoto(MainOpe) Then Return False
        If Not AddMoreInfoCard(MainOpe.SOpe) Then Return False
        ' Reservation more-info is written, but a failure here does not stop the sale.
        Call AddMIReservation(MainOpe)
        If MainOpe.bWithCaution Then
            If Not AddCaution(MainOpe) Then Return False
        End If

        For Each SaleOpe As GSaleOpeLink In LinkOpes
            Dim SOpe As GSale.GSOperation = SaleOpe.SOpe
            Dim link As GLinkTicketInfo = SaleOpe.AdditionalProduct

            With SOpe
                If bVoucher Then
                    .OperationType = EOperation.OpeVoucherLink
                Else
                    .OperationType = EOperation.OpeSaleLink
                End If

                .InternalRef = GGlobal.MSale.GetSOpeInternalRef
                .MainInternalRef = SOpeInternalRef

                ' A carried link takes its count from NumberOfPrintedTickets. A printed-apart link
                ' with nothing printed is skipped entirely.
                If .NumberOfPrinted = -2 Then
                    .Quantity = SaleOpe.NumberOfPrintedTickets
                Else
                    If .RealNumberOfPrinted = 0 Then
                        Continue For
                    End If

                    .Quantity = .RealNumberOfPrinted
                    .NumberOfPrinted = .RealNumberOfPrinted

                    ' The caution operation reads the link's InternalRef and OperationType, which
                    ' are already set above, even though the link itself is added after it.
                    If SaleOpe.bWithCaution Then
                        If Not AddCaution(SaleOpe) Then
                            Return False
                        End If
                    End If

                End If
                .Amount.Value = .TicketPrice.Value * .Quantity
                .CurrencyAmount.Value = .Amount.Value
                .Amountlabel.Value = GD.MainCurrency.FormatCurr(.Amount.Value)
            End With

            If Not SOpe.AddNew() Then Return False
            If Not AddSSaleSupport(SaleOpe) Then Return False
            If Not AddMISerialNumber(SaleOpe) Then Return False
            If Not AddMIPhoto(SaleOpe) Then Return False
            Call AddMIReservation(SaleOpe)
            ' Card more-info goes only on mandatory links. Optional additional products are
            ' recorded without it.
            If Not link._LinkOptional Then
                If Not AddMoreInfoCard(SOpe) Then
                    Return False
                End If
            End If

        Next

        Return True
    End Function

    ''' <summary>
    ''' Writes a separate operation for the caution product of an operation, with the same quantity
    ''' and validity. It is tied to the operation through CautionInternalRef and to the sale's main
    ''' operation through MainInternalRef. Each stored serial number of the operation is then added
    ''' as a CTNUM row. Without a caution product it returns True and writes nothing.
    ''' </summary>
    Private Function AddCaution(ByVal saleOpe As GSaleOpe) As Boolean
        Dim SOpeMain As GSale.GSOperation = saleOpe.SOpe
        Dim SOpeCaution As New GSale.GSOperation
        Dim Caution As GLinkTicketInfo = saleOpe._Caution

        If Caution Is Nothing Then
            Return True
        End If

        With SOpeCaution
            .InternalRef = GGlobal.MSale.GetSOpeInternalRef()
            ' For a link, MainInternalRef points to the sale's main operation. Otherwise it points
            ' to the operation itself.
            If GSL.IsLinkOperation(SOpeMain.OperationType) Then
                .MainInternalRef = SOpeMain.MainInternalRef
            Else
                .MainInternalRef = SOpeMain.InternalRef
            End If
            .CautionInternalRef = SOpeMain.InternalRef
            .NumFirstTicket = SOpeMain.NumFirstTicket
            .Voucher.Value = GGlobal.NumVoucher.Value
            .CompanyCode.Value = SOpeMain.CompanyCode.Value
            .OperationType = GSL.LinkToMainOperation(SOpeMain.OperationType)
            .TransactionCode = SOpeMain.TransactionCode
            .RealNumberOfPrinted = 0
            ' The caution is never printed, so it is marked -2 like other non-printed operations.
            .NumberOfPrinted = -2
            .NumberOfDuplicate = -2
            .Deposit.Value = SOpeMain.Deposit.Value
            .MainCurrencyCode.Value = SOpeMain.MainCurrencyCode.Value
            .CurrencyCode.Value = SOpeMain.CurrencyCode.Value
            .DiscountRate.Value = 0
            .ContractCustomerCode.Value = SOpeMain.ContractCustomerCode.Value
            .ClientCompanyCode.Value = SOpeMain.ClientCompanyCode.Value
            .ClientCode.Value = SOpeMain.ClientCode.Value
            .OrderCompanyCode.Value = SOpeMain.OrderCompanyCode.Value
            .OrderCode.Value = SOpeMain.OrderCode.Value
            .ExternalRef.Value = SOpeMain.ExternalRef.Value
            .PriceGroupCode.Value = SOpeMain.PriceGroupCode.Value
            .TicketCode.Value = Caution.TicketCode
            .TicketCompanyCode.Value = Caution._Ticket.CompanyCode.Value
            .TicketMinUnit = Caution.MinUnit
            .Label.Value = Caution.Label
            .TicketLabel.Value = Caution.Label
            .StartValidityDate.Value = SOpeMain.StartValidityDate.Value
            .EndValidityDate.Value = SOpeMain.EndValidityDate.Value
            .Usage = Caution.MinUnit
            .TicketPrice.Value = Caution.UnitPrice
            .CurrencyTicketPrice.Value = .TicketPrice.Value
            .TaxRate.Value = Caution._TaxRate
            .LinkQuantity = 1
            .Quantity = SOpeMain.Quantity
            .Amount.Value = .TicketPrice.Value * .Quantity
            .CurrencyAmount.Value = .Amount.Value
            .Amountlabel.Value = GD.MainCurrency.FormatCurr(.Amount.Value)
        End With

        If Not SOpeCaution.AddNew() Then Return False

        ' NumOrder is the array index plus one, so each serial stays tied to its unit even when
        ' earlier slots are empty.
        If saleOpe._UTIDs IsNot Nothing Then
            For UTID_Count As Integer = 0 To saleOpe._UTIDs.Length - 1
                Dim UTID As String = saleOpe._UTIDs(UTID_Count)
                If String.IsNullOrEmpty(UTID) Then Continue For
                Dim SSaleMoreInfo As New GSale.GSSaleMoreInfo
                With SSaleMoreInfo
                    .Code.Value = "CTNUM"
                    .Info.Value = UTID
                    .NumOrder = UTID_Count + 1
                    .Quantity = 1
                    .Store.Value = True
                End With
                If Not SOpeCaution.AddNewSSaleMoreInfo(SSaleMoreInfo) Then Return False
            Next
        End If

        Return True
    End Function

    ''' <summary>
    ''' Used only with the ACS access control. It copies the operation's local photo into the shared
    ''' Photo\Control folder, under a name built by GD.PhotoFileName from the request and an end
    ''' validity date. A deposit request takes the configured end date instead of the request's stop
    ''' date. A copy failure is only traced.
    ''' </summary>
    Private Sub DoPhotoControl(ByVal request As GDevice.GRequest, ByVal saleope As GSaleOpe)

        If GAccessControl.CurrentAccessControlType = GAccessControl.AccessControlTypeEnum.ACSAccessControl Then


            Dim PhotoFileName As String
            Dim FileName As String
            Dim DestinationPath As String

            Dim Photo As String = saleope.PhotoFilename
            If String.IsNullOrEmpty(Photo) Then Return

            FileName = GB.GLocalPath & "\Photo\" & Photo & ".JPG"

            If request.SerialNumber.Value <> "" And Me.ITick.HasPhoto Then

                Dim EndValidity As Date

                If request.IsDeposit Then
                    EndValidity = GD.GDConfig.EndDate.Value
                Else
                    EndValidity = request.StopValidityDate.Value
                End If

                PhotoFileName = GD.PhotoFileName(request, EndValidity)

                If PhotoFileName <> "" Then

                    DestinationPath = GD.GSharedPath & "\Photo\Control"

                    GB.MakeDirectory(DestinationPath)

                    If Not GB.CopyFile(FileName, DestinationPath & "\" & PhotoFileName) Then
                        GGlobal.Trace(GBasicCS.TraceLevel.TraceError, "DoPhotoControl: Error saving photo <" & DestinationPath & "> : " & Err.Description & ":" & Err.Number)
                    End If
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Writes one more-info row per stored carrier serial (CTNUM), permission UPID (UPID) and
    ''' permission serial (PSRNM). Empty slots are skipped, and NumOrder keeps the unit position.
    ''' The first failed insert returns False.
    ''' </summary>
    Private Function AddMISerialNumber(ByVal saleope As GSaleOpe) As Boolean

        If saleope._UTIDs IsNot Nothing Then
            For UTID_Count As Integer = 0 To saleope._UTIDs.Length - 1
                Dim UTID As String = saleope._UTIDs(UTID_Count)
                If String.IsNullOrEmpty(UTID) Then Continue For
                Dim SSaleMoreInfo As New GSale.GSSaleMoreInfo
                With SSaleMoreInfo
                    .Code.Value = "CTNUM"
                    .Info.Value = UTID
                    .NumOrder = UTID_Count + 1
                    .Quantity = 1
                    .Store.Value = True
                End With
                If Not saleope.SOpe.AddNewSSaleMoreInfo(SSaleMoreInfo) Then Return False
            Next
        End If

        If saleope._UPIDs IsNot Nothing Then
            For UPID_Count As Integer = 0 To saleope._UPIDs.Length - 1
                Dim UPID As String = saleope._UPIDs(UPID_Count)
                If String.IsNullOrEmpty(UPID) Then Continue For
                Dim SSaleMoreInfo As New GSale.GSSaleMoreInfo
                With SSaleMoreInfo
                    .Code.Value = "UPID"
                    .Info.Value = UPID
                    .NumOrder = UPID_Count + 1
                    .Quantity = 1
                    .Store.Value = True
                End With
                If Not saleope.SOpe.AddNewSSaleMoreInfo(SSaleMoreInfo) Then Return False
            Next
        End If

        If saleope._PSRNMs IsNot Nothing Then
            For PSRNM_Count As Integer = 0 To saleope._PSRNMs.Length - 1
                Dim PSRNM As String = saleope._PSRNMs(PSRNM_Count)
                If String.IsNullOrEmpty(PSRNM) Then Continue For
                Dim SSaleMoreInfo As New GSale.GSSaleMoreInfo
                With SSaleMoreInfo
                    .Code.Value = "PSRNM"
                    .Info.Value = PSRNM
                    .NumOrder = PSRNM_Count + 1
                    .Quantity = 1
                    .Store.Value = True
                End With
                If Not saleope.SOpe.AddNewSSaleMoreInfo(SSaleMoreInfo) Then Return False
            Next
        End If

        Return True
    End Function

    ''' <summary>
    ''' Copies each order attribute as a more-info row. It skips attributes whose more-info is
    ''' unknown, system-only or hidden. No order item, or no attributes, means True with nothing
    ''' written.
    ''' </summary>
    Private Function AddMIReservation(ByVal saleope As GSaleOpe) As Boolean
        If saleope._OrderItem Is Nothing OrElse saleope._OrderItem.Attributes Is Nothing OrElse saleope._OrderItem.Attributes.Count = 0 Then Return True
        For Each Attr As GGCLient.GSMIOrder In saleope._OrderItem.Attributes
            Dim Mi As GData.GMoreInfo = GData.GDataProxy.GetMoreInfo(Attr.MoreInfoCompanyCode, Attr.MoreInfoCode)
            If Mi Is Nothing OrElse Mi.InfoSys.Value OrElse Mi.MIType = GData.GDeclaration.EMoreInfoType.Hide Then
                Continue For
            End If
            Dim SSaleMoreInfo As New GSale.GSSaleMoreInfo
            With SSaleMoreInfo
                .Code.Value = Attr.MoreInfoCode.Value
                .Info.Value = Attr.Info.Value
                .NumOrder = Attr.NumOrder
                .Quantity = 1
                .Store.Value = True
            End With
            If Not saleope.SOpe.AddNewSSaleMoreInfo(SSaleMoreInfo) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Adds one photo more-info row per unit, all with the same file name. A missing file name or a
    ''' missing photo code writes nothing.
    ''' </summary>
    Private Function AddMIPhoto(ByVal saleOpe As GSaleOpe) As Boolean
        'Add MI PHOTO
        Dim SOpe As GSale.GSOperation
        Dim CodeMiPhoto As String
        Dim photoFileName As String
        Dim i As Short
        Dim SSaleMoreInfo As GSale.GSSaleMoreInfo

        SOpe = saleOpe.SOpe
        CodeMiPhoto = saleOpe.CodeMIPhoto()
        photoFileName = saleOpe.PhotoFilename
        If photoFileName = "" Or CodeMiPhoto = "" Then
            Return True
        End If

        ' With Quantity 0 the loop does not run and no row is added.
        For i = 1 To SOpe.Quantity
            SSaleMoreInfo = New GSale.GSSaleMoreInfo
            With SSaleMoreInfo
                .Code.Value = CodeMiPhoto
                .Info.Value = photoFileName
                .NumOrder = i
                .Quantity = 1
                .Store.Value = True
            End With
            If Not SOpe.AddNewSSaleMoreInfo(SSaleMoreInfo) Then Return False
        Next

        Return True
    End Function

    ''' <summary>
    ''' Writes one support row giving the printer, support and paper source used, with the printed
    ''' quantity. Operations marked -2 were not printed and get no support row.
    ''' </summary>
    Private Function AddSSaleSupport(ByVal saleope As GSaleOpe) As Boolean
        Dim SOpe As GSale.GSOperation
        Dim SSaleSupport As GSale.GSSaleSupport

        SOpe = saleope.SOpe
        SSaleSupport = New GSale.GSSaleSupport
        If SOpe.NumberOfPrinted = -2 Then
            Return True
        End If

        With SSaleSupport
            .NumOrder = 1
            .Quantity = SOpe.NumberOfPrinted
            .LocalPrinterCode = saleope.SSupport.Printer.LocalPrinterCode
            .DistantPrinterCode = saleope.SSupport.Printer.DistantPrinterCode
            .PrinterTypeCode = saleope.SSupport.Printer.PrinterTypeCode
            .SupportCode.Value = saleope.SSupport.Support.Code.Value
            .PaperSource = saleope.SSupport.PrinterSource.Value
            .Duplicate.Value = False
            .RealQuantityUsed = SOpe.NumberOfPrinted
        End With
        Return SOpe.AddNewSSaleSupport(SSaleSupport)
    End Function


#End Region

#Region "Edit Sale"

    ''' <summary>
    ''' Copies ticket, price group, client, currency, validity and price data onto the main
    ''' operation and every link before issuing. EditOperation and InfoToEdit later read these
    ''' fields. Quantities come from QtyAsked, and every printed count starts at 0.
    ''' </summary>
    Private Sub PrepareEdit()
        GGlobal.SetContractCustomerAndVoucherToSOperation(MainOpe.SOpe)
        SetOrderToOperation(MainOpe.SOpe)

        With MainOpe.SOpe
            .LinkQuantity = 0
            .Quantity = MainOpe.QtyAsked
            .RealNumberOfPrinted = 0
            ' -2 marks an operation that is not printed. UpdateSale, SaveUTID_UPID and the issuing
            ' loop all test for this value.
            .NumberOfPrinted = IIf(MainOpe.Ticket.Printable.Value, 0, -2)
            .NumberOfDuplicate = -2
            .CompanyCode.Value = GGlobal.MyCompany.Code.Value
            .OperationType = EOperation.OpeSale
            .TransactionCode = GGlobal.SOpeTransaction.TransactionCode
            .Deposit.Value = MainOpe.Product.Deposit
            .MainCurrencyCode.Value = GD.MainCurrency.Code.Value
            .CurrencyCode.Value = GD.MainCurrency.Code.Value
            .DiscountRate.Value = 0
            If Not Client Is Nothing Then
                .ClientCompanyCode.Value = Client.CompanyCode.Value
                .ClientCode.Value = Client.Code.Value
            End If
            .PriceGroupCode.Value = ITick._PriceGroup.Code.Value
            .TicketMinUnit = ITick._Ticket.MinUnit
            .TicketCode.Value = ITick._Ticket.Code.Value
            .Usage = ITick._Usage
            .TicketCompanyCode.Value = ITick._Ticket.CompanyCode.Value
            .TicketLabel.Value = ITick._Ticket.Label.Value
            ' When bNoAccount is set, fixed validity dates are used and deposit is turned off.
            If bNoAccount Then
                .StartValidityDate.Value = #1/1/2010#
                .EndValidityDate.Value = #1/1/2010 11:59:00 PM#
                .Deposit.Value = False
            Else
                .StartValidityDate.Value = ITick._StartValidityDate.Value
                ITick._Ticket.CalculateStopValidityDateInPG(ITick._PriceGroup, _
                    .StartValidityDate, ITick._Usage, .EndValidityDate)
            End If
            .TaxRate.Value = ITick._TaxRate

            ' The label shows the start date alone when there is no end date or the end equals the
            ' start. Otherwise it shows the range.
            If .EndValidityDate.DateIsNull Or .StartValidityDate.Value = .EndValidityDate.Value Then
                .Label.Value = ITick._Ticket.Label.Value & vbNewLine & .StartValidityDate.DateFormatString()
            Else
                .Label.Value = ITick._Ticket.Label.Value & vbNewLine & .StartValidityDate.DateFormatString() & " -> " _
                    & .EndValidityDate.DateFormatString()
            End If
            .TicketPrice.Value = ITick._UnitPrice
            .CurrencyTicketPrice.Value = .TicketPrice.Value
        End With

        For Each SaleOpeLink In LinkOpes
            Dim Link As GLinkTicketInfo = SaleOpeLink.AdditionalProduct

            SetContractCustomerAndVoucherToSOperation(SaleOpeLink.SOpe)
            SetOrderToOperation(SaleOpeLink.SOpe)
            With SaleOpeLink.SOpe
                ' Each link keeps its own ticket, usage and price. Its quantity is the QtyAsked
                ' set during validation.
                .LinkQuantity = SaleOpeLink.LinkQuantity
                .Quantity = SaleOpeLink.QtyAsked
                .CompanyCode.Value = GGlobal.MyCompany.Code.Value
                .OperationType = EOperation.OpeSaleLink
                .TransactionCode = GGlobal.SOpeTransaction.TransactionCode
                .RealNumberOfPrinted = 0
                ' A link not printed apart is marked -2 and is carried on the main product's
                ' tickets.
                .NumberOfPrinted = IIf(Link._bPrintApart, 0, -2)
                .NumberOfDuplicate = -2
                .Deposit.Value = SaleOpeLink.AdditionalProduct.Deposit
                .MainCurrencyCode.Value = GD.MainCurrency.Code.Value
                .CurrencyCode.Value = GD.MainCurrency.Code.Value
                .DiscountRate.Value = 0
                If Not Client Is Nothing Then
                    .ClientCompanyCode.Value = Client.CompanyCode.Value
                    .ClientCode.Value = Client.Code.Value
                End If
                .PriceGroupCode.Value = ITick._PriceGroup.Code.Value
                .TicketCode.Value = Link._Ticket.Code.Value
                .TicketCompanyCode.Value = Link._Ticket.CompanyCode.Value
                .TicketMinUnit = Link._Ticket.MinUnit
                .Label.Value = Link._Ticket.Label.Value
                .TicketLabel.Value = Link._Ticket.Label.Value
                ' A link starts on the main product's start date, while its end date comes from
                ' its own ticket and usage.
                .StartValidityDate.Value = MainOpe.SOpe.StartValidityDate.Value
                .Usage = Link._Usage
                Link._Ticket.CalculateStopValidityDateInPG(ITick._PriceGroup, _
                     .StartValidityDate, .Usage, .EndValidityDate)
                .TicketPrice.Value = Link._UnitPrice
                .CurrencyTicketPrice.Value = .TicketPrice.Value
                .TaxRate.Value = Link._TaxRate
            End With
        Next

    End Sub

    ''' <summary>
    ''' Reserves ticket and control numbers for the asked quantity, fills the GD fields read by the
    ''' printing format, and builds one request per unit. Each request holds the operation's own
    ''' ticket code, plus, for the main sale, the carried links added by InfoToEdit.
    ''' PrintingFormat.PrepareToEdit then receives each one. A quantity of 0 reserves numbers but
    ''' builds no request.
    ''' </summary>
    Private Sub EditOperation(ByVal saleOpe As GSaleOpe)
        Dim SOpe As GSale.GSOperation = saleOpe.SOpe
        Dim NumOpe As Short = saleOpe.QtyAsked
        Dim PriceGroup As New GData.GPriceGroup
        Dim LocalPrinter As New GDevice.GPrinter
        Dim LocalComp As New GData.GCompany

        With SOpe
            ' Numbers are reserved for the whole quantity at once, and each unit then takes an
            ' offset from the first.
            .NumFirstTicket = GGlobal.MSale.GetNumFirstTicket(NumOpe)
            .NumControlTicket = GGlobal.MSale.GetNumControlTicket(NumOpe)

            GD.TicketToEdit = saleOpe.Ticket
            ' Update main ticket variables
            If TypeOf (saleOpe) Is GSaleOpeLink Then
                GD.MainTicketToEdit.MinUnit = MainOpe.SOpe.Usage
                GD.MainTicketToEdit.Code.Value = MainOpe.SOpe.TicketCode.Value
                GD.MainTicketToEdit.Label.Value = MainOpe.SOpe.TicketLabel.Value
            End If
            GD.CompanyToEdit.Value = GSL.SCashState.CompanyCode.Value
            GD.UserToEdit.Value = GSL.SCashState.UserCode.Value
            GD.CashDeskToEdit.Value = GSL.SCashState.CashDeskCode.Value
            GD.CashDeskModelToEdit.Value = GSL.SCashState.CashDeskModelCode.Value
            GD.UseTicketToEdit = .Usage
            GD.QuantitySaleToEdit = NumOpe
            GD.AccountingDateToEdit.Value = GSL.SCashState.AccountingDate.Value
            ' Deposit tickets are edited with no validity dates.
            If .Deposit.Value Then
                ' Fix deposit.
                GD.StartValidityDateToEdit.SetDateNull()
                GD.StopValidityDateToEdit.SetDateNull()
            Else
                GD.StartValidityDateToEdit.Value = .StartValidityDate.Value
                GD.StopValidityDateToEdit.Value = .EndValidityDate.Value
            End If
            GD.VoucherToEdit.Value = .Voucher.Value
            GD.OperationDateToEdit = .OperationDate.Value
            GD.OrderNumberToEdit = .OrderCode.Value
            GD.DiscountRateToEdit = 0

            ' Gestion des prix bruts et des prix escomptés.
            Dim pg = GData.GDataProxy.GetPriceGroup(.CompanyCode, .PriceGroupCode)
            If pg IsNot Nothing AndAlso pg.PGType = GData.GDeclaration.EPriceGroupType.Time Then
                Dim periodType As New GData.GPeriodType
                If pg.FindPeriodType(.StartValidityDate, periodType) Then
                    Dim price As New GData.GPrice
                    If GD.FindPrice(pg.CompanyCode, pg.Code, _
                        .TicketCompanyCode, .TicketCode, .TicketMinUnit, periodType.CompanyCode, periodType.Calendar_Code, periodType.Calendar_Type, periodType.Code, GD.MainCurrency.CompanyCode, GD.MainCurrency.Code, price) Then
                        If Not price.DiscountPrice.DoubleIsNull Then
                            GD.DiscountRateToEdit = price.DiscountPrice.Value
                        End If
                    End If
                End If
            End If

            ' Each request produces exactly one ticket. The batch fields below tell the device its
            ' place in the series.
            Const EditMainNbTicketPerRecord As Short = 1
            'Déclarer le nouvelle format des tickets
            Dim PrintingFormat As GData.GPrintingFormat
            Dim Request As GDevice.GRequest = New GDevice.GRequest
            Request.RequestType = GDevice.GDeclaration.ERequestType.ERequestTicket 'Choix du type de demande
            Request.CompanyCode.Value = GGlobal.MyCompany.Code.Value 'Choix de la societe
            Request.CashDeskCode.Value = GSL.SCashState.CashDeskCode.Value 'Choix du point de vente
            Request.CashDeskModelCode.Value = GSL.SCashState.CashDeskModelCode.Value 'Choix du modele de caisse
            Request.UserCode.Value = GSL.SCashState.UserCode.Value 'Choix de l'operateur

            Request.StartValidityDate.Value = .StartValidityDate.Value 'Affectation de la date de debut de validite du ticket
            Request.StopValidityDate.Value = .EndValidityDate.Value 'Affectation de la date de fin de validite
            Request.IsDeposit = .Deposit.Value 'Affectation du ticket depot
            Request.Quantity = EditMainNbTicketPerRecord 'Affectation de la quantite de ticket qui seront fabriquer par demande

            Request.ContractCustomerCode.Value = .ContractCustomerCode.Value

            GD.ResetAllClientValues()
            If saleOpe._OrderItem IsNot Nothing Then
                If saleOpe._OrderItem.Client IsNot Nothing Then
                    GGC.UpdateClientInfoToEdit(saleOpe._OrderItem.Client)
                End If
            Else
                If .ClientCode.Value <> "" Then
                    Request.ClientCode.Value = .ClientCode.Value
                    GGC.UpdateClientInfoToEdit(.CompanyCode, .ClientCode)
                End If
            End If

            Request.PriceGroupCode.Value = .PriceGroupCode.Value 'Affectation du code du groupe de prix
            ' The format key is the ticket code followed by the usage, the same key PrepareSale is
            ' expected to have loaded.
            PrintingFormat = collPrintingFormats.Item(.TicketCode.Value & .Usage) 'Affectation du format d'edition
            Request.PrintingFormatCode.Value = PrintingFormat.Code.Value

            Request.LocalPrinterCode = saleOpe.SSupport.Printer.LocalPrinterCode
            Request.DistantPrinterCode = saleOpe.SSupport.Printer.DistantPrinterCode
            ' In the extension and pay-later contexts, the device checks that the carrier in place
            ' is the one that was read.
            If Me.ITick.Context = GDeclaration.EContext.EContextExtension Or Me.ITick.Context = GDeclaration.EContext.EContextPayLater Then
                Request.SerialNumberToCheck.Value = Me.KCview.ReadStatus.MyDataCarrierId.ToString()
            End If
            Request.PaperSource = saleOpe.SSupport.PrinterSource.Value
            Request.Support = New GBasic.GCodeAndCompany(saleOpe.SSupport.Support.Code.Value, saleOpe.SSupport.Support.CompanyCode.Value)
            Request.TicketCode.Value = .TicketCode.Value & .Usage.ToString

            For NumOrder As Integer = 1 To NumOpe

                ' The same Request object is reused for every unit, so its ticket codes and
                ' more-info are cleared each time.
                Request.DeleteAllRTicketsCodes()

                ' Corrections sur StartValidity et EndValidity pour gestion PG Time
                'Affectation du tableau des tickets achetes par demande
                Dim RTicketCode As New GDevice.GRTicketCode
                RTicketCode.TicketCode = Request.TicketCode.Value
                RTicketCode.Price = .TicketPrice.Value
                RTicketCode.StartValidity = .StartValidityDate.Value
                RTicketCode.EndValidity = .EndValidityDate.Value

                If (saleOpe._OrderItem IsNot Nothing) AndAlso (saleOpe._OrderItem.TicketItems IsNot Nothing) Then
                    ' Order item ticket items are taken by unit, zero-based, so unit 1 uses the
                    ' first item.
                    RTicketCode.TicketItem = saleOpe._OrderItem.TicketItems(NumOrder - 1)
                End If

                ' Update permission
                If Me.ITick.Context = GDeclaration.EContext.EContextExtension Then
                    Me.KCview.PermissionToBeExtended.PermissionView.UpdateRTicket(RTicketCode)
                ElseIf Me.ITick.Context = GDeclaration.EContext.EContextPayLater Then
                    Me.KCview.PayLaterPermission.PermissionView.UpdateRTicket(RTicketCode)
                    RTicketCode.NumberOfUnit = Me.KCview.PayLaterData.PermissionNumberOfUnits
                End If

                Request.RTicketsCodes.Add(RTicketCode)

                Request.BatchNumOrder = NumOrder
                Request.BatchQuantity = NumOpe

                ' Each unit takes the next numbers. For example, a first ticket of 500 and a
                ' control number of 800 give 502 and 802 for unit 3.
                GD.NumTicketToEdit = .NumFirstTicket + NumOrder - 1
                GD.NumControlTicketToEdit = .NumControlTicket + NumOrder - 1
                If TypeOf (saleOpe) Is GSaleOpeLink Then
                    ' A link's main control number follows the main operation's numbering, so link
                    ' tickets point to the matching main ticket.
                    GD.NumMainControlTicketToEdit = Me.MainOpe.SOpe.NumControlTicket + NumOrder - 1
                Else
                    GD.NumMainControlTicketToEdit = GD.NumControlTicketToEdit
                End If
                ' Airport solution
                Request.Code.Value = MakeRequestCode(SOpe, NumOrder)

                InfoToEdit(Request, saleOpe, NumOrder)
                PrintingFormat.PrepareToEdit(Request, False)

            Next
        End With

    End Sub

    ''' <summary>
    ''' Builds the key that UpdateIssuing_ uses to find each unit's request. For example,
    ''' NumFirstTicket 500, NumControlTicket 800 and NumOrder 3 give 999999-502-802.
    ''' </summary>
    Private Function MakeRequestCode(ByRef SOpe As GSale.GSOperation, ByVal NumOrder As Integer) As String
        'Airport solution

        MakeRequestCode = "999999" & "-" & CStr(SOpe.NumFirstTicket + NumOrder - 1) & "-" & CStr(SOpe.NumControlTicket + NumOrder - 1)

    End Function

    ''' <summary>
    ''' Fills a unit's request with more-info for reservation, photo and card, plus the price to
    ''' print. For the main sale it appends every carried link's ticket code and adds their prices
    ''' and cautions. The result goes into GD.PriceToEdit, with an optional second-currency amount.
    ''' </summary>
    Private Sub InfoToEdit(ByVal request As GDevice.GRequest, ByVal saleope As GSaleOpe, ByVal numOrder As Integer)
        Dim SOpe As GSale.GSOperation
        Dim SSaleMoreInfo As New GSale.GSSaleMoreInfo
        Dim InfoListItem As New GData.GInfoListItem
        Dim Price As Double

        SOpe = saleope.SOpe
        Price = SOpe.TicketPrice.Value
        ' Add caution.
        If saleope.bWithCaution Then
            Price += CType(saleope.CautionPrice, System.Double)
        End If

        GD.LinkTicketCodesToEdit = New List(Of GData.LinkTicketInfo)

        ' Update GD.NumLinkTicketLabelToEdit
        GD.NumLinkTicketCodeToEdit = 1
        GD.NumLinkTicketLabelToEdit = 1
        request.DeleteAllRMoreInfos()

        ' MI RESERVATION. 
        EditMoreInfoReservation(request, saleope, numOrder)

        ' MI PHOTO. 
        EditMoreInfoPhoto(request, saleope)

        ' MI CARD
        If Me.ITick.Context = GDeclaration.EContext.EContextMagn Then
            EditMoreInfoCard(request)
        End If


        ' Only the main sale operation carries the links. A printed-apart link has OpeSaleLink and
        ' prints only its own code.
        If SOpe.OperationType = EOperation.OpeSale Then
            For Each SaleOpeLink In Me.LinkOpes
                Dim SOpeLink As GSale.GSOperation = SaleOpeLink.SOpe
                If SOpeLink.NumberOfPrinted <> -2 Then Continue For

                ' Carried links share the main operation's numbers, so SaveUTID_UPID computes the
                ' same unit index for them.
                SOpeLink.NumFirstTicket = SOpe.NumFirstTicket
                SOpeLink.NumControlTicket = SOpe.NumControlTicket
                ' Each carried link adds its linked quantity times its price. For example, a main
                ' price of 40 plus 2 units of a link at 5 gives 50.
                Price += SOpeLink.LinkQuantity * SOpeLink.TicketPrice.Value

                ' Ajout caution
                If SaleOpeLink.bWithCaution Then
                    Price += CDbl(SaleOpeLink.CautionPrice)
                End If

                ' Feed code and label for Title and SubTitle.
                Dim Link As New GData.LinkTicketInfo
                Link.Code = SOpeLink.TicketCode.Value
                Link.CompanyCode = SOpeLink.TicketCompanyCode.Value
                Link.Label = SOpeLink.TicketLabel.Value
                Link.MinUnit = SOpeLink.TicketMinUnit
                Link.Usage = SOpeLink.Usage
                Link.Quantity = SOpeLink.LinkQuantity
                Link.UnitPrice = SOpeLink.TicketPrice.Value
                Link.TaxRate = SOpeLink.TaxRate.Value
                GD.LinkTicketCodesToEdit.Add(Link)
                Dim RTicketCode As New GDevice.GRTicketCode
                ' Ajout Usage dans le TicketCode
                RTicketCode.TicketCode = SOpeLink.TicketCode.Value & Trim(Str(SOpeLink.Usage))
                RTicketCode.StartValidity = SOpeLink.StartValidityDate.Value
                RTicketCode.EndValidity = SOpeLink.EndValidityDate.Value
                RTicketCode.Price = SOpeLink.TicketPrice.Value

                If (SaleOpeLink._OrderItem IsNot Nothing) AndAlso (SaleOpeLink._OrderItem.TicketItems IsNot Nothing) AndAlso (SaleOpeLink._OrderItem.TicketItems.Count > 0) Then
                    RTicketCode.TicketItem = SaleOpeLink._OrderItem.TicketItems(0)
                End If

                request.RTicketsCodes.Add(RTicketCode)

                ' MI PHOTO. 
                EditMoreInfoPhoto(request, SaleOpeLink)

                ' MI RESERVATION. 
                EditMoreInfoReservation(request, SaleOpeLink, (numOrder - 1) * SaleOpeLink.LinkQuantity + 1)

            Next
        End If

        GD.PriceToEdit = Price

        GD.UnitPrice = SOpe.TicketPrice.Value
        GD.TaxRate = SOpe.TaxRate.Value


        ' The price is also shown in a second currency when one is configured.
        If Not GD.SecondCurrency Is Nothing Then
            Dim PriceEuro As Double
            GD.MainCurrency.Convert(Price, GD.SecondCurrency, PriceEuro)
            GD.PriceEUROToEdit = GD.SecondCurrency.FormatCurr(PriceEuro)
        End If

        GD.ContractCustomerToEdit.Value = SOpe.ContractCustomerCode.Value
        GD.VoucherToEdit.Value = SOpe.Voucher.Value
        GD.PriceGroupToEdit.Value = SOpe.PriceGroupCode.Value

    End Sub

    ''' <summary>
    ''' Adds the operation's photo file name under its photo code, with the UI company code.
    ''' Operations without a photo code add nothing.
    ''' </summary>
    Private Sub EditMoreInfoPhoto(ByRef Request As GDevice.GRequest, ByVal saleope As GSaleOpe)
        ' MI PHOTO.
        If String.IsNullOrEmpty(saleope.CodeMIPhoto) Then Return
        Request.AddMoreInfo(GGlobal.UI.CompanyCode.Value, saleope.CodeMIPhoto, saleope.PhotoFilename)
    End Sub

    ''' <summary>
    ''' Adds only the attributes for the given unit number, skipping unknown, system-only and hidden
    ''' more-info.
    ''' </summary>
    Private Sub EditMoreInfoReservation(ByVal request As GDevice.GRequest, ByVal saleope As GSaleOpe, ByVal numOrder As Integer)
        If saleope._OrderItem Is Nothing OrElse saleope._OrderItem.Attributes Is Nothing Then Return
        For Each Attr As GGCLient.GSMIOrder In saleope._OrderItem.Attributes
            Dim Mi As GData.GMoreInfo = GData.GDataProxy.GetMoreInfo(Attr.MoreInfoCompanyCode, Attr.MoreInfoCode)
            If Mi Is Nothing OrElse Mi.InfoSys.Value OrElse Mi.MIType = GData.GDeclaration.EMoreInfoType.Hide _
                OrElse Attr.NumOrder <> numOrder Then
                Continue For
            End If
            request.AddMoreInfo(Attr.Companycode.Value, Attr.MoreInfoCode.Value, Attr.Info.Value)
        Next
    End Sub

    ''' <summary>
    ''' Puts the owner company, card type (as its numeric text) and card number on the request. It
    ''' is called only in the magnetic-card context.
    ''' </summary>
    Private Sub EditMoreInfoCard(ByVal Request As GDevice.GRequest)
        BasicEditMoreInfoCard(Request, "OwnerCompanyCode", Me.OwnerCompanyCode)
        BasicEditMoreInfoCard(Request, "CardType", CStr(Me.CardType))
        BasicEditMoreInfoCard(Request, "CardNumber", Me.CardNumber)

    End Sub

    ''' <summary>
    ''' Looks up the more-info code by name through GC.GetMoreInfoCode, then adds the value under
    ''' the UI company code. It does not check whether the code was found.
    ''' </summary>
    Private Sub BasicEditMoreInfoCard(ByRef Request As GDevice.GRequest, ByRef CardMoreInfo As String, ByRef Info As String)
        Dim MoreInfoCode As GBasic.GBString = New GBasic.GBString

        GC.GetMoreInfoCode(CardMoreInfo, MoreInfoCode)
        Request.AddMoreInfo(GGlobal.UI.CompanyCode.Value, MoreInfoCode.Value, Info)
    End Sub

    ''' <summary>
    ''' Adds the three card rows for each unit. An empty CardNumber adds nothing and returns True.
    ''' </summary>
    Private Function AddMoreInfoCard(ByVal SOpe As GSale.GSOperation) As Boolean
        If Me.CardNumber = "" Then
            Return True
        End If
        Dim Order As Short

        For Order = 1 To SOpe.Quantity
            If Not BasicAddMoreInfoCard(SOpe, "OwnerCompanyCode", Me.OwnerCompanyCode, Order) Then Return False
            ' CardType is passed as text, which gives its numeric value, the same as CStr in
            ' EditMoreInfoCard.
            If Not BasicAddMoreInfoCard(SOpe, "CardType", Me.CardType, Order) Then Return False
            If Not BasicAddMoreInfoCard(SOpe, "CardNumber", Me.CardNumber, Order) Then Return False
        Next

        Return True
    End Function

    ''' <summary>
    ''' Returns False when no more-info code is found for the name. That makes AddMoreInfoCard, and
    ''' so UpdateSale, stop.
    ''' </summary>
    Private Function BasicAddMoreInfoCard(ByVal SOpe As GSale.GSOperation, ByVal CardMoreInfo As String, ByVal Info As String, ByVal NumOrder As Short) As Boolean
        Dim SSaleMoreInfo As New GSale.GSSaleMoreInfo

        GC.GetMoreInfoCode(CardMoreInfo, SSaleMoreInfo.Code)
        If SSaleMoreInfo.Code.Value = "" Then
            Return False
        Else
            With SSaleMoreInfo
                .Info.Value = Info
                .NumOrder = NumOrder
                .Quantity = 1
                .Store.Value = True
            End With
            Return SOpe.AddNewSSaleMoreInfo(SSaleMoreInfo)
        End If
    End Function

#End Region

End Class
