''' <summary>
''' The texts of a program, read from its message database: FindMessage(domain, code). Init
''' takes the DSN, or the path of the message database file, whose base name is the DSN (see
''' GMDB.DSNName). Texts are read once and kept.
''' </summary>
Public Class GMMessage
    Private ReadOnly mDB As New GMDB
    Private ReadOnly mCache As New Dictionary(Of String, String)
    Private mList As List(Of GMessage)
    Private mListIndex As Integer

    ''' <summary>The DSN of the message database, for the controls that read it themselves.</summary>
    Public ReadOnly Property Source() As String
        Get
            Return mDB.DSN
        End Get
    End Property

    Public Function Init(ByVal DataBase As String) As Boolean
        mCache.Clear()
        Return mDB.Init(DataBase)
    End Function

    ''' <summary>
    ''' The text of message Code in Domain, in the language of GB.Language; an empty text when
    ''' there is none.
    ''' </summary>
    Public Function FindMessage(ByVal Domain As Integer, ByVal Code As Integer) As String
        Return FindMessageWithLanguage(Domain, Code, GBGlobal.GB.Language)
    End Function

    ''' <summary>
    ''' The text of message Code in Domain in Language (a language code, GD.GetLanguageString),
    ''' or the default text (no language) when that language has none.
    ''' </summary>
    Public Function FindMessageWithLanguage(ByVal Domain As Integer, ByVal Code As Integer, ByVal Language As String) As String
        Language = If(Language, String.Empty)
        Dim key As String = Domain & "|" & Code & "|" & Language
        Dim text As String = Nothing
        If mCache.TryGetValue(key, text) Then Return text
        Dim table As DataTable = mDB.Query("SELECT Message FROM Message WHERE Domain = ? AND Code = ? AND Language IN (?, '') ORDER BY Language DESC", New Object() {Domain, Code, Language})
        text = String.Empty
        If table IsNot Nothing AndAlso table.Rows.Count > 0 Then text = CStr(table.Rows(0)(0))
        mCache(key) = text
        Return text
    End Function

    ''' <summary>
    ''' The default texts of Domain, in code order.
    ''' </summary>
    Private Function ReadDomain(ByVal Domain As Integer) As List(Of GMessage)
        Dim list As New List(Of GMessage)
        Dim table As DataTable = mDB.Query("SELECT Code, Message FROM Message WHERE Domain = ? AND Language = ? ORDER BY Code", New Object() {Domain, ""})
        If table IsNot Nothing Then
            For Each row As DataRow In table.Rows
                list.Add(New GMessage With {.Domain = Domain, .Code = CInt(row(0)), .Message = If(IsDBNull(row(1)), String.Empty, CStr(row(1)))})
            Next
        End If
        Return list
    End Function

    ''' <summary>
    ''' Starts a walk over the messages of Domain: Message gets the first. False when the domain
    ''' has none.
    ''' </summary>
    Public Function FindFirstMessage(ByVal Domain As Integer, ByRef Message As GMessage) As Boolean
        mList = ReadDomain(Domain)
        mListIndex = 0
        Return FindNextMessage(Message)
    End Function

    ''' <summary>
    ''' The next message of the walk that FindFirstMessage started; False after the last.
    ''' </summary>
    Public Function FindNextMessage(ByRef Message As GMessage) As Boolean
        If mList Is Nothing OrElse mListIndex >= mList.Count Then Return False
        Dim m As GMessage = mList(mListIndex)
        mListIndex += 1
        If Message Is Nothing Then Message = New GMessage
        Message.Domain = m.Domain
        Message.Code = m.Code
        Message.Message = m.Message
        Return True
    End Function

    ''' <summary>
    ''' Fills List with the messages of Domain, each under its code; what List held is cleared.
    ''' </summary>
    Public Function GetList(ByVal Domain As Integer, ByRef List As GCollectionGMessage) As Boolean
        If List Is Nothing Then List = New GCollectionGMessage
        List.Clear()
        For Each m As GMessage In ReadDomain(Domain)
            List.Add(m, CStr(m.Code))
        Next
        Return List.Count > 0
    End Function
End Class
