''' <summary>
''' Result of the check of a user keycard or barcode: the read status, the data carrier that was
''' read (key detector) or the permissions that came with it (external reader), and the carrier's
''' id.
''' </summary>
Public Class CheckKCView
    Private _status As CheckKCStatus
    Private _errorMessage As String = ""
    Private _dataCarrier As RFDataCarrier
    Private _myDataCarrierId As DataCarrierIdView

    ''' <summary>
    ''' Permissions read together with the carrier by the external reader; Nothing when the key
    ''' detector read the carrier, whose permissions are then asked of the access control.
    ''' </summary>
    Friend _permissionData As IReaderPermission.ReadPermissionData

    Friend Sub New(ByVal status As CheckKCStatus)
        _status = status
    End Sub

    Friend Sub New(ByVal status As CheckKCStatus, ByVal errorMessage As String)
        _status = status
        _errorMessage = errorMessage
    End Sub

    ''' <summary>
    ''' A carrier read by the key detector.
    ''' </summary>
    Friend Sub New(ByVal dataCarrier As RFDataCarrier)
        _status = CheckKCStatus.Success
        _dataCarrier = dataCarrier
        _myDataCarrierId = New DataCarrierIdView(dataCarrier)
    End Sub

    ''' <summary>
    ''' A carrier read with its permissions by the external reader.
    ''' </summary>
    Friend Sub New(ByVal permissionData As IReaderPermission.ReadPermissionData)
        _status = CheckKCStatus.Success
        _permissionData = permissionData
        _dataCarrier = permissionData.DataCarrier
        _myDataCarrierId = permissionData.DataCarrierId
    End Sub

    ''' <summary>
    ''' A barcode, known only by its id.
    ''' </summary>
    Friend Sub New(ByVal dataCarrierId As DataCarrierIdView)
        _status = CheckKCStatus.Success
        _myDataCarrierId = dataCarrierId
    End Sub

    Public ReadOnly Property Status() As CheckKCStatus
        Get
            Return _status
        End Get
    End Property

    Public ReadOnly Property ErrorMessage() As String
        Get
            Return _errorMessage
        End Get
    End Property

    Public ReadOnly Property DataCarrier() As RFDataCarrier
        Get
            Return _dataCarrier
        End Get
    End Property

    Public ReadOnly Property MyDataCarrierId() As DataCarrierIdView
        Get
            Return _myDataCarrierId
        End Get
    End Property
End Class
