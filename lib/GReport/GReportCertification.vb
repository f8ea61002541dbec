''' <summary>
''' The certification report: one row per shift (status, accounting date, shift, incident and its
''' date) under the title and the formulas (header texts) the certification list gives.
''' </summary>
Public Class GReportCertification

    Private mTable As DataTable
    Private mTitle As String = String.Empty
    Private mFormulas As New List(Of String)

    ''' <summary>The rows Make computed.</summary>
    Public ReadOnly Property Table() As DataTable
        Get
            Return mTable
        End Get
    End Property

    Public Function Make(ByVal Certifications As List(Of GCertification), ByVal Title As String, ByVal Formulas As List(Of String)) As Boolean
        mTable = New DataTable("Certification")
        For Each Name As String In {"Status", "AccountingDate", "Shift", "Incident", "IncidentDate"}
            mTable.Columns.Add(Name, GetType(String))
        Next
        For Each C As GCertification In Certifications
            mTable.Rows.Add(C.Status.Value, C.AccountingDate.Value.ToString("dd/MM/yyyy"), C.CashState.Value, C.Incident.Value, C.IncidentCreationDateTimeString.Value)
        Next
        mTitle = Title
        mFormulas = New List(Of String)(Formulas)
        Return True
    End Function

    Public Function Edit(ByVal Destination As GUI.GReportViewer.DestinationEnum) As Boolean
        If mTable Is Nothing Then Return False
        Dim Doc As New GUI.GReportDoc
        Doc.Reset()
        Doc.ReportTitle = mTitle
        Doc.WindowTitle = mTitle
        Doc.Destination = Destination
        For i As Integer = 0 To mFormulas.Count - 1
            Doc.set_FFormulas(i, mFormulas(i))
        Next
        Doc.DataSource = mTable
        Doc.Action = 1
        Return True
    End Function
End Class
