''' <summary>
''' A ticket of a company by code and usage. The key of a ticket is its code followed by the
''' usage ("AB05" or "AB5" is code AB, usage 5, "000011" code 00001, usage 1; the callers write
''' Code & Usage unpadded).
''' </summary>
Public Class GTicketCodeUsage
    Public Property CompanyCode() As String
    Public Property Code() As String
    Public Property Usage() As Short

    ''' <summary>
    ''' From a ticket key: a key of five digits and a number is the five-digit code (as the code
    ''' generator makes them) and its usage; else its two trailing digits are the usage, else its
    ''' one trailing digit; a key with no trailing digit is all code, usage 0.
    ''' </summary>
    Public Sub New(ByVal CompanyCode As String, ByVal Key As String)
        Me.CompanyCode = CompanyCode
        Key = Trim(If(Key, String.Empty))
        Dim n As Integer = 0
        If Key.Length > 5 AndAlso Key.Length <= 9 AndAlso Key.All(AddressOf Char.IsDigit) Then
            n = Key.Length - 5
        ElseIf Key.Length > 2 AndAlso Char.IsDigit(Key(Key.Length - 1)) AndAlso Char.IsDigit(Key(Key.Length - 2)) Then
            n = 2
        ElseIf Key.Length > 1 AndAlso Char.IsDigit(Key(Key.Length - 1)) Then
            n = 1
        End If
        Code = Key.Substring(0, Key.Length - n).TrimEnd()
        Usage = If(n = 0, 0S, CShort(Key.Substring(Key.Length - n)))
    End Sub

    Public Sub New(ByVal CompanyCode As String, ByVal Code As String, ByVal Usage As Short)
        Me.CompanyCode = CompanyCode
        Me.Code = Code
        Me.Usage = Usage
    End Sub
End Class
