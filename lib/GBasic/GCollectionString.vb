''' <summary>
''' Texts, counted from 1, optionally under keys. FindItem gives an empty text for a missing key.
''' </summary>
Public Class GCollectionString
    Inherits GGenericCollection(Of String)

    Public Overrides Function FindItem(ByVal Key As String) As String
        Return If(MyBase.FindItem(Key), String.Empty)
    End Function
End Class
