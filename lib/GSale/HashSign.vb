''' <summary>
''' The signature of a shift's data: its SHA-256 digest in hexadecimal. Data changed after it was
''' signed no longer verifies.
''' </summary>
Public Class HashSign

    Public Shared Function Sign(ByVal Data As String) As String
        Using sha As SHA256 = SHA256.Create()
            Return BitConverter.ToString(sha.ComputeHash(System.Text.Encoding.UTF8.GetBytes(Data))).Replace("-", "")
        End Using
    End Function

    Public Shared Function Verify(ByVal Data As String, ByVal Signature As String) As Boolean
        Return Not String.IsNullOrEmpty(Signature) AndAlso String.Equals(Sign(Data), Signature.Trim(), StringComparison.OrdinalIgnoreCase)
    End Function

End Class
