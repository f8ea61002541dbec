''' <summary>
''' The texts of the GUI library, from its domains of the message database (see
''' GDeclaration.EGUIDomain).
''' </summary>
Public Class GTranslator
    Friend ReadOnly MMessage As New GMMessage

    Public Function GetGlobalMessage(ByVal Code As GDeclaration.EGGUIDglobalMessages) As String
        Return MMessage.FindMessage(GDeclaration.EGUIDomain.EDGlobal, Code)
    End Function

    Public Function GetMonthLabel(ByVal Month As EGUIMonthLabel) As String
        Return MMessage.FindMessage(GDeclaration.EGUIDomain.EDMonths, Month)
    End Function

    Public Function GetMonthShortLabel(ByVal Month As EGUIMonthLabel) As String
        Return MMessage.FindMessage(GDeclaration.EGUIDomain.EDShortMonths, Month)
    End Function

    Public Function GetDayLabel(ByVal Day As EGUIDaylabel) As String
        Return MMessage.FindMessage(GDeclaration.EGUIDomain.EDDays, Day)
    End Function

    ''' <summary>
    ''' Message without its access-key marks: "&amp;Open" gives "Open", "&amp;&amp;" gives "&amp;".
    ''' </summary>
    Public Function GetCleanMessage(ByVal Message As String) As String
        Return Message.Replace("&&", vbNullChar).Replace("&", String.Empty).Replace(vbNullChar, "&")
    End Function
End Class
