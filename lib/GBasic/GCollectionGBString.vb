''' <summary>
''' GBString values, counted from 1, optionally under keys. Add keeps a copy of the value, so a
''' caller may fill and add the same GBString again.
''' </summary>
Public Class GCollectionGBString
    Inherits GGenericCollection(Of GBString)

    Public Overrides Sub Add(ByVal Item As GBString, Optional ByVal Key As String = Nothing, Optional ByVal Before As Object = Nothing, Optional ByVal After As Object = Nothing)
        MyBase.Add(New GBString(Item.Value), Key, Before, After)
    End Sub
End Class
