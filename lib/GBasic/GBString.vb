''' <summary>
''' A text value with its SQL forms. An empty text is written to SQL as NULL, and a NULL read
''' back is an empty text.
''' </summary>
Public Class GBString
    Private mValue As String = String.Empty

    Public Sub New()
    End Sub

    Public Sub New(ByVal value As String)
        Me.Value = value
    End Sub

    Public Sub New(ByVal value As GBString)
        Me.Value = value.Value
    End Sub

    ''' <summary>A text stands for a GBString of that value.</summary>
    Public Shared Widening Operator CType(ByVal s As String) As GBString
        Return New GBString(s)
    End Operator

    Public Property Value() As String
        Get
            Return mValue
        End Get
        Set(ByVal v As String)
            mValue = If(v, String.Empty)
        End Set
    End Property

    ''' <summary>
    ''' The value as an SQL literal: 'text' with quotes doubled, NULL when empty.
    ''' </summary>
    Public Function VBtoSQL(Optional ByVal BaseType As GDeclaration.EDBDriverType = GDeclaration.EDBDriverType.EDBPostgreSQL) As String
        If mValue.Length = 0 Then Return "NULL"
        Return Quote(mValue)
    End Function

    ''' <summary>
    ''' The comparison with the value, to follow a column name: " = 'text' ", or " IS NULL "
    ''' when empty.
    ''' </summary>
    Public Function VBtoSQLEgal(Optional ByVal BaseType As GDeclaration.EDBDriverType = GDeclaration.EDBDriverType.EDBPostgreSQL) As String
        If mValue.Length = 0 Then Return " IS NULL "
        Return " = " & Quote(mValue) & " "
    End Function

    ''' <summary>
    ''' The opposite comparison, to follow a column name: " <> 'text' ", or " IS NOT NULL " when
    ''' empty.
    ''' </summary>
    Public Function VBtoSQLDiff(Optional ByVal BaseType As GDeclaration.EDBDriverType = GDeclaration.EDBDriverType.EDBPostgreSQL) As String
        If mValue.Length = 0 Then Return " IS NOT NULL "
        Return " <> " & Quote(mValue) & " "
    End Function

    ''' <summary>
    ''' Takes a value read from the database, trimmed; NULL gives an empty text.
    ''' </summary>
    Public Sub SQLToVB(ByVal v As Object)
        v = FromSQL(v)
        If v Is Nothing Then Value = String.Empty Else Value = Trim(CStr(v))
    End Sub

    ''' <summary>
    ''' The value as text of a report formula in single quotes: quotes are doubled.
    ''' </summary>
    Public Function VBtoCR() As String
        Return mValue.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Replaces every occurrence of Find in the value.
    ''' </summary>
    Public Sub Replace(ByVal Find As String, ByVal Replacement As String, Optional ByVal Compare As CompareMethod = CompareMethod.Binary)
        If mValue.Length = 0 OrElse String.IsNullOrEmpty(Find) Then Exit Sub
        Value = Strings.Replace(mValue, Find, Replacement, 1, -1, Compare)
    End Sub

    ''' <summary>
    ''' Splits the value at the first Separator: First gets what stands before it, Rest what
    ''' follows. Without the separator First gets the whole value and Rest is empty.
    ''' </summary>
    Public Sub Separate(ByVal Separator As String, ByRef First As String, ByRef Rest As String, Optional ByVal Compare As CompareMethod = CompareMethod.Binary)
        Dim p As Integer = InStr(1, mValue, Separator, Compare)
        If p = 0 OrElse Separator.Length = 0 Then
            First = mValue
            Rest = String.Empty
        Else
            First = Left(mValue, p - 1)
            Rest = Mid(mValue, p + Separator.Length)
        End If
    End Sub

    ''' <summary>
    ''' 1-based position of the last occurrence of Find, 0 when absent.
    ''' </summary>
    Public Function LastPosition(ByVal Find As String, Optional ByVal Compare As CompareMethod = CompareMethod.Binary) As Integer
        Return InStrRev(mValue, Find, -1, Compare)
    End Function

    ''' <summary>
    ''' The value with the user's wildcards (* and ?) turned into those of SQL LIKE (% and _),
    ''' unless KeepWildcards is True.
    ''' </summary>
    Public Function TranslateLikeCriteria(ByVal KeepWildcards As Boolean) As String
        If KeepWildcards Then Return mValue
        Return mValue.Replace("*"c, "%"c).Replace("?"c, "_"c)
    End Function

    Public Overrides Function ToString() As String
        Return mValue
    End Function
End Class
