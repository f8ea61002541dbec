''' <summary>
''' One criterion of a report: its code (Criteria: the more-info code for the more-info criteria),
''' its label, the value or comma-separated values, their name, and whether the report keeps
''' (Egality True) or leaves out the operations that match.
''' </summary>
Public Class GCriteria
    Public Property Criteria As New GBString
    Public Property Label As New GBString
    Public Property Value As New GBString
    Public Property Name As New GBString
    Public Property Egality As New GBBoolean

    ''' <summary>The values of the criterion: its comma-separated list, each trimmed.</summary>
    Public Function Values() As String()
        Return Value.Value.Split(","c).Select(Function(V) V.Trim()).Where(Function(V) V <> String.Empty).ToArray()
    End Function
End Class
