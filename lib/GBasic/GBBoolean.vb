''' <summary>
''' A boolean value with its SQL forms. The literal '1' or '0' is read by PostgreSQL both as a
''' boolean and as a number, whichever the column is.
''' </summary>
Public Class GBBoolean
    Public Property Value() As Boolean

    Public Sub New()
    End Sub

    Public Sub New(ByVal value As Boolean)
        Me.Value = value
    End Sub

    Public Function VBtoSQL(Optional ByVal BaseType As GDeclaration.EDBDriverType = GDeclaration.EDBDriverType.EDBPostgreSQL) As String
        Return If(Value, "'1'", "'0'")
    End Function

    ''' <summary>
    ''' Takes a value read from the database: a boolean, a number (not 0 is True) or its text;
    ''' NULL is False.
    ''' </summary>
    Public Sub SQLToVB(ByVal v As Object)
        v = FromSQL(v)
        If v Is Nothing Then
            Value = False
        ElseIf TypeOf v Is String Then
            Dim s As String = Trim(CStr(v))
            Value = s.Length > 0 AndAlso (String.Compare(s, "t", True) = 0 OrElse String.Compare(s, "true", True) = 0 OrElse (IsNumeric(s) AndAlso Val(s) <> 0))
        Else
            Value = CBool(v)
        End If
    End Sub

    Public Overrides Function ToString() As String
        Return Value.ToString()
    End Function
End Class
