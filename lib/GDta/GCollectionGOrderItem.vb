''' <summary>
''' A list of order items.
''' </summary>
Public Class GCollectionGOrderItem
    Inherits List(Of GDTAPersist.AbstractOrderItem)
End Class
