''' <summary>
''' What GGUI.ShowDeleteList asks about: the code of the item to delete, and whether its deletion
''' may go ahead although other items use it.
''' </summary>
Public Class GDeleteList
    Public EnableDelete As Boolean
    Public ObjectCode As String = String.Empty
End Class
