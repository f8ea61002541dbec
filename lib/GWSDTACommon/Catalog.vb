''' <summary>
''' The ticket catalogue published for a partner contract; stored as this class's XML.
''' </summary>
Public Class Catalog
    Public Id As String
    Public Name As String
    Public Products() As Product
    Public ConsumerCategories() As Category
    Public PriceCategories() As Category
End Class

Public Class Product
    Public Id As String
    Public Name As String
    Public Prices() As ProductPrice
End Class

Public Class ProductPrice
    Public ConsumerCategoryId As String
    Public PriceCategoryId As String
    Public UnitPrice As Price
End Class

Public Class Category
    Public Id As String
    Public Name As String
End Class
