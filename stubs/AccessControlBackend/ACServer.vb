''' <summary>
''' Stand-in for the access-control back-end that 003_GWSDTAService hands its partners' requests
''' to (the system that holds permissions, the media they are written to, and the gates). It
''' keeps, for the life of the process, the permissions booked through it and what was blocked,
''' and answers from them. It knows one access location, itself, online while it runs.
''' An error comes back as its message; "" means done.
''' </summary>
Public Class ACServer

    Private Shared ReadOnly _permissions As New List(Of ACPermission)
    Private Shared ReadOnly _blockedIdentifications As New HashSet(Of String)
    Private Shared _lastNumber As Integer

    ''' <summary>
    ''' Books a permission of a product on a medium (identification "" for none). The serial
    ''' number is the one given, or a new one.
    ''' </summary>
    Public Shared Function Book(ByVal productCode As String, ByVal validFrom As Date, ByVal validTo As Date, ByVal identification As String, ByVal serialNumber As String, ByRef permission As ACPermission) As String
        SyncLock _permissions
            If identification <> "" AndAlso _blockedIdentifications.Contains(identification) Then Return "Identification is blocked"
            If serialNumber <> "" AndAlso FindPermission(serialNumber) IsNot Nothing Then Return "Permission serial number already exists"
            _lastNumber += 1
            permission = New ACPermission With {.SerialNumber = If(serialNumber <> "", serialNumber, "P" & _lastNumber), .ReservationNumber = "R" & _lastNumber, _
                .ProductCode = productCode, .ValidFrom = validFrom, .ValidTo = validTo, .Identification = identification}
            _permissions.Add(permission)
            Return ""
        End SyncLock
    End Function

    Public Shared Function Cancel(ByVal reservationNumber As String) As String
        SyncLock _permissions
            Dim p As ACPermission = _permissions.Find(Function(x) x.ReservationNumber = reservationNumber)
            If p Is Nothing Then Return "Unknown reservation"
            If p.IsCancelled Then Return "Reservation is already cancelled"
            p.IsCancelled = True
            Return ""
        End SyncLock
    End Function

    ''' <summary>
    ''' Blocks (block True) or unblocks a permission.
    ''' </summary>
    Public Shared Function BlockPermission(ByVal serialNumber As String, ByVal block As Boolean) As String
        SyncLock _permissions
            Dim p As ACPermission = FindPermission(serialNumber)
            If p Is Nothing Then Return "Unknown permission"
            If p.IsCancelled Then Return "Permission is cancelled"
            If p.IsBlocked = block Then Return If(block, "Permission is already blocked", "Permission is not blocked")
            p.IsBlocked = block
            Return ""
        End SyncLock
    End Function

    ''' <summary>
    ''' Blocks (block True) or unblocks a medium, and with it every permission on it.
    ''' </summary>
    Public Shared Function BlockIdentification(ByVal identification As String, ByVal block As Boolean) As String
        SyncLock _permissions
            If Not _permissions.Exists(Function(x) x.Identification = identification) Then Return "Unknown identification"
            If block Then
                If Not _blockedIdentifications.Add(identification) Then Return "Identification is already blocked"
            ElseIf Not _blockedIdentifications.Remove(identification) Then
                Return "Identification is not blocked"
            End If
            Return ""
        End SyncLock
    End Function

    Public Shared Function GetPermission(ByVal serialNumber As String) As ACPermission
        SyncLock _permissions
            Return FindPermission(serialNumber)
        End SyncLock
    End Function

    ''' <summary>
    ''' The permissions on a medium valid on some day from validFrom to validTo; onlyValid keeps
    ''' those neither cancelled nor blocked.
    ''' </summary>
    Public Shared Function GetPermissions(ByVal identification As String, ByVal validFrom As Date, ByVal validTo As Date, ByVal onlyValid As Boolean) As List(Of ACPermission)
        SyncLock _permissions
            Return _permissions.FindAll(Function(x) x.Identification = identification AndAlso x.ValidFrom <= validTo AndAlso x.ValidTo >= validFrom _
                AndAlso (Not onlyValid OrElse GetStatus(x) = ACStatus.Valid))
        End SyncLock
    End Function

    Public Shared Function GetReservationStatus(ByVal reservationNumber As String) As ACStatus
        SyncLock _permissions
            Dim p As ACPermission = _permissions.Find(Function(x) x.ReservationNumber = reservationNumber)
            If p Is Nothing Then Return ACStatus.Unknown
            Return GetStatus(p)
        End SyncLock
    End Function

    Public Shared Function GetStatus(ByVal permission As ACPermission) As ACStatus
        If permission.IsCancelled Then Return ACStatus.Cancelled
        If permission.IsBlocked OrElse _blockedIdentifications.Contains(permission.Identification) Then Return ACStatus.Blocked
        Return ACStatus.Valid
    End Function

    ''' <summary>
    ''' The access locations and whether each is online: this back-end, which answers.
    ''' </summary>
    Public Shared Function GetAccessLocations() As List(Of ACLocation)
        Return New List(Of ACLocation) From {New ACLocation With {.Id = "AC", .Name = "Access control", .IsOnline = True}}
    End Function

    Private Shared Function FindPermission(ByVal serialNumber As String) As ACPermission
        Return _permissions.Find(Function(x) x.SerialNumber = serialNumber)
    End Function

End Class
