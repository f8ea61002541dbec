''' <summary>
''' A drop-down list of the messages of one domain of a message database (DatabaseName,
''' Domain), read as GXEList.GEList reads them (in Language), limited by CodeLimit (an SQL
''' condition on the code) and ordered by OrderBy (SQL, default by code). EmptyAllowed puts an empty choice
''' first. BoundText is the code of the chosen message; Change is raised when it changes.
''' </summary>
Public Class GECombo
    Inherits ComboBox
    Implements ISupportInitialize

    Private ReadOnly mCodes As New List(Of String)
    Private mDB As GBasic.GMDB
    Private mDatabaseName As String = ""
    Private mDomain As String = ""
    Private mLanguage As String = ""
    Private mCodeLimit As String = ""
    Private mOrderBy As String = ""
    Private mEmptyAllowed As Boolean
    Private mLoaded As Boolean
    Private mPending As String = ""

    Public Event Change(ByVal sender As Object, ByVal e As EventArgs)

    Public Sub New()
        DropDownStyle = ComboBoxStyle.DropDownList
    End Sub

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

    Public Property CodeLimit() As String
        Get
            Return mCodeLimit
        End Get
        Set(ByVal value As String)
            mCodeLimit = If(value, "")
            mLoaded = False
        End Set
    End Property

    Public Property OrderBy() As String
        Get
            Return mOrderBy
        End Get
        Set(ByVal value As String)
            mOrderBy = If(value, "")
            mLoaded = False
        End Set
    End Property

    Public Property EmptyAllowed() As Boolean
        Get
            Return mEmptyAllowed
        End Get
        Set(ByVal value As Boolean)
            mEmptyAllowed = value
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

    Private Sub EnsureLoaded()
        If mLoaded OrElse mDatabaseName = "" OrElse mDomain = "" Then Exit Sub
        mLoaded = True
        Items.Clear()
        mCodes.Clear()
        If mEmptyAllowed Then
            mCodes.Add("")
            Items.Add("")
        End If
        mDB = GXEList.GEList.Connect(mDB, mDatabaseName)
        Dim rows As DataTable = Nothing
        If mDB IsNot Nothing Then rows = GXEList.GEList.ReadMessages(mDB, mDomain, mLanguage, mCodeLimit, mOrderBy)
        If rows IsNot Nothing Then
            For Each row As DataRow In rows.Rows
                mCodes.Add(CStr(row("Code")))
                Items.Add(If(IsDBNull(row("Message")), "", CStr(row("Message"))))
            Next
        End If
        BoundText = mPending
    End Sub

    ''' <summary>The code of the chosen message; setting it chooses the message of that code.</summary>
    Public Property BoundText() As String
        Get
            EnsureLoaded()
            If SelectedIndex < 0 Then Return ""
            Return mCodes(SelectedIndex)
        End Get
        Set(ByVal value As String)
            mPending = If(value, "").Trim()
            EnsureLoaded()
            If mLoaded Then SelectedIndex = mCodes.IndexOf(mPending)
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

    Protected Overrides Sub OnSelectedIndexChanged(ByVal e As EventArgs)
        If SelectedIndex >= 0 Then mPending = mCodes(SelectedIndex)
        MyBase.OnSelectedIndexChanged(e)
        RaiseEvent Change(Me, e)
    End Sub

    Protected Overrides Sub OnDropDown(ByVal e As EventArgs)
        EnsureLoaded()
        MyBase.OnDropDown(e)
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
