''' <summary>
''' The criteria of one kind that a report is made with, counted from 1. An operation passes them
''' when it matches one of the including criteria (if there is any) and none of the excluding ones.
''' </summary>
Public Class GCollectionGCriteria
    Inherits GGenericCollection(Of GCriteria)

    ''' <summary>Whether Value passes the criteria (Nothing or no criteria: every value passes).</summary>
    Public Shared Function Pass(ByVal Criteria As GCollectionGCriteria, ByVal Value As String) As Boolean
        If Criteria Is Nothing OrElse Criteria.Count = 0 Then Return True
        Return Pass(Criteria, Function(C) C.Values().Contains(If(Value, String.Empty).Trim(), StringComparer.OrdinalIgnoreCase))
    End Function

    ''' <summary>Whether an operation passes the criteria, Match telling whether it matches one.</summary>
    Public Shared Function Pass(ByVal Criteria As GCollectionGCriteria, ByVal Match As Func(Of GCriteria, Boolean)) As Boolean
        If Criteria Is Nothing OrElse Criteria.Count = 0 Then Return True
        Dim Included As Boolean = False
        Dim HasInclusion As Boolean = False
        For Each C As GCriteria In Criteria
            If C.Egality.Value Then
                HasInclusion = True
                If Match(C) Then Included = True
            ElseIf Match(C) Then
                Return False
            End If
        Next
        Return Included OrElse Not HasInclusion
    End Function
End Class
