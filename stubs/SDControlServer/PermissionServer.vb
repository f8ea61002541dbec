' Stand-in for the access-control server (the system that holds the permissions written on key
' cards and barcodes and that the gates ask), which can't be had here. It keeps its permissions
' in one XML file, the store: a try prepares the permissions of its cards there, and the sale
' point adds the permissions it encodes. The server is online while the store's folder exists.
' The web service's access-control back-end (stubs/AccessControlBackend) keeps its permissions,
' their cancellation and the blocked data carriers in the same store.

''' <summary>
''' A permission the server holds: a ticket (code and usage) valid on a data carrier for a period.
''' </summary>
Public Class ServerPermission
    Public Id As String = ""
    Public SerialNumber As String = ""
    Public DataCarrierId As String = ""
    Public CompanyCode As String = ""
    Public IssuerControlId As Integer
    Public DomainNumber As Integer = 1
    Public TicketCode As String = ""
    Public TicketUsage As Short
    Public TicketNumber As Integer
    Public Label As String = ""
    Public CashDeskCode As String = ""
    Public PriceGroupCode As String = ""
    Public PriceGroupCompanyCode As String = ""
    Public B2BCustomerCode As String = ""
    Public B2BCustomerCompanyCode As String = ""
    Public ValidFrom As Date
    Public ValidTo As Date
    Public LastUse As Date
    Public Units As Integer
    Public Credit As Integer
    Public Deposit As Boolean
    Public Blocked As Boolean
    Public Cancelled As Boolean
End Class

Public Class ServerStore
    Public LastNumber As Integer
    Public Permissions As New List(Of ServerPermission)
    Public BlockedDataCarriers As New List(Of String)
End Class

''' <summary>
''' The server of one store file. Every call reads the store anew, so several programs may share
''' it; a change is written back at once.
''' </summary>
Public Class PermissionServer
    Private ReadOnly mStore As String
    Private Shared ReadOnly Serializer As New XmlSerializer(GetType(ServerStore))

    Public Sub New(ByVal storeFile As String)
        mStore = storeFile
    End Sub

    Public ReadOnly Property IsOnline As Boolean
        Get
            Return Not String.IsNullOrEmpty(mStore) AndAlso Directory.Exists(Path.GetDirectoryName(Path.GetFullPath(mStore)))
        End Get
    End Property

    Public Function Load() As ServerStore
        If Not IsOnline Then Throw New IOException("Access-control server unreachable: " & mStore)
        If Not File.Exists(mStore) Then Return New ServerStore
        Using s As New FileStream(mStore, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            Return CType(Serializer.Deserialize(s), ServerStore)
        End Using
    End Function

    Public Sub Save(ByVal store As ServerStore)
        Using s As New FileStream(mStore, FileMode.Create)
            Serializer.Serialize(s, store)
        End Using
    End Sub

    ''' <summary>
    ''' The permissions written on a data carrier.
    ''' </summary>
    Public Function GetPermissions(ByVal dataCarrierId As String) As ServerPermission()
        Return Load().Permissions.FindAll(Function(p) p.DataCarrierId = dataCarrierId).ToArray()
    End Function

    Public Function FindPermission(ByVal id As String) As ServerPermission
        Return Load().Permissions.Find(Function(p) p.Id = id)
    End Function

    ''' <summary>
    ''' Adds a permission and gives it its id and serial number.
    ''' </summary>
    Public Function AddPermission(ByVal permission As ServerPermission) As ServerPermission
        Dim store As ServerStore = Load()
        store.LastNumber += 1
        permission.Id = "UP" & store.LastNumber.ToString("000000")
        If permission.SerialNumber = "" Then permission.SerialNumber = "PS" & store.LastNumber.ToString("000000")
        store.Permissions.Add(permission)
        Save(store)
        Return permission
    End Function

    ''' <summary>
    ''' Replaces the permission of the same id; False when there is none.
    ''' </summary>
    Public Function UpdatePermission(ByVal permission As ServerPermission) As Boolean
        Dim store As ServerStore = Load()
        Dim i As Integer = store.Permissions.FindIndex(Function(p) p.Id = permission.Id)
        If i < 0 Then Return False
        store.Permissions(i) = permission
        Save(store)
        Return True
    End Function
End Class
