''' <summary>
''' The service of a contractor whose access control is AdmissionControl (Config.ACType): what the
''' access control has to answer or do goes to its back-end, AccessControlBackend.ACServer.
''' </summary>
Public Class GAdmissionControlService
  Inherits GService

  ''' <summary>
  ''' The back-end of the session's contractor company: its store is permissions.xml in the
  ''' company's folder under the web.config setting ACStorePath (empty = the temp folder's
  ''' GWSDTAService\AccessControl).
  ''' </summary>
  Private ReadOnly backend As ACServer

  Public Sub New(ByVal session As GSession)
    MyBase.New(session)
    Dim storePath As String = System.Configuration.ConfigurationManager.AppSettings("ACStorePath")
    If String.IsNullOrEmpty(storePath) Then storePath = Path.Combine(Path.GetTempPath(), "GWSDTAService", "AccessControl")
    ' The company code is read from session.pc when the service is built, so each instance is
    ' bound to the company of the session it was made with; a store path of C:\ac and company code
    ' ZZ give C:\ac\ZZ\permissions.xml.
    backend = New ACServer(Path.Combine(storePath, session.pc.Partner_CompanyCode.Value, "permissions.xml"))
  End Sub

  ''' <summary>
  ''' Each ticket is booked as a permission of the published ticket's access-control product,
  ''' valid its number of days from ValidFrom (or today).
  ''' </summary>
  Protected Overrides Sub BookTicketOrderItems_Implementation(ByVal requestId As String, ByVal orderId As String, ByVal sellerId As String, ByVal orderItems As List(Of GDta.GDTAPersist.TicketOrderItem))
    ' Each order item is handled on its own: a missing published ticket or product code confirms
    ' only that item with the error, and the loop goes on with the next item.
    For Each toi As GDta.GDTAPersist.TicketOrderItem In orderItems
      Dim pt As GDta.GPublishedTicket = Nothing
      ' pt is filled through the ByRef argument and is read only when GetPublishedTicket returns
      ' True.
      If Not GetPublishedTicket(toi, pt) Then
        SetConfirmations(toi, GetErrorInfo(ErrorCodeEnum.PublishedTicketNotFound))
      ElseIf pt.ACProductCode.Value = "" Then
        SetConfirmations(toi, GetErrorInfo(ErrorCodeEnum.PublishedPropertyIsMissing))
      Else
        ' Only the date part of ValidFrom is kept, so a time of day sent by the partner does not
        ' move the range.
        Dim validFrom As Date = If(toi.ValidFromSpecified, toi.ValidFrom.Date, Today)
        For Each ti As GDta.GDTAPersist.TicketItem In toi.TicketItems
          Dim p As ACPermission = Nothing
          ' The range is inclusive of both ends: ValidityDays 1 from day D gives ValidTo D, and 7
          ' gives D+6. Book gets the ticket's current serial number and medium key, returns "" on
          ' success with p filled, and otherwise returns an error text.
          Dim msg As String = backend.Book(pt.ACProductCode.Value, validFrom, validFrom.AddDays(pt.ValidityDays.Value - 1), GetIdentification(ti.Identification), ti.PermissionSerialNumber, p)
          If msg = "" Then
            ' The serial number from the back-end is written back into the ticket item, which lets
            ' later block, unblock and get calls find the permission.
            ti.PermissionSerialNumber = p.SerialNumber
            SetConfirmation(ti, GetErrorInfo(ErrorCodeEnum.OK), p.ReservationNumber)
          Else
            ' The back-end's text goes out as an UndefinedError for this ticket only; the
            ' remaining tickets of the item are still booked.
            SetConfirmation(ti, New ErrorInformation(ErrorCodeEnum.UndefinedError, msg))
          End If
        Next
      End If
    Next
  End Sub

  ''' <summary>
  ''' Each ticket item is cancelled by its AC reservation number, and a failure does not stop the
  ''' loop; an empty result means the back-end reported no error for any ticket.
  ''' </summary>
  Protected Overrides Function CancelTicketOrderItem_Implementation(ByVal requestId As String, ByVal ticketOrderItem As GDta.GDTAPersist.TicketOrderItem) As CancelationError()
    Dim errors As New List(Of CancelationError)
    For Each ti As GDta.GDTAPersist.TicketItem In ticketOrderItem.TicketItems
      Dim msg As String = backend.Cancel(ti.ACReservationNumber)
      If msg <> "" Then errors.Add(New CancelationError(ti.Id, ti.ReservationNumber, ErrorCodeEnum.UndefinedError, msg))
    Next
    Return errors.ToArray
  End Function

  ''' <summary>
  ''' Only the serial numbers of the call items are passed on to the shared block routine.
  ''' </summary>
  Protected Overrides Function BlockPermissions_Implementation(ByVal requestId As String, ByVal BlockPermissionCallItems() As BlockPermissionCallItem) As PermissionError()
    Dim serialNumbers As New List(Of String)
    For Each item As BlockPermissionCallItem In BlockPermissionCallItems
      serialNumbers.Add(item.PermissionSerialNumber)
    Next
    Return BlockPermissions(serialNumbers, True)
  End Function

  Protected Overrides Function UnblockPermissions_Implementation(ByVal requestId As String, ByVal PermissionSerialNumbers() As String) As PermissionError()
    ' Unblocking goes through the same back-end call as blocking, with block False.
    Return BlockPermissions(PermissionSerialNumbers, False)
  End Function

  ''' <summary>
  ''' Only the identifications of the call items are used; blocking and unblocking share
  ''' BlockIdentifications.
  ''' </summary>
  Protected Overrides Function BlockIdentifications_Implementation(ByVal requestId As String, ByVal BlockIdentificationCallItems() As BlockIdentificationCallItem) As IdentificationError()
    Dim identifications As New List(Of Identification)
    For Each item As BlockIdentificationCallItem In BlockIdentificationCallItems
      identifications.Add(item.Identification)
    Next
    Return BlockIdentifications(identifications, True)
  End Function

  Protected Overrides Function UnblockIdentifications_Implementation(ByVal requestId As String, ByVal Identifications() As Identification) As IdentificationError()
    Return BlockIdentifications(Identifications, False)
  End Function

  ''' <summary>
  ''' A serial number the back-end does not know gives Nothing instead of an error.
  ''' </summary>
  Protected Overrides Function GetPermission_Implementation(ByVal requestId As String, ByVal PermissionSerialNumber As String) As Permission
    Dim p As ACPermission = backend.GetPermission(PermissionSerialNumber)
    If p Is Nothing Then Return Nothing
    Return GetPermission(p)
  End Function

  Protected Overrides Function GetPermissions_Implementation(ByVal requestId As String, ByVal Identification As Identification, ByVal StartDate As Date, ByVal StartDateSpecified As Boolean, ByVal EndDate As Date, ByVal EndDateSpecified As Boolean, ByVal OnlyValidOnes As Boolean) As Permission()
    Dim permissions As New List(Of Permission)
    ' An unspecified start or end opens that side of the range with Date.MinValue or
    ' Date.MaxValue. The medium is looked up by Identification.ToString, the same key
    ' GetIdentification gives the back-end at booking.
    For Each p As ACPermission In backend.GetPermissions(Identification.ToString, If(StartDateSpecified, StartDate, Date.MinValue), If(EndDateSpecified, EndDate, Date.MaxValue), OnlyValidOnes)
      permissions.Add(GetPermission(p))
    Next
    Return permissions.ToArray
  End Function

  Protected Overrides Function CheckIdentifiersConsumptionStatus_Implementation(ByVal requestId As String, ByVal identifiers As List(Of GDta.GDTAPersist.ConsumptionIdentifier)) As ConsumptionItem()
    Dim items As New List(Of ConsumptionItem)
    For Each ci As GDta.GDTAPersist.ConsumptionIdentifier In identifiers
      ' Each identifier is looked up by its AC reservation id; the answer keeps the partner's
      ' ticket item and reservation ids, and GetStatus maps the back-end status.
      items.Add(New ConsumptionItem(ci.TicketItemId, ci.ReservationId, GetStatus(backend.GetReservationStatus(ci.ACReservationId))))
    Next
    Return items.ToArray
  End Function

  Protected Overrides Function CheckOnlineStatus_Implementation(ByVal requestId As String) As AccessLocationItem()
    Dim items As New List(Of AccessLocationItem)
    ' Every location the back-end reports is listed with its id, name and online flag.
    For Each location As ACLocation In backend.GetAccessLocations()
      items.Add(New AccessLocationItem With {.AccessLocationId = location.Id, .Name = location.Name, .SystemOnlineFlag = location.IsOnline})
    Next
    Return items.ToArray
  End Function

#Region "Privates"

  ''' <summary>
  ''' Shared by block and unblock: each serial number is tried even after an earlier failure, and
  ''' only failures go into the result, so an empty array means the back-end returned "" for all of
  ''' them.
  ''' </summary>
  Private Function BlockPermissions(ByVal serialNumbers As IEnumerable(Of String), ByVal block As Boolean) As PermissionError()
    Dim errors As New List(Of PermissionError)
    For Each serialNumber As String In serialNumbers
      Dim msg As String = backend.BlockPermission(serialNumber, block)
      If msg <> "" Then errors.Add(New PermissionError With {.PermissionSerialNumber = serialNumber, .ErrorMessage = msg})
    Next
    Return errors.ToArray
  End Function

  ''' <summary>
  ''' The loop works like BlockPermissions, and each error keeps the caller's Identification object
  ''' rather than its string key.
  ''' </summary>
  Private Function BlockIdentifications(ByVal identifications As IEnumerable(Of Identification), ByVal block As Boolean) As IdentificationError()
    Dim errors As New List(Of IdentificationError)
    For Each identification As Identification In identifications
      Dim msg As String = backend.BlockIdentification(identification.ToString, block)
      If msg <> "" Then errors.Add(New IdentificationError With {.Identification = identification, .ErrorMessage = msg})
    Next
    Return errors.ToArray
  End Function

  ''' <summary>
  ''' The access control knows a medium by the same key as GWSDTACommon.Identification.ToString;
  ''' "" for a ticket booked with none.
  ''' </summary>
  Private Function GetIdentification(ByVal identification As GDta.GDTAPersist.AbstractIdentification) As String
    ' A ticket booked without a medium gets the key "".
    If identification Is Nothing Then Return ""
    Return identification.ToString
  End Function

  Private Function GetPermission(ByVal p As ACPermission) As Permission
    Return New Permission With {.PermissionSerialNumber = p.SerialNumber, .ProductId = p.ProductCode, .ValidFrom = p.ValidFrom, .ValidTo = p.ValidTo, .Status = GetStatus(p.Status)}
  End Function

  ''' <summary>
  ''' Cancelled is reported to partners as INVALID; any ACStatus value not listed here becomes
  ''' NOT_FOUND.
  ''' </summary>
  Private Function GetStatus(ByVal status As ACStatus) As PermissionStatusEnum
    Select Case status
      Case ACStatus.Valid
        Return PermissionStatusEnum.VALID
      Case ACStatus.Blocked
        Return PermissionStatusEnum.BLOCKED
      Case ACStatus.Cancelled
        Return PermissionStatusEnum.INVALID
      Case Else
        Return PermissionStatusEnum.NOT_FOUND
    End Select
  End Function

#End Region

End Class
