''' <summary>
''' Numbers, counted from 1, optionally under keys.
''' </summary>
Public Class GCollectionDouble
    Inherits GGenericCollection(Of Double)
End Class
