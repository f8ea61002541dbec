Public Enum DeliveryModeEnum
    NODELIVERY
    PRINTED
End Enum

Public Enum GenderTypeEnum
    Male
    Female
End Enum

Public Enum OrderTypeCode
    SERVICE_DELIVERED
    TICKET_GESCOM
    TICKET_DEPOT_BIS
End Enum

''' <summary>
''' State of a permission or of a booked ticket as the access control sees it.
''' </summary>
Public Enum PermissionStatusEnum
    VALID
    BLOCKED
    INVALID
    NOT_FOUND
End Enum
