''' <summary>
''' A list of the messages of one domain of a message database (DatabaseName: its DSN or file,
''' Domain: the domain, Language: the language of the texts), each shown by its text and bound
''' by its code. BoundText is the code of the chosen message. Sorted lists them by text, else
''' by code. The messages are read when first needed after DatabaseName, Domain or Language change.
''' </summary>
Public Class GEList
    Inherits UserControl
    Implements ISupportInitialize

    Private WithEvents lstItems As New ListBox
    Private ReadOnly mCodes As New List(Of String)
    Private mDB As GBasic.GMDB
    Private mDatabaseName As String = ""
    Private mDomain As String = ""
    Private mLanguage As String = ""
    Private mLoaded As Boolean
    Private mSorted As Boolean
    Private mPending As String = ""

    Public Sub New()
        lstItems.Dock = DockStyle.Fill
        lstItems.IntegralHeight = False
        Controls.Add(lstItems)
    End Sub

    ''' <summary>The message database: a DSN, or the path of the database file (GMDB.DSNName).</summary>
    Public Property DatabaseName() As String
        Get
            Return mDatabaseName
        End Get
        Set(ByVal value As String)
            mDatabaseName = If(value, "")
            mLoaded = False
        End Set
    End Property

    Public Property Domain() As String
        Get
            Return mDomain
        End Get
        Set(ByVal value As String)
            mDomain = If(value, "")
            mLoaded = False
        End Set
    End Property

    ''' <summary>The language code of the texts (GB.Language); a message without a text in it shows its default one.</summary>
    Public Property Language() As String
        Get
            Return mLanguage
        End Get
        Set(ByVal value As String)
            mLanguage = If(value, "")
            mLoaded = False
        End Set
    End Property

    Public Property Sorted() As Boolean
        Get
            Return mSorted
        End Get
        Set(ByVal value As Boolean)
            mSorted = value
            mLoaded = False
        End Set
    End Property

    ''' <summary>
    ''' The code and text of the messages of Domain, each in Language where it has a text in it
    ''' (else its default text), that pass CodeLimit (an SQL condition on Code, may be empty),
    ''' ordered by OrderBy (SQL, may be empty: by code; the text is also named Label). Nothing
    ''' when they can't be read.
    ''' </summary>
    Public Shared Function ReadMessages(ByVal DB As GBasic.GMDB, ByVal Domain As String, ByVal Language As String, ByVal CodeLimit As String, ByVal OrderBy As String) As DataTable
        Dim SQL As String = "SELECT Code, Message, Message AS Label FROM (SELECT DISTINCT ON (Code) Code, Message FROM Message" _
            & " WHERE Domain = ? AND Language IN (?, '') ORDER BY Code, Language DESC) AS Message"
        If CodeLimit <> "" Then SQL = SQL & " WHERE (" & CodeLimit & ")"
        SQL = SQL & " ORDER BY " & If(OrderBy <> "", OrderBy, "Code")
        Return DB.Query(SQL, New Object() {CInt(Val(Domain)), If(Language, "")})
    End Function

    ''' <summary>Opens DatabaseName for a control that reads it; Nothing when it can't be opened.</summary>
    Public Shared Function Connect(ByVal DB As GBasic.GMDB, ByVal DatabaseName As String) As GBasic.GMDB
        If DB IsNot Nothing AndAlso DB.DSN = GBasic.GMDB.DSNName(DatabaseName) Then Return DB
        DB = New GBasic.GMDB
        If DB.Init(DatabaseName) Then Return DB
        Return Nothing
    End Function

    Private Sub EnsureLoaded()
        If mLoaded OrElse mDatabaseName = "" OrElse mDomain = "" Then Exit Sub
        mLoaded = True
        lstItems.Items.Clear()
        mCodes.Clear()
        mDB = Connect(mDB, mDatabaseName)
        Dim rows As DataTable = Nothing
        If mDB IsNot Nothing Then rows = ReadMessages(mDB, mDomain, mLanguage, "", If(mSorted, "Message", ""))
        If rows IsNot Nothing Then
            For Each row As DataRow In rows.Rows
                mCodes.Add(CStr(row("Code")))
                lstItems.Items.Add(If(IsDBNull(row("Message")), "", CStr(row("Message"))))
            Next
        End If
        BoundText = mPending
    End Sub

    ''' <summary>The code of the chosen message; setting it chooses the message of that code.</summary>
    Public Property BoundText() As String
        Get
            EnsureLoaded()
            If lstItems.SelectedIndex < 0 Then Return ""
            Return mCodes(lstItems.SelectedIndex)
        End Get
        Set(ByVal value As String)
            mPending = If(value, "").Trim()
            EnsureLoaded()
            lstItems.SelectedIndex = mCodes.IndexOf(mPending)
        End Set
    End Property

    ''' <summary>Closes the connection the list holds.</summary>
    Public Sub GConnectClose()
        If mDB IsNot Nothing Then mDB.Dispose()
        mDB = Nothing
    End Sub

    Public Property GEnabled() As Boolean
        Get
            Return Enabled
        End Get
        Set(ByVal value As Boolean)
            Enabled = value
        End Set
    End Property

    Public Property FontSize() As Single
        Get
            Return Font.Size
        End Get
        Set(ByVal value As Single)
            If value > 0 Then Font = New Font(Font.FontFamily, value, Font.Style)
        End Set
    End Property

    Private Sub lstItems_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstItems.SelectedIndexChanged
        If lstItems.SelectedIndex >= 0 Then mPending = mCodes(lstItems.SelectedIndex)
    End Sub

    Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
        If Visible Then EnsureLoaded()
        MyBase.OnVisibleChanged(e)
    End Sub

    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit
    End Sub
End Class
