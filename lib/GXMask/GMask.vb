''' <summary>
''' A masked edit box. Mask is written as the masks of the forms are ("##/##/####" for a date,
''' "AAAAA" for a code, nothing for free text); Text holds the prompts only when PromptInclude
''' is set. What is typed takes the place of the character at the caret, so a filled date can be
''' typed over. UpperLower = False turns what is typed to capitals. Change is raised at each change
''' of the text, but for those between BeginInit and EndInit (the designer's settings).
''' </summary>
Public Class GMask
    Inherits MaskedTextBox
    Implements ISupportInitialize

    Private mMask As String = ""
    Private mPasswordChar As String = ""
    Private mInitializing As Boolean

    Public Event Change(ByVal sender As Object, ByVal e As EventArgs)

    Public Sub New()
        PromptInclude = True
        InsertKeyMode = InsertKeyMode.Overwrite
    End Sub

    ''' <summary>The mask: # a digit, A a letter or digit, 9 an optional digit, other characters as they stand.</summary>
    Public Shadows Property Mask() As String
        Get
            Return mMask
        End Get
        Set(ByVal value As String)
            mMask = If(value, "")
            MyBase.Mask = mMask.Replace("#"c, "0"c)
        End Set
    End Property

    ''' <summary>True: Text holds the prompt characters of the places not filled.</summary>
    Public Property PromptInclude() As Boolean
        Get
            Return TextMaskFormat = MaskFormat.IncludePromptAndLiterals
        End Get
        Set(ByVal value As Boolean)
            TextMaskFormat = If(value, MaskFormat.IncludePromptAndLiterals, MaskFormat.IncludeLiterals)
        End Set
    End Property

    Public Shadows Property PasswordChar() As String
        Get
            Return mPasswordChar
        End Get
        Set(ByVal value As String)
            mPasswordChar = If(value, "")
            MyBase.PasswordChar = If(mPasswordChar = "", Chr(0), mPasswordChar.Chars(0))
        End Set
    End Property

    ''' <summary>False: what is typed is turned to capitals.</summary>
    Public Property UpperLower() As Boolean = True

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

    Public Property FontBold() As Boolean
        Get
            Return Font.Bold
        End Get
        Set(ByVal value As Boolean)
            Font = New Font(Font, If(value, Font.Style Or FontStyle.Bold, Font.Style And Not FontStyle.Bold))
        End Set
    End Property

    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        If Not UpperLower Then e.KeyChar = Char.ToUpper(e.KeyChar)
        MyBase.OnKeyPress(e)
    End Sub

    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        MyBase.OnTextChanged(e)
        If Not mInitializing Then RaiseEvent Change(Me, e)
    End Sub

    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        mInitializing = True
    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit
        mInitializing = False
    End Sub
End Class
