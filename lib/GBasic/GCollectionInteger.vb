''' <summary>
''' Whole numbers, counted from 1, optionally under keys.
''' </summary>
Public Class GCollectionInteger
    Inherits GGenericCollection(Of Integer)
End Class
