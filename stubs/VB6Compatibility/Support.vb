' Stand-in for Microsoft.VisualBasic.Compatibility.VB6 (the VB6 compatibility library of the .NET
' Framework, which Mono lacks): the members the parts call, written from their callers.

''' <summary>An item of a list or combo box that carries a number beside its text (VB6's ItemData).</summary>
Public Class ListBoxItem
    Public ItemString As String
    Public ItemData As Integer

    Public Sub New(ByVal ItemString As String, ByVal ItemData As Integer)
        Me.ItemString = ItemString
        Me.ItemData = ItemData
    End Sub

    Public Overrides Function ToString() As String
        Return ItemString
    End Function
End Class

Public Module Support
    ''' <summary>The number carried by the item at Index (0 for an item that carries none).</summary>
    Public Function GetItemData(ByVal List As ListControl, ByVal Index As Integer) As Integer
        Dim item As ListBoxItem = TryCast(ItemAt(List, Index), ListBoxItem)
        If item Is Nothing Then Return 0
        Return item.ItemData
    End Function

    ''' <summary>The text of the item at Index.</summary>
    Public Function GetItemString(ByVal List As ListControl, ByVal Index As Integer) As String
        Return List.GetItemText(ItemAt(List, Index))
    End Function

    Private Function ItemAt(ByVal List As ListControl, ByVal Index As Integer) As Object
        If TypeOf List Is ListBox Then Return CType(List, ListBox).Items(Index)
        Return CType(List, ComboBox).Items(Index)
    End Function

    ''' <summary>
    ''' Formats as VB6's Format did: a date (or a text that reads as one) with a date format of
    ''' VB6 (d, m, y, h, n, s, w, q, AM/PM; m after h is the minute; y alone is the day of the
    ''' year), a number with a number format or a named format, a text with @ &amp; &lt; &gt;.
    ''' </summary>
    Public Function Format(ByVal Expression As Object, Optional ByVal Style As String = "") As String
        If Expression Is Nothing OrElse IsDBNull(Expression) Then Return ""
        If Style = "" Then Return CStr(Expression)
        Dim isNamed As Boolean = Array.IndexOf(NamedFormats, Style.ToLower()) >= 0
        If (TypeOf Expression Is Date OrElse (TypeOf Expression Is String AndAlso IsDate(Expression) AndAlso Not IsNumeric(Expression))) _
                AndAlso (isNamed OrElse Style.IndexOfAny("dmyhnswq".ToCharArray()) >= 0) Then
            If isNamed Then Return Strings.Format(CDate(Expression), Style)
            Return FormatDate(CDate(Expression), Style)
        End If
        If IsNumeric(Expression) AndAlso Style.IndexOfAny("@&<>".ToCharArray()) < 0 Then
            Return Strings.Format(CDbl(Expression), Style)
        End If
        Return FormatText(CStr(Expression), Style)
    End Function

    Private ReadOnly NamedFormats As String() = {"general date", "long date", "medium date", "short date", "long time", "medium time", "short time",
        "general number", "currency", "fixed", "standard", "percent", "scientific", "yes/no", "true/false", "on/off"}

    Private Function FormatDate(ByVal D As Date, ByVal Style As String) As String
        Dim sb As New System.Text.StringBuilder
        Dim ampm As Boolean = Style.ToUpper().Contains("AM/PM") OrElse Style.ToUpper().Contains("A/P")
        Dim lastToken As Char = " "c
        Dim i As Integer = 0
        Do While i < Style.Length
            Dim c As Char = Style(i)
            Dim n As Integer = 1
            Do While i + n < Style.Length AndAlso Char.ToLower(Style(i + n)) = Char.ToLower(c)
                n += 1
            Loop
            Select Case Char.ToLower(c)
                Case "d"c
                    sb.Append(Choose(Math.Min(n, 6), D.Day.ToString(), D.ToString("dd"), D.ToString("ddd"), D.ToString("dddd"), D.ToShortDateString(), D.ToLongDateString()))
                Case "m"c
                    If lastToken = "h"c OrElse NextToken(Style, i + n) = "s"c Then
                        sb.Append(If(n = 1, D.Minute.ToString(), D.ToString("mm")))
                    Else
                        sb.Append(Choose(Math.Min(n, 4), D.Month.ToString(), D.ToString("MM"), D.ToString("MMM"), D.ToString("MMMM")))
                    End If
                Case "y"c
                    sb.Append(If(n = 1, D.DayOfYear.ToString(), If(n = 2, D.ToString("yy"), D.ToString("yyyy"))))
                Case "h"c
                    Dim h As Integer = If(ampm, (D.Hour + 11) Mod 12 + 1, D.Hour)
                    sb.Append(If(n = 1, h.ToString(), h.ToString("00")))
                Case "n"c
                    sb.Append(If(n = 1, D.Minute.ToString(), D.ToString("mm")))
                Case "s"c
                    sb.Append(If(n = 1, D.Second.ToString(), D.ToString("ss")))
                Case "w"c
                    sb.Append(If(n = 1, CStr(D.DayOfWeek + 1), CStr(DatePart(DateInterval.WeekOfYear, D))))
                Case "q"c
                    sb.Append((D.Month + 2) \ 3)
                Case "a"c
                    n = If(Style.Substring(i).ToUpper().StartsWith("AM/PM"), 5, If(Style.Substring(i).ToUpper().StartsWith("A/P"), 3, 1))
                    If n = 1 Then
                        sb.Append(c)
                    Else
                        sb.Append(If(D.Hour < 12, Style.Substring(i, n).Split("/"c)(0), Style.Substring(i, n).Split("/"c)(1)))
                    End If
                Case "\"c
                    If i + 1 < Style.Length Then sb.Append(Style(i + 1))
                    n = 2
                Case """"c
                    Dim close As Integer = Style.IndexOf(""""c, i + 1)
                    If close < 0 Then close = Style.Length
                    sb.Append(Style.Substring(i + 1, close - i - 1))
                    n = close - i + 1
                Case Else
                    sb.Append(Style, i, n)
            End Select
            If "dmyhnswq".IndexOf(Char.ToLower(c)) >= 0 Then lastToken = Char.ToLower(c)
            i += n
        Loop
        Return sb.ToString()
    End Function

    ''' <summary>The next date letter of Style from Start, passing over separators.</summary>
    Private Function NextToken(ByVal Style As String, ByVal Start As Integer) As Char
        For i As Integer = Start To Style.Length - 1
            If "dmyhnswq".IndexOf(Char.ToLower(Style(i))) >= 0 Then Return Char.ToLower(Style(i))
        Next
        Return " "c
    End Function

    ''' <summary>VB6's text formats: @ a character or a space, &amp; a character or nothing, filled from the right (from the left after !); &lt; lower case, &gt; upper case.</summary>
    Private Function FormatText(ByVal Text As String, ByVal Style As String) As String
        If Style.Contains("<") Then Text = Text.ToLower()
        If Style.Contains(">") Then Text = Text.ToUpper()
        Dim places As Integer = Style.Count(Function(ch) ch = "@"c OrElse ch = "&"c)
        If places = 0 Then Return Text
        Dim fromLeft As Boolean = Style.Contains("!")
        ' Each place takes one character of the text; the places left over are padding.
        Dim pad As Integer = Math.Max(places - Text.Length, 0)
        Dim first As Integer = If(fromLeft, 0, -pad)
        Dim sb As New System.Text.StringBuilder
        If Not fromLeft AndAlso Text.Length > places Then sb.Append(Text, 0, Text.Length - places) : first = Text.Length - places
        Dim k As Integer = first
        For Each ch As Char In Style
            If ch = "@"c OrElse ch = "&"c Then
                If k >= 0 AndAlso k < Text.Length Then
                    sb.Append(Text(k))
                ElseIf ch = "@"c Then
                    sb.Append(" "c)
                End If
                k += 1
            ElseIf ch <> "<"c AndAlso ch <> ">"c AndAlso ch <> "!"c Then
                sb.Append(ch)
            End If
        Next
        If fromLeft AndAlso Text.Length > places Then sb.Append(Text.Substring(places))
        Return sb.ToString()
    End Function
End Module
