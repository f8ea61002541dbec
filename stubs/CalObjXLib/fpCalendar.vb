' Stand-in for the FarPoint ActiveX month calendar (CalObjXLib, wrapped for WinForms as
' AxCalObjXLib.AxfpCalendar), which can't be had here: a small working month calendar drawn on a
' WinForms control, with only the members mdiLoading calls. It shows the month of CurrentDate
' (yyyyMMdd), one cell a day with the day's number and the text and colour set for it through
' Element = DateCellLabel (or DateCell) and ElementIndex = the day. A click on a day makes it the
' current date and raises Change; a click on the arrows of the title moves a month; a double
' click raises DblClick.

Namespace CalObjXLib
    Public Enum ElementConstants
        Calendar
        MonthYearHdr
        WeekDayHdr
        DateCell
        DateCellLabel
    End Enum

    Public Enum ElementTextStyleConstants
        fpNormal
        fpBold
    End Enum

    Public Enum FormatConstants
        fpSmallDate
    End Enum

    Public Enum WeekDayHdrConstants
        fpShortName
    End Enum

    Public Enum FirstDayOfWeekConstants
        vbSunday = 1
    End Enum
End Namespace

Namespace AxCalObjXLib
    Public Class _DfpCalendarEvents_ChangeEvent
        Public oldMonth, oldYear, newDay, newMonth, newYear As Integer
    End Class

    Public Class _DfpCalendarEvents_DblClickEvent
    End Class

    Public Class AxfpCalendar
        Inherits Control
        Implements ISupportInitialize

        Private mDate As Date = Date.Today
        Private mDateMin As Date = Date.MinValue
        Private mDateMax As Date = Date.MaxValue
        Private ReadOnly mDayText As New Dictionary(Of Integer, String)
        Private ReadOnly mDayColor As New Dictionary(Of Integer, Color)
        Private ReadOnly mDayBold As New Dictionary(Of Integer, Boolean)
        Private ReadOnly mElementFore As New Dictionary(Of CalObjXLib.ElementConstants, Color)
        Private ReadOnly mElementBack As New Dictionary(Of CalObjXLib.ElementConstants, Color)
        Private ReadOnly mLongMonthName(12) As String
        Private ReadOnly mShortMonthName(12) As String
        Private ReadOnly mLongDayName(7) As String

        Public Event Change(ByVal sender As Object, ByVal e As _DfpCalendarEvents_ChangeEvent)
        Public Shadows Event DblClick(ByVal sender As Object, ByVal e As _DfpCalendarEvents_DblClickEvent)

        Public Sub New()
            DoubleBuffered = True
            ResizeRedraw = True
            BackColor = Color.White
        End Sub

        ''' <summary>The saved state of the ActiveX control (kept, not read).</summary>
        Public Property OcxState() As AxHost.State

        ''' <summary>The current date as yyyyMMdd; setting it shows its month and raises Change.</summary>
        Public Property CurrentDate() As String
            Get
                Return mDate.ToString("yyyyMMdd")
            End Get
            Set(ByVal value As String)
                SetDate(ParseDate(value))
            End Set
        End Property

        Public Property DateMin() As String
            Get
                Return mDateMin.ToString("yyyyMMdd")
            End Get
            Set(ByVal value As String)
                mDateMin = ParseDate(value)
            End Set
        End Property

        Public Property DateMax() As String
            Get
                Return mDateMax.ToString("yyyyMMdd")
            End Get
            Set(ByVal value As String)
                mDateMax = ParseDate(value)
            End Set
        End Property

        Public ReadOnly Property Month() As Integer
            Get
                Return mDate.Month
            End Get
        End Property

        Public ReadOnly Property Year() As Integer
            Get
                Return mDate.Year
            End Get
        End Property

        Private Shared Function ParseDate(ByVal value As String) As Date
            Return Date.ParseExact(Strings.Left(value.Trim(), 8), "yyyyMMdd", Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>Makes D the current date; a new month starts with no day texts. Raises Change when the date changes.</summary>
        Private Sub SetDate(ByVal D As Date)
            If D < mDateMin Then D = mDateMin
            If D > mDateMax Then D = mDateMax
            If D = mDate Then Exit Sub
            Dim e As New _DfpCalendarEvents_ChangeEvent With {.oldMonth = mDate.Month, .oldYear = mDate.Year,
                .newDay = D.Day, .newMonth = D.Month, .newYear = D.Year}
            If D.Month <> mDate.Month OrElse D.Year <> mDate.Year Then
                mDayText.Clear()
                mDayColor.Clear()
                mDayBold.Clear()
            End If
            mDate = D
            Invalidate()
            RaiseEvent Change(Me, e)
        End Sub

#Region "Elements"
        ''' <summary>The part of the calendar the Element* properties address.</summary>
        Public Property Element() As CalObjXLib.ElementConstants

        ''' <summary>The day of the month a DateCell or DateCellLabel element is.</summary>
        Public Property ElementIndex() As Integer

        Private ReadOnly Property IsDay() As Boolean
            Get
                Return Element = CalObjXLib.ElementConstants.DateCell OrElse Element = CalObjXLib.ElementConstants.DateCellLabel
            End Get
        End Property

        Public Property ElementText() As String
            Get
                If Not IsDay OrElse Not mDayText.ContainsKey(ElementIndex) Then Return ""
                Return mDayText(ElementIndex)
            End Get
            Set(ByVal value As String)
                If IsDay Then mDayText(ElementIndex) = value
                Invalidate()
            End Set
        End Property

        Public Property ElementForeColor() As Color
            Get
                If IsDay Then Return If(mDayColor.ContainsKey(ElementIndex), mDayColor(ElementIndex), ElementColor(mElementFore, CalObjXLib.ElementConstants.Calendar, ForeColor))
                Return ElementColor(mElementFore, Element, ForeColor)
            End Get
            Set(ByVal value As Color)
                If IsDay Then mDayColor(ElementIndex) = value Else mElementFore(Element) = value
                Invalidate()
            End Set
        End Property

        Public Property ElementBackColor() As Color
            Get
                Return ElementColor(mElementBack, Element, BackColor)
            End Get
            Set(ByVal value As Color)
                mElementBack(Element) = value
                Invalidate()
            End Set
        End Property

        Public Property ElementTextStyle() As CalObjXLib.ElementTextStyleConstants
            Get
                Return If(IsDay AndAlso mDayBold.ContainsKey(ElementIndex) AndAlso mDayBold(ElementIndex), CalObjXLib.ElementTextStyleConstants.fpBold, CalObjXLib.ElementTextStyleConstants.fpNormal)
            End Get
            Set(ByVal value As CalObjXLib.ElementTextStyleConstants)
                If IsDay Then mDayBold(ElementIndex) = (value = CalObjXLib.ElementTextStyleConstants.fpBold)
                Invalidate()
            End Set
        End Property

        ''' <summary>Day texts wrap in their cell (always so here).</summary>
        Public Property ElementTextWrap() As Boolean = True

        Private Shared Function ElementColor(ByVal Colors As Dictionary(Of CalObjXLib.ElementConstants, Color), ByVal E As CalObjXLib.ElementConstants, ByVal Default_ As Color) As Color
            If Colors.ContainsKey(E) Then Return Colors(E)
            Return Default_
        End Function

        Public Property DisplayFormat() As CalObjXLib.FormatConstants
        Public Property WeekDayHeader() As CalObjXLib.WeekDayHdrConstants
        Public Property FirstDayOfWeek() As CalObjXLib.FirstDayOfWeekConstants = CalObjXLib.FirstDayOfWeekConstants.vbSunday

        Public Property LongMonthName(ByVal Month As Integer) As String
            Get
                Return If(mLongMonthName(Month), Globalization.DateTimeFormatInfo.CurrentInfo.GetMonthName(Month))
            End Get
            Set(ByVal value As String)
                mLongMonthName(Month) = value
                Invalidate()
            End Set
        End Property

        Public Property ShortMonthName(ByVal Month As Integer) As String
            Get
                Return If(mShortMonthName(Month), Globalization.DateTimeFormatInfo.CurrentInfo.GetAbbreviatedMonthName(Month))
            End Get
            Set(ByVal value As String)
                mShortMonthName(Month) = value
            End Set
        End Property

        ''' <summary>The name of a day of the week, 1 = Sunday as VB's FirstDayOfWeek counts.</summary>
        Public Property LongDayName(ByVal Day As Integer) As String
            Get
                Return If(mLongDayName(Day), Globalization.DateTimeFormatInfo.CurrentInfo.GetDayName(CType(Day - 1, DayOfWeek)))
            End Get
            Set(ByVal value As String)
                mLongDayName(Day) = value
                Invalidate()
            End Set
        End Property
#End Region

#Region "Drawing and mouse"
        Private Const TitleHeight As Integer = 24
        Private Const HeaderHeight As Integer = 20

        Private Function FirstCellDate() As Date
            Dim first As New Date(mDate.Year, mDate.Month, 1)
            Dim shift As Integer = (CInt(first.DayOfWeek) - (CInt(FirstDayOfWeek) - 1) + 7) Mod 7
            Return first.AddDays(-shift)
        End Function

        Private Function CellBounds(ByVal Index As Integer) As Rectangle
            Dim w As Integer = Math.Max(ClientSize.Width \ 7, 1)
            Dim h As Integer = Math.Max((ClientSize.Height - TitleHeight - HeaderHeight) \ 6, 1)
            Return New Rectangle((Index Mod 7) * w, TitleHeight + HeaderHeight + (Index \ 7) * h, w, h)
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g As Graphics = e.Graphics
            Dim title As String = LongMonthName(mDate.Month) & " " & mDate.Year
            Using back As New SolidBrush(ElementColor(mElementBack, CalObjXLib.ElementConstants.MonthYearHdr, BackColor)),
                  fore As New SolidBrush(ElementColor(mElementFore, CalObjXLib.ElementConstants.MonthYearHdr, ForeColor))
                g.FillRectangle(back, 0, 0, ClientSize.Width, TitleHeight)
                g.DrawString("<   " & title & "   >", Font, fore, New RectangleF(0, 0, ClientSize.Width, TitleHeight), New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center})
            End Using
            For i As Integer = 0 To 6
                Dim r As Rectangle = CellBounds(i)
                Dim dayName As String = LongDayName((CInt(FirstDayOfWeek) - 1 + i) Mod 7 + 1)
                Using fore As New SolidBrush(ElementColor(mElementFore, CalObjXLib.ElementConstants.WeekDayHdr, ForeColor))
                    g.DrawString(Strings.Left(dayName, 3), Font, fore, New RectangleF(r.X, TitleHeight, r.Width, HeaderHeight), New StringFormat With {.Alignment = StringAlignment.Center})
                End Using
            Next
            Dim d As Date = FirstCellDate()
            For i As Integer = 0 To 41
                Dim r As Rectangle = CellBounds(i)
                If d.Month = mDate.Month Then
                    If d = mDate Then g.FillRectangle(SystemBrushes.Highlight, r)
                    g.DrawRectangle(Pens.LightGray, r)
                    Dim color As Color = If(mDayColor.ContainsKey(d.Day), mDayColor(d.Day), ForeColor)
                    Dim bold As Boolean = mDayBold.ContainsKey(d.Day) AndAlso mDayBold(d.Day)
                    Dim text As String = d.Day & If(mDayText.ContainsKey(d.Day), mDayText(d.Day), "")
                    Using f As New Font(Font, If(bold, FontStyle.Bold, FontStyle.Regular)), b As New SolidBrush(If(d = mDate, SystemColors.HighlightText, color))
                        g.DrawString(text, f, b, New RectangleF(r.X + 2, r.Y + 2, r.Width - 4, r.Height - 4))
                    End Using
                End If
                d = d.AddDays(1)
            Next
        End Sub

        ''' <summary>The day under a point of the control; Nothing outside the days of the month.</summary>
        Private Function DayAt(ByVal P As Point) As Date?
            Dim d As Date = FirstCellDate()
            For i As Integer = 0 To 41
                If CellBounds(i).Contains(P) AndAlso d.AddDays(i).Month = mDate.Month Then Return d.AddDays(i)
            Next
            Return Nothing
        End Function

        Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
            MyBase.OnMouseClick(e)
            If e.Y < TitleHeight Then
                If e.X < ClientSize.Width \ 3 Then SetDate(mDate.AddMonths(-1))
                If e.X > ClientSize.Width * 2 \ 3 Then SetDate(mDate.AddMonths(1))
            ElseIf DayAt(e.Location).HasValue AndAlso DayAt(e.Location).Value <> mDate Then
                SetDate(DayAt(e.Location).Value)
            End If
        End Sub

        Protected Overrides Sub OnMouseDoubleClick(ByVal e As MouseEventArgs)
            MyBase.OnMouseDoubleClick(e)
            If DayAt(e.Location).HasValue Then RaiseEvent DblClick(Me, New _DfpCalendarEvents_DblClickEvent)
        End Sub
#End Region

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        ''' <summary>
        ''' Both of these methods are empty in this stub. In a WinForms AxHost wrapper, EndInit goes
        ''' on to create the underlying ActiveX control once the wrapper has a parent.
        ''' </summary>
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace
