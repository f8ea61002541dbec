Friend Class GMMsg
    'Function GetGlobalErrMessage
    '****************
    'role          : finds in the message table, the error message corresponding to the error code passed.
    'return        : error message
    'arguments     :
    '               - Code : Error code
    'comment       :
    '****************
    Public Function GetGlobalErrMessage(ByRef Code As ERunGlobalErrMsg, Optional ByRef CleanMsg As Boolean = True) As String
        'Specific to /DG Version
        ' Error messages sit in message domain 54. CShort raises an overflow for any enum value
        ' outside the Short range.
        GetGlobalErrMessage = GetMessage(EGGEXPDomain.EGGEXPDRunGlobalErrMsg, CShort(Code), CleanMsg)
    End Function
    Public Function GetGlobalMessage(ByRef Code As EGlobalMessage, Optional ByRef CleanMsg As Boolean = False) As String
        'day 20161003 - export universel
        ' General messages sit in domain 56 and, unlike error messages, come back uncleaned unless
        ' the caller asks for cleaning.
        GetGlobalMessage = GetMessage(EGGEXPDomain.EGGEXPDGlobalMessage, CShort(Code), CleanMsg)
    End Function
    Private Function GetMessage(ByRef domain As Short, ByRef Code As Short, ByRef CleanMsg As Boolean) As String
        GetMessage = GGlobal.MMessage.FindMessage(domain, Code)
        If CleanMsg Then
            GetMessage = UpgradeSupport.GUIGUIGlobal_definst.GU.Translator.GetCleanMessage(GetMessage)
        End If
    End Function
End Class
