''' <summary>
''' Integer-backed status codes that ReadKCView and its callers use to report keycard reads and the
''' reload, extension and pay-later decisions.
''' </summary>
Public Enum CheckKCStatus As Integer
    Success = 0
    NoKeycard = 1
    UnreadableKeycard = 2
    DeviceNotReady = 3
    KeyDetectorNotFound = 4
    InvalidOperation = 5
    CommunicationDeviceError = 6
    InvalidBarcode = 7
End Enum

Public Enum EvoKDModel As Integer
    KDDuo = 0
    KDGate = 1
End Enum

Public Enum GetNotificationsResult As Integer
    ErrorOccured = 0
    NotConfigured = 1
    NoneFound = 2
    OK = 3
End Enum

Public Enum MediaType As Integer
    Contactless = 0
    Paper = 1
End Enum

''' <summary>
''' CheckPermissions demotes CanExtend to CannotExtend when the extension check fails; any value but
''' NoLongerValid keeps the carrier counted as still valid.
''' </summary>
Friend Enum PReloadStatusEnum As Integer
    NoLongerValid = 0
    CannotExtend = 1
    CanExtend = 2
End Enum

Public Enum PayLaterStatusEnum As Integer
    NotApplicable = 0
    RemoteDatabaseDisconnected = 1
    FailedToRetrievePermissionDataFromRemoteDatabase = 2
    StillValid = 3
    ErrorB2B = 4
    NeedToBeExtended = 5
End Enum

''' <summary>
''' NotApplicable is the starting value and stays when reload is off; only ReloadOK makes CanReload
''' true.
''' </summary>
Public Enum ReloadStatusEnum As Integer
    ReloadOK = 0
    AlreadyValidPermission = 1
    NotReusable = 2
    DataCarrierFull = 3
    NotApplicable = 4
    ChipID_not_supported = 5
End Enum

Public Enum SeverityLevel As Integer
    Info = 0
    Warn = 1
    [Error] = 2
End Enum
