''' <summary>
''' The choices of a list. Sorted keeps them in label order; Distinct keeps one item per code
''' and suffix (the first given).
''' </summary>
Public Class GItemList
    Inherits List(Of GItem)

    Public ReadOnly Property Sorted() As Boolean
    Public ReadOnly Property Distinct() As Boolean

    Public Sub New(ByVal Sorted As Boolean, ByVal Distinct As Boolean)
        Me.Sorted = Sorted
        Me.Distinct = Distinct
    End Sub

    Public Overloads Sub Add(ByVal Item As GItem)
        If Distinct AndAlso Exists(Function(i) i.Code = Item.Code AndAlso i.Suffix = Item.Suffix) Then Exit Sub
        If Sorted Then
            Dim at As Integer = FindIndex(Function(i) String.Compare(i.Label, Item.Label, StringComparison.CurrentCultureIgnoreCase) > 0)
            If at >= 0 Then
                Insert(at, Item)
                Exit Sub
            End If
        End If
        MyBase.Add(Item)
    End Sub
End Class
