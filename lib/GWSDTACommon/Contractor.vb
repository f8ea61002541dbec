''' <summary>
''' The contractor (the resort) as partners see it; stored as this class's XML.
''' </summary>
Public Class Contractor
    Public Id As String
    Public Name As String
    Public DefaultCurrency As String
    Public DefaultLanguageCode As String
End Class
