''' <summary>
''' A numeric edit box: only digits, the decimal separator and, where Negative is set, a minus
''' sign can be typed. On leaving, an empty box becomes 0 unless GAllowEmpty is set, and a
''' number is shown in ViewFormat (a Format string) when one is given. Change is raised at each
''' change of the text.
''' </summary>
Public Class GNumeric
    Inherits TextBox
    Implements ISupportInitialize

    Public Class ChangeEventArgs
        Inherits EventArgs
    End Class

    Public Event Change(ByVal sender As Object, ByVal e As ChangeEventArgs)

    Public Sub New()
        TextAlign = HorizontalAlignment.Right
    End Sub

    ''' <summary>True: a negative number can be typed.</summary>
    Public Property Negative() As Boolean

    ''' <summary>The format the number is shown in once typed (Format's), empty: as typed.</summary>
    Public Property ViewFormat() As String = ""

    ''' <summary>True: the box may be left empty.</summary>
    Public Property GAllowEmpty() As Boolean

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

    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        Dim sep As String = Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator
        If e.KeyChar = "."c OrElse e.KeyChar = ","c Then e.KeyChar = sep.Chars(0)
        If Not (Char.IsControl(e.KeyChar) OrElse Char.IsDigit(e.KeyChar) _
                OrElse (e.KeyChar = sep.Chars(0) AndAlso Not Text.Contains(sep)) _
                OrElse (e.KeyChar = "-"c AndAlso Negative AndAlso SelectionStart = 0 AndAlso Not Text.Contains("-"))) Then
            e.Handled = True
        End If
        MyBase.OnKeyPress(e)
    End Sub

    Protected Overrides Sub OnLeave(ByVal e As EventArgs)
        If Text.Trim() = "" Then
            If Not GAllowEmpty Then Text = "0"
        ElseIf ViewFormat <> "" AndAlso IsNumeric(Text) Then
            Text = Format(CDbl(Text), ViewFormat)
        End If
        MyBase.OnLeave(e)
    End Sub

    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        MyBase.OnTextChanged(e)
        RaiseEvent Change(Me, New ChangeEventArgs)
    End Sub

    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit
    End Sub
End Class
