''' <summary>
''' A code selector: a code box, the label of that code and a button. The label is the
''' LabelField of the row of SQL (run on DSN) whose CodeField is the code. The button raises
''' ButtonClick (the caller lets the user choose), a double click raises DblClick, and a change of
''' the code raises Change. CodeProportion and ButtonProportion are the parts of the width (in
''' percent) the code box and the button take.
''' </summary>
Public Class GSelector
    Inherits UserControl
    Implements ISupportInitialize

    Private WithEvents txtCode As New TextBox
    Private WithEvents txtLabel As New TextBox
    Private WithEvents cmdButton As New Button
    ''' <summary>
    ''' Codes are keyed by their trimmed text and compared without regard to case, so "ab " in the
    ''' box finds the row whose code is "AB". When two rows share a code, the later row's label
    ''' wins.
    ''' </summary>
    Private ReadOnly mLabels As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private mDB As GBasic.GMDB
    Private mDSN As String = ""
    Private mSQL As String = ""
    Private mCodeField As String = ""
    Private mLabelField As String = ""
    ''' <summary>
    ''' False when the rows must be read again. Each source setter clears it, and ShowLabel reads
    ''' the rows and sets it.
    ''' </summary>
    Private mLoaded As Boolean
    ''' <summary>
    ''' Both proportions are percents of the client width. At 300 pixels with 20 and 10, the code
    ''' box starts at 0 and gets 60 pixels (drawn 58 wide to leave a gap), the button gets the last
    ''' 30, and the label fills the 210 between.
    ''' </summary>
    Private mCodeProportion As Integer = 20
    Private mButtonProportion As Integer = 10

    Public Event Change(ByVal sender As Object, ByVal e As EventArgs)
    Public Event ButtonClick(ByVal sender As Object, ByVal e As EventArgs)
    Public Event DblClick(ByVal sender As Object, ByVal e As EventArgs)

    Public Sub New()
        txtLabel.ReadOnly = True
        txtLabel.TabStop = False
        Controls.Add(txtCode)
        Controls.Add(txtLabel)
        Controls.Add(cmdButton)
        ' The control takes the code box's height, so one row of text fits.
        Height = txtCode.Height
    End Sub

#Region "Source"
    Public Property DSN() As String
        Get
            Return mDSN
        End Get
        Set(ByVal value As String)
            mDSN = If(value, "")
            ' The DSN setter does not refresh the label. The new rows are read at the next
            ' ShowLabel, from a code change or from setting SQL or LabelField.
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
            ' Setting SQL or LabelField reads the rows at once if DSN, SQL, CodeField and
            ' LabelField are all given. Otherwise the label is shown from the rows already held.
            ShowLabel()
        End Set
    End Property

    Public Property CodeField() As String
        Get
            Return mCodeField
        End Get
        Set(ByVal value As String)
            mCodeField = If(value, "")
            mLoaded = False
        End Set
    End Property

    Public Property LabelField() As String
        Get
            Return mLabelField
        End Get
        Set(ByVal value As String)
            mLabelField = If(value, "")
            mLoaded = False
            ShowLabel()
        End Set
    End Property

    ''' <summary>Shows the label of the code, reading the rows of SQL first when they changed.</summary>
    Private Sub ShowLabel()
        ' The rows are read only when all four sources are non-empty. mLoaded is set before the
        ' query, so a connection or query that fails is not tried again until a source property
        ' changes; until then every code shows an empty label.
        If Not mLoaded AndAlso mDSN <> "" AndAlso mSQL <> "" AndAlso mCodeField <> "" AndAlso mLabelField <> "" Then
            mLoaded = True
            mLabels.Clear()
            ' Connect keeps the open connection when it already points at this DSN, and opens a
            ' new one otherwise.
            mDB = GXEList.GEList.Connect(mDB, mDSN)
            Dim rows As DataTable = Nothing
            If mDB IsNot Nothing Then rows = mDB.Query(mSQL, Nothing)
            If rows IsNot Nothing Then
                For Each row As DataRow In rows.Rows
                    ' Rows with a null code are skipped. The code is trimmed but the label is kept
                    ' as read, and a null label becomes empty.
                    If Not IsDBNull(row(mCodeField)) Then mLabels(Trim(CStr(row(mCodeField)))) = If(IsDBNull(row(mLabelField)), "", CStr(row(mLabelField)))
                Next
            End If
        End If
        Dim label As String = ""
        ' When the code has no row, TryGetValue leaves label as Nothing, and the box then shows no
        ' text.
        mLabels.TryGetValue(txtCode.Text.Trim(), label)
        txtLabel.Text = label
    End Sub

    ''' <summary>Closes the connection the selector holds.</summary>
    Public Sub GConnectClose()
        If mDB IsNot Nothing Then mDB.Dispose()
        mDB = Nothing
    End Sub
#End Region

    ''' <summary>The code in the code box.</summary>
    Public Property Code() As String
        Get
            Return txtCode.Text
        End Get
        Set(ByVal value As String)
            ' Setting Code goes through txtCode's TextChanged, so the label and the Change event
            ' follow as they do for typing.
            txtCode.Text = If(value, "")
        End Set
    End Property

    Private Sub txtCode_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtCode.TextChanged
        ' The label is looked up on every change of the code. The rows are read only when mLoaded
        ' is False.
        ShowLabel()
        RaiseEvent Change(Me, EventArgs.Empty)
    End Sub

    Private Sub cmdButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdButton.Click
        RaiseEvent ButtonClick(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' A double click on the code box or on the label raises DblClick. A click on the button raises
    ''' ButtonClick instead.
    ''' </summary>
    Private Sub Part_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles txtCode.DoubleClick, txtLabel.DoubleClick
        RaiseEvent DblClick(Me, EventArgs.Empty)
    End Sub

#Region "Look"
    Public Property ButtonCaption() As String
        Get
            Return cmdButton.Text
        End Get
        Set(ByVal value As String)
            cmdButton.Text = value
        End Set
    End Property

    Public Property ButtonEnabled() As Boolean
        Get
            Return cmdButton.Enabled
        End Get
        Set(ByVal value As Boolean)
            cmdButton.Enabled = value
        End Set
    End Property

    Public Property ButtonVisible() As Boolean
        Get
            Return cmdButton.Visible
        End Get
        Set(ByVal value As Boolean)
            cmdButton.Visible = value
            ' Hiding or showing the button changes the widths, so the layout is computed again.
            PerformLayout()
        End Set
    End Property

    Public Property ButtonFont() As Font
        Get
            Return cmdButton.Font
        End Get
        Set(ByVal value As Font)
            cmdButton.Font = value
        End Set
    End Property

    Public Property ButtonPicture() As Image
        Get
            Return cmdButton.Image
        End Get
        Set(ByVal value As Image)
            cmdButton.Image = value
        End Set
    End Property

    Public Property ButtonProportion() As Integer
        Get
            Return mButtonProportion
        End Get
        Set(ByVal value As Integer)
            mButtonProportion = value
            PerformLayout()
        End Set
    End Property

    Public Property CodeProportion() As Integer
        Get
            Return mCodeProportion
        End Get
        Set(ByVal value As Integer)
            mCodeProportion = value
            PerformLayout()
        End Set
    End Property

    Public Property CodeVisible() As Boolean
        Get
            Return txtCode.Visible
        End Get
        Set(ByVal value As Boolean)
            txtCode.Visible = value
            PerformLayout()
        End Set
    End Property

    ''' <summary>False: the code is typed in capitals.</summary>
    Public Property CodeUpperLower() As Boolean
        Get
            Return txtCode.CharacterCasing = CharacterCasing.Normal
        End Get
        Set(ByVal value As Boolean)
            txtCode.CharacterCasing = If(value, CharacterCasing.Normal, CharacterCasing.Upper)
        End Set
    End Property

    Public Property MaxLength() As Integer
        Get
            Return txtCode.MaxLength
        End Get
        Set(ByVal value As Integer)
            ' A length of zero or below becomes 32767.
            txtCode.MaxLength = If(value > 0, value, 32767)
        End Set
    End Property

    Public Property Mask() As String
    Public Property Tabul() As Boolean

    Protected Overrides Sub OnLayout(ByVal e As LayoutEventArgs)
        MyBase.OnLayout(e)
        Dim w As Integer = ClientSize.Width
        ' Integer division truncates the width: at 255 pixels and 20 percent the code box gets 51.
        ' A hidden part takes no width.
        Dim wCode As Integer = If(txtCode.Visible, w * mCodeProportion \ 100, 0)
        Dim wButton As Integer = If(cmdButton.Visible, w * mButtonProportion \ 100, 0)
        txtCode.SetBounds(0, 0, Math.Max(wCode - 2, 0), txtCode.Height)
        txtLabel.SetBounds(wCode, 0, Math.Max(w - wCode - wButton, 0), txtLabel.Height)
        ' The button is placed flush right. When it is hidden it is zero wide at the right edge,
        ' and the label reaches that edge.
        cmdButton.SetBounds(w - wButton, 0, wButton, txtCode.Height)
    End Sub
#End Region

    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit
    End Sub
End Class
