''' <summary>
''' The logon that the accounting hands the cash-desk program when it opens a shift there
''' ("autologon:" argument): company, cashier, password, mode and the shift's file, encrypted so
''' that the password does not stand in clear on the command line.
''' </summary>
Public Class GAutoLogonEncryptor
    Private Shared ReadOnly Key As Byte() = SHA256.Create().ComputeHash(System.Text.Encoding.UTF8.GetBytes("GSale.GAutoLogonEncryptor"))

    Public Property Company As GData.GCompany
    Public Property Cashier As GData.GCashier
    Public Property CashierPassword As String = String.Empty
    Public Property LoginMode As AutoLogonModeEnum
    Public Property ShiftPath As String = String.Empty

    ''' <summary>The fields, one a line, encrypted with AES; the IV first, all in Base64.</summary>
    Public Function GetEncryptedString() As String
        Dim Text As String = String.Join(vbLf, Company.Code.Value, Cashier.Code.Value, CashierPassword, CInt(LoginMode).ToString(), ShiftPath)
        Using Aes As Aes = Aes.Create()
            Aes.Key = Key
            Aes.GenerateIV()
            Using Encryptor As ICryptoTransform = Aes.CreateEncryptor()
                Dim Data As Byte() = System.Text.Encoding.UTF8.GetBytes(Text)
                Return Convert.ToBase64String(Aes.IV.Concat(Encryptor.TransformFinalBlock(Data, 0, Data.Length)).ToArray())
            End Using
        End Using
    End Function
End Class
