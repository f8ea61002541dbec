''' <summary>
''' A ticket of a contract's catalogue as the access control sells it: its product there and how
''' many days a permission of it is valid.
''' </summary>
Public Class GPublishedTicket
    Public ProductId As New GBString
    Public ConsumerCategoryId As New GBString
    Public PriceCategoryId As New GBString
    Public ACProductCode As New GBString
    Public ValidityDays As New GBLong
End Class
