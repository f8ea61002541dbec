''' <summary>
''' A ticket of a company by code and usage. The key of a ticket is its code followed by the
''' usage in two digits ("AB05" is code AB, usage 5).
''' </summary>
Public Class GTicketCodeUsage
    Public Property CompanyCode() As String
    Public Property Code() As String
    Public Property Usage() As Short

    ''' <summary>From a ticket key; a key without two trailing digits is all code, usage 0.</summary>
    Public Sub New(ByVal CompanyCode As String, ByVal Key As String)
        Me.CompanyCode = CompanyCode
        Key = Trim(If(Key, String.Empty))
        If Key.Length > 2 AndAlso Char.IsDigit(Key(Key.Length - 1)) AndAlso Char.IsDigit(Key(Key.Length - 2)) Then
            Code = Key.Substring(0, Key.Length - 2).TrimEnd()
            Usage = CShort(Key.Substring(Key.Length - 2))
        Else
            Code = Key
            Usage = 0
        End If
    End Sub

    Public Sub New(ByVal CompanyCode As String, ByVal Code As String, ByVal Usage As Short)
        Me.CompanyCode = CompanyCode
        Me.Code = Code
        Me.Usage = Usage
    End Sub
End Class
