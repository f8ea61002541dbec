''' <summary>One shift of the certification report: its accounting date, shift, status and incident.</summary>
Public Class GCertification
    Public Property AccountingDate As New GBDate
    Public Property CashState As New GBString
    Public Property Status As New GBString
    Public Property Incident As New GBString
    Public Property IncidentCreationDateTimeString As New GBString
End Class
