''' <summary>
''' A whole number with its SQL forms.
''' </summary>
Public Class GBLong
    Public Property Value() As Integer

    Public Sub New()
    End Sub

    Public Sub New(ByVal value As Integer)
        Me.Value = value
    End Sub

    Public Function VBtoSQL(Optional ByVal BaseType As GDeclaration.EDBDriverType = GDeclaration.EDBDriverType.EDBPostgreSQL) As String
        Return CStr(Value)
    End Function

    Public Sub SQLToVB(ByVal v As Object)
        v = FromSQL(v)
        Value = If(v Is Nothing, 0, CInt(v))
    End Sub
End Class
