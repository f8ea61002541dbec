''' <summary>
''' GBDouble values, counted from 1, optionally under keys. Add keeps a copy of the value, so a
''' caller may fill and add the same GBDouble again.
''' </summary>
Public Class GCollectionGBDouble
    Inherits GGenericCollection(Of GBDouble)

    Public Overrides Sub Add(ByVal Item As GBDouble, Optional ByVal Key As String = Nothing, Optional ByVal Before As Object = Nothing, Optional ByVal After As Object = Nothing)
        Dim copy As New GBDouble
        If Item.DoubleIsNull Then copy.SetNull() Else copy.Value = Item.Value
        MyBase.Add(copy, Key, Before, After)
    End Sub
End Class
