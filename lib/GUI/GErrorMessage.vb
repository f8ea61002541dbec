''' <summary>Shows an error to the user.</summary>
Public Class GErrorMessage

    ''' <summary>
    ''' Shows Err's text; with Detail, also where it arose and the system's own words. Info is
    ''' added under the text.
    ''' </summary>
    Public Shared Sub Display(ByVal Err As GError, Optional ByVal Detail As Boolean = True, Optional ByVal Info As String = "", Optional ByVal Title As String = "", Optional ByVal Icon As Icon = Nothing)
        Dim Text As String = If(Detail, Err.ToString(), Err.message.Message)
        If Info <> String.Empty Then Text &= vbNewLine & Info
        MsgBox(Text, MsgBoxStyle.Critical, Title)
    End Sub

    Public Shared Sub DisplaySingleMessage(ByVal Message As String)
        MsgBox(Message, MsgBoxStyle.Critical)
    End Sub
End Class
