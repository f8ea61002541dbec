''' <summary>
''' The enums of the DTA data, stored as their numbers.
''' </summary>
Public Class GDeclaration

    Public Enum ELogType
        MESSAGE = 0
        WARNING = 1
        [ERROR] = 2
    End Enum

    ''' <summary>
    ''' One member per service operation; the name without its first letter is the service name
    ''' that the trace and flow files carry.
    ''' </summary>
    Public Enum EContractorService
        EGetVersion = 1
        EGetProductCatalog = 2
        EGetContractorData = 3
        EBookOrders = 4
        ECancelItems = 5
        ECancelTicketItems = 6
        EBlockIdentifications = 7
        EUnblockIdentifications = 8
        ECheckOrderConsumptionStatus = 9
        ECheckOnlineStatus = 10
        EGetPermission = 11
        EGetPermissions = 12
        EBlockPermissions = 13
        EUnblockPermissions = 14
    End Enum

    ''' <summary>
    ''' The access control that answers a contractor's partners (Config.ACType).
    ''' </summary>
    Public Enum EControlType
        AdmissionControl = 0
    End Enum

    ''' <summary>
    ''' How far the sales program has taken a booked item over.
    ''' </summary>
    Public Enum EIntegrationStatus
        NOT_INTEGRATED = 0
        INTEGRATED = 1
        MODIFIED = 2
    End Enum

    Public Enum EOperationType
        NEW_ORDER = 0
        CANCEL = 1
    End Enum

    Public Enum EOrderType
        SERVICE_DELIVERED = 0
        TICKET_GESCOM_BIS = 1
        TICKET_DEPOT_BIS = 2
    End Enum

    Public Enum EDeliveryMode
        UNDEFINED = 0
        NODELIVERY = 1
        PRINTED = 2
    End Enum

    Public Enum EGender
        UNDEFINED = 0
        MALE = 1
        FEMALE = 2
    End Enum

End Class
