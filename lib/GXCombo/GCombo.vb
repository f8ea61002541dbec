''' <summary>
''' A data combo: the rows of SQL run on DSN, each shown by its ListField and bound by its
''' BoundColumn. A code box (VisibleText, TextProportion of the width) beside the list takes the
''' bound code: typing a code selects its row, choosing a row puts its code in the box. Text is
''' the code in the box, BoundText the bound code of the chosen row, defText the text it shows.
''' The rows are read when first needed after DSN, SQL, BoundColumn or ListField change.
''' </summary>
Public Class GCombo
    Inherits UserControl
    Implements ISupportInitialize

    Private WithEvents txtCode As New TextBox
    Private WithEvents cmbList As New ComboBox
    Private ReadOnly mBound As New List(Of String)
    Private mDB As GBasic.GMDB
    Private mDSN As String = ""
    Private mSQL As String = ""
    Private mBoundColumn As String = ""
    Private mListField As String = ""
    Private mLoaded As Boolean
    Private mSyncing As Boolean
    Private mVisibleText As Boolean = True
    Private mTextProportion As Double = 0.25

    Public Event Change(ByVal sender As Object, ByVal e As EventArgs)

    Public Sub New()
        cmbList.DropDownStyle = ComboBoxStyle.DropDownList
        Controls.Add(txtCode)
        Controls.Add(cmbList)
        Height = cmbList.Height
    End Sub

#Region "Source"
    Public Property DSN() As String
        Get
            Return mDSN
        End Get
        Set(ByVal value As String)
            mDSN = If(value, "")
            mLoaded = False
        End Set
    End Property

    Public Property SQL() As String
        Get
            Return mSQL
        End Get
        Set(ByVal value As String)
            mSQL = If(value, "")
            mLoaded = False
        End Set
    End Property

    Public Property BoundColumn() As String
        Get
            Return mBoundColumn
        End Get
        Set(ByVal value As String)
            mBoundColumn = If(value, "")
            mLoaded = False
        End Set
    End Property

    Public Property ListField() As String
        Get
            Return mListField
        End Get
        Set(ByVal value As String)
            mListField = If(value, "")
            mLoaded = False
        End Set
    End Property

    ''' <summary>Reads the rows of SQL once DSN, SQL and ListField are given; the code in the box is selected again.</summary>
    Private Sub EnsureLoaded()
        If mLoaded OrElse mDSN = "" OrElse mSQL = "" OrElse mListField = "" Then Exit Sub
        mLoaded = True
        Dim code As String = txtCode.Text
        mSyncing = True
        cmbList.Items.Clear()
        mBound.Clear()
        mDB = GXEList.GEList.Connect(mDB, mDSN)
        Dim rows As DataTable = Nothing
        If mDB IsNot Nothing Then rows = mDB.Query(mSQL, Nothing)
        If rows IsNot Nothing Then
            For Each row As DataRow In rows.Rows
                cmbList.Items.Add(Trim(CStr(If(IsDBNull(row(mListField)), "", row(mListField)))))
                mBound.Add(Trim(CStr(If(IsDBNull(row(If(mBoundColumn = "", mListField, mBoundColumn))), "", row(If(mBoundColumn = "", mListField, mBoundColumn))))))
            Next
        End If
        mSyncing = False
        SelectCode(code)
    End Sub

    ''' <summary>Closes the connection the combo holds.</summary>
    Public Sub GConnectClose()
        If mDB IsNot Nothing Then mDB.Dispose()
        mDB = Nothing
    End Sub
#End Region

#Region "Value"
    ''' <summary>The code in the code box.</summary>
    Public Overrides Property Text() As String
        Get
            EnsureLoaded()
            Return txtCode.Text
        End Get
        Set(ByVal value As String)
            EnsureLoaded()
            SelectCode(value)
        End Set
    End Property

    ''' <summary>The bound code of the chosen row; empty when none is chosen.</summary>
    Public Property BoundText() As String
        Get
            EnsureLoaded()
            If cmbList.SelectedIndex < 0 Then Return ""
            Return mBound(cmbList.SelectedIndex)
        End Get
        Set(ByVal value As String)
            EnsureLoaded()
            SelectCode(value)
        End Set
    End Property

    ''' <summary>The text the chosen row shows; empty when none is chosen.</summary>
    Public ReadOnly Property defText() As String
        Get
            EnsureLoaded()
            If cmbList.SelectedIndex < 0 Then Return ""
            Return CStr(cmbList.SelectedItem)
        End Get
    End Property

    Public Property SelectedIndex() As Integer
        Get
            EnsureLoaded()
            Return cmbList.SelectedIndex
        End Get
        Set(ByVal value As Integer)
            EnsureLoaded()
            If value < cmbList.Items.Count Then cmbList.SelectedIndex = value
        End Set
    End Property

    ''' <summary>
    ''' Puts the code in the box and chooses its row (none if the code has no row); Change is
    ''' raised only when the code or the row changes.
    ''' </summary>
    Private Sub SelectCode(ByVal code As String)
        code = If(code, "")
        Dim Index As Integer = mBound.FindIndex(Function(b) String.Compare(b, code.Trim(), True) = 0)
        If txtCode.Text = code AndAlso cmbList.SelectedIndex = Index Then Exit Sub
        mSyncing = True
        txtCode.Text = code
        cmbList.SelectedIndex = Index
        mSyncing = False
        RaiseEvent Change(Me, EventArgs.Empty)
    End Sub

    Private Sub txtCode_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtCode.TextChanged
        If mSyncing Then Exit Sub
        mSyncing = True
        cmbList.SelectedIndex = mBound.FindIndex(Function(b) String.Compare(b, txtCode.Text.Trim(), True) = 0)
        mSyncing = False
        RaiseEvent Change(Me, EventArgs.Empty)
    End Sub

    Private Sub cmbList_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbList.SelectedIndexChanged
        If mSyncing OrElse cmbList.SelectedIndex < 0 Then Exit Sub
        mSyncing = True
        txtCode.Text = mBound(cmbList.SelectedIndex)
        mSyncing = False
        RaiseEvent Change(Me, EventArgs.Empty)
    End Sub

    Private Sub cmbList_DropDown(ByVal sender As Object, ByVal e As EventArgs) Handles cmbList.DropDown
        EnsureLoaded()
    End Sub

    Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
        If Visible Then EnsureLoaded()
        MyBase.OnVisibleChanged(e)
    End Sub
#End Region

#Region "Look"
    ''' <summary>True: the code box is shown.</summary>
    Public Property VisibleText() As Boolean
        Get
            Return mVisibleText
        End Get
        Set(ByVal value As Boolean)
            mVisibleText = value
            PerformLayout()
        End Set
    End Property

    ''' <summary>The part of the width the code box takes.</summary>
    Public Property TextProportion() As Double
        Get
            Return mTextProportion
        End Get
        Set(ByVal value As Double)
            mTextProportion = value
            PerformLayout()
        End Set
    End Property

    Public Property Mask() As String

    Public Property MaxLength() As Integer
        Get
            Return txtCode.MaxLength
        End Get
        Set(ByVal value As Integer)
            txtCode.MaxLength = If(value > 0, value, 32767)
        End Set
    End Property

    ''' <summary>False: the code is typed in capitals.</summary>
    Public Property UpperLower() As Boolean
        Get
            Return txtCode.CharacterCasing = CharacterCasing.Normal
        End Get
        Set(ByVal value As Boolean)
            txtCode.CharacterCasing = If(value, CharacterCasing.Normal, CharacterCasing.Upper)
        End Set
    End Property

    Public Property Tabul() As Boolean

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

    Protected Overrides Sub OnLayout(ByVal e As LayoutEventArgs)
        MyBase.OnLayout(e)
        Dim w As Integer = If(mVisibleText, CInt(ClientSize.Width * mTextProportion), 0)
        txtCode.Visible = mVisibleText
        txtCode.SetBounds(0, 0, Math.Max(w - 2, 0), txtCode.Height)
        cmbList.SetBounds(w, 0, Math.Max(ClientSize.Width - w, 0), cmbList.Height)
    End Sub
#End Region

    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit
    End Sub
End Class
