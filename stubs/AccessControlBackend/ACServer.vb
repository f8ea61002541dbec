''' <summary>
''' Stand-in for the access-control back-end of one contractor company that 003_GWSDTAService
''' hands its partners' requests to (the system that holds permissions, the media they are written
''' to, and the gates). It is the access-control server of the sale points (SDControlServer) seen
''' from the web service: the permissions booked through it, what was blocked or cancelled and the
''' numbering are kept in that server's store file, so they outlive the process. A permission's
''' reservation number is its id on the server, its medium the data carrier. The back-end is one
''' access location, online while the server is (its store's folder exists).
''' An error comes back as its message; "" means done.
''' </summary>
Public Class ACServer

    Private Shared ReadOnly Lock As New Object
    Private ReadOnly mServer As PermissionServer

    Public Sub New(ByVal storeFile As String)
        mServer = New PermissionServer(storeFile)
    End Sub

    ''' <summary>
    ''' Books a permission of a product on a medium (identification "" for none). The serial
    ''' number is the one given, or a new one.
    ''' </summary>
    Public Function Book(ByVal productCode As String, ByVal validFrom As Date, ByVal validTo As Date, ByVal identification As String, ByVal serialNumber As String, ByRef permission As ACPermission) As String
        SyncLock Lock
            Dim store As ServerStore = mServer.Load()
            If identification <> "" AndAlso store.BlockedDataCarriers.Contains(identification) Then Return "Identification is blocked"
            If serialNumber <> "" AndAlso FindPermission(store, serialNumber) IsNot Nothing Then Return "Permission serial number already exists"
            permission = ToPermission(store, mServer.AddPermission(New ServerPermission With {.SerialNumber = serialNumber, .TicketCode = productCode,
                .ValidFrom = validFrom, .ValidTo = validTo, .DataCarrierId = identification}))
            Return ""
        End SyncLock
    End Function

    Public Function Cancel(ByVal reservationNumber As String) As String
        SyncLock Lock
            Dim p As ServerPermission = mServer.FindPermission(reservationNumber)
            If p Is Nothing Then Return "Unknown reservation"
            If p.Cancelled Then Return "Reservation is already cancelled"
            p.Cancelled = True
            mServer.UpdatePermission(p)
            Return ""
        End SyncLock
    End Function

    ''' <summary>
    ''' Blocks (block True) or unblocks a permission.
    ''' </summary>
    Public Function BlockPermission(ByVal serialNumber As String, ByVal block As Boolean) As String
        SyncLock Lock
            Dim p As ServerPermission = FindPermission(mServer.Load(), serialNumber)
            If p Is Nothing Then Return "Unknown permission"
            If p.Cancelled Then Return "Permission is cancelled"
            If p.Blocked = block Then Return If(block, "Permission is already blocked", "Permission is not blocked")
            p.Blocked = block
            mServer.UpdatePermission(p)
            Return ""
        End SyncLock
    End Function

    ''' <summary>
    ''' Blocks (block True) or unblocks a medium, and with it every permission on it.
    ''' </summary>
    Public Function BlockIdentification(ByVal identification As String, ByVal block As Boolean) As String
        SyncLock Lock
            Dim store As ServerStore = mServer.Load()
            If Not store.Permissions.Exists(Function(x) x.DataCarrierId = identification) Then Return "Unknown identification"
            If block Then
                If store.BlockedDataCarriers.Contains(identification) Then Return "Identification is already blocked"
                store.BlockedDataCarriers.Add(identification)
            ElseIf Not store.BlockedDataCarriers.Remove(identification) Then
                Return "Identification is not blocked"
            End If
            mServer.Save(store)
            Return ""
        End SyncLock
    End Function

    Public Function GetPermission(ByVal serialNumber As String) As ACPermission
        Dim store As ServerStore = mServer.Load()
        Dim p As ServerPermission = FindPermission(store, serialNumber)
        If p Is Nothing Then Return Nothing
        Return ToPermission(store, p)
    End Function

    ''' <summary>
    ''' The permissions on a medium valid on some day from validFrom to validTo; onlyValid keeps
    ''' those neither cancelled nor blocked.
    ''' </summary>
    Public Function GetPermissions(ByVal identification As String, ByVal validFrom As Date, ByVal validTo As Date, ByVal onlyValid As Boolean) As List(Of ACPermission)
        Dim store As ServerStore = mServer.Load()
        Return store.Permissions.FindAll(Function(x) x.DataCarrierId = identification AndAlso x.ValidFrom <= validTo AndAlso x.ValidTo >= validFrom _
            AndAlso (Not onlyValid OrElse GetStatus(store, x) = ACStatus.Valid)).ConvertAll(Function(x) ToPermission(store, x))
    End Function

    Public Function GetReservationStatus(ByVal reservationNumber As String) As ACStatus
        Dim store As ServerStore = mServer.Load()
        Dim p As ServerPermission = store.Permissions.Find(Function(x) x.Id = reservationNumber)
        If p Is Nothing Then Return ACStatus.Unknown
        Return GetStatus(store, p)
    End Function

    ''' <summary>
    ''' The access locations and whether each is online: this back-end, while its server answers.
    ''' </summary>
    Public Function GetAccessLocations() As List(Of ACLocation)
        Return New List(Of ACLocation) From {New ACLocation With {.Id = "AC", .Name = "Access control", .IsOnline = mServer.IsOnline}}
    End Function

    Private Shared Function GetStatus(ByVal store As ServerStore, ByVal p As ServerPermission) As ACStatus
        If p.Cancelled Then Return ACStatus.Cancelled
        If p.Blocked OrElse store.BlockedDataCarriers.Contains(p.DataCarrierId) Then Return ACStatus.Blocked
        Return ACStatus.Valid
    End Function

    Private Shared Function FindPermission(ByVal store As ServerStore, ByVal serialNumber As String) As ServerPermission
        Return store.Permissions.Find(Function(x) x.SerialNumber = serialNumber)
    End Function

    Private Shared Function ToPermission(ByVal store As ServerStore, ByVal p As ServerPermission) As ACPermission
        Return New ACPermission With {.SerialNumber = p.SerialNumber, .ReservationNumber = p.Id, .ProductCode = p.TicketCode,
            .ValidFrom = p.ValidFrom, .ValidTo = p.ValidTo, .Identification = p.DataCarrierId, .Status = GetStatus(store, p)}
    End Function

End Class
