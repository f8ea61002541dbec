''' <summary>Accounting cash states, keyed by their internal reference.</summary>
Public Class GCollectionGCashState
    Inherits GGenericCollection(Of GCashState)
End Class
