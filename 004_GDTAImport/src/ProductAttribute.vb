''' <summary>
''' A variable attribute of a product that its tickets ask at sale: the more-info it stands for
''' and its position (0: after the previous one).
''' </summary>
Friend Class ProductAttribute
    Public Reference As GBasic.GBString
    Public Order As Short
End Class
