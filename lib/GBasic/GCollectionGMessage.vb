''' <summary>
''' Messages, counted from 1, each under its code as key.
''' </summary>
Public Class GCollectionGMessage
    Inherits GGenericCollection(Of GMessage)
End Class
