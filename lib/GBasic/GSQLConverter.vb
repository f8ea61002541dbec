''' <summary>
''' SQL expressions for conversions that each database spells its own way, written here for
''' PostgreSQL. Expr is an SQL expression (a column, a function of columns).
''' </summary>
Public Class GSQLConverter

    ''' <summary>The expression as text.</summary>
    Public Function GCStr(ByVal BaseType As GDeclaration.EDBDriverType, ByVal Expr As String) As String
        Return "CAST(" & Expr & " AS varchar)"
    End Function

    ''' <summary>The expression as a whole number.</summary>
    Public Function GCLng(ByVal BaseType As GDeclaration.EDBDriverType, ByVal Expr As String) As String
        Return "CAST(" & Expr & " AS integer)"
    End Function

    ''' <summary>The text without leading and trailing spaces.</summary>
    Public Function GTrim(ByVal BaseType As GDeclaration.EDBDriverType, ByVal Expr As String) As String
        Return "TRIM(" & Expr & ")"
    End Function

    ''' <summary>The number of characters of the text.</summary>
    Public Function GLen(ByVal BaseType As GDeclaration.EDBDriverType, ByVal Expr As String) As String
        Return "LENGTH(" & Expr & ")"
    End Function

    ''' <summary>Length characters of the text from the 1-based position Start (an expression too).</summary>
    Public Function GMid(ByVal BaseType As GDeclaration.EDBDriverType, ByVal Expr As String, ByVal Start As String, ByVal Length As Integer) As String
        Return "SUBSTRING(" & Expr & " FROM " & Start & " FOR " & Length & ")"
    End Function

    ''' <summary>
    ''' The date as text in a .NET date pattern (dd/MM/yyyy, yyyy-MM-dd HH:mm:ss ...).
    ''' </summary>
    Public Function GFormatDate(ByVal BaseType As GDeclaration.EDBDriverType, ByVal Expr As String, ByVal Format As String) As String
        Return "to_char(" & Expr & ", '" & DatePattern(Format).Replace("'", "''") & "')"
    End Function

    ''' <summary>
    ''' A .NET date pattern in the form of PostgreSQL's to_char: yyyy, yy, MM, M, dd, d, HH, H,
    ''' hh, mm, ss; other characters stand for themselves.
    ''' </summary>
    Public Shared Function DatePattern(ByVal Format As String) As String
        Dim map As String(,) = {{"yyyy", "YYYY"}, {"yy", "YY"}, {"MM", "MM"}, {"M", "FMMM"}, {"dd", "DD"}, {"d", "FMDD"},
                                {"HH", "HH24"}, {"H", "FMHH24"}, {"hh", "HH12"}, {"h", "FMHH12"}, {"mm", "MI"}, {"ss", "SS"}}
        Dim sb As New System.Text.StringBuilder
        Dim i As Integer = 0
        While i < Format.Length
            Dim done As Boolean = False
            For k As Integer = 0 To map.GetLength(0) - 1
                If String.CompareOrdinal(Format, i, map(k, 0), 0, map(k, 0).Length) = 0 Then
                    sb.Append(map(k, 1))
                    i += map(k, 0).Length
                    done = True
                    Exit For
                End If
            Next
            If Not done Then
                Dim c As Char = Format(i)
                If Char.IsLetter(c) Then sb.Append(""""c).Append(c).Append(""""c) Else sb.Append(c)
                i += 1
            End If
        End While
        Return sb.ToString()
    End Function
End Class
