''' <summary>
''' A period from StartDate to EndDate.
''' </summary>
Public Class GBTimePeriod
    Public Property StartDate() As GBDate
    Public Property EndDate() As GBDate

    Public Sub New(ByVal StartDate As GBDate, ByVal EndDate As GBDate)
        Me.StartDate = New GBDate(StartDate)
        Me.EndDate = New GBDate(EndDate)
    End Sub
End Class
