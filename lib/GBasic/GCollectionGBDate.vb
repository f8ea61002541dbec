''' <summary>
''' GBDate values, counted from 1, optionally under keys. Add keeps a copy of the value, so a
''' caller may fill and add the same GBDate again.
''' </summary>
Public Class GCollectionGBDate
    Inherits GGenericCollection(Of GBDate)

    Public Overrides Sub Add(ByVal Item As GBDate, Optional ByVal Key As String = Nothing, Optional ByVal Before As Object = Nothing, Optional ByVal After As Object = Nothing)
        MyBase.Add(New GBDate(Item), Key, Before, After)
    End Sub
End Class
