''' <summary>Sale cash states, keyed by their internal reference.</summary>
Public Class GCollectionGSCashState
    Inherits GGenericCollection(Of GSCashState)
End Class
