''' <summary>
''' A date and time with its display and SQL forms. A new GBDate holds the current time; a null
''' date (SetDateNull, or NULL read from the database) holds Date.MinValue and is written to
''' SQL as NULL.
''' </summary>
Public Class GBDate
    Private Const DateFormat As String = "dd/MM/yyyy"
    Private Const TimeFormat As String = "HH:mm:ss"
    Private Const DateFormatDB As String = "yyyy-MM-dd"

    Public Property Value() As Date = Now

    Public Sub New()
    End Sub

    Public Sub New(ByVal value As Date)
        Me.Value = value
    End Sub

    Public Sub New(ByVal value As GBDate)
        Me.Value = value.Value
    End Sub

    Public Shared Widening Operator CType(ByVal d As GBDate) As Date
        Return d.Value
    End Operator

    ''' <summary>
    ''' The pattern of a date as the programs show and type it.
    ''' </summary>
    Public Shared Function StringFormatOfDate() As String
        Return DateFormat
    End Function

    Public ReadOnly Property DateIsNull() As Boolean
        Get
            Return Value = Date.MinValue
        End Get
    End Property

    Public Sub SetDateNull()
        Value = Date.MinValue
    End Sub

    Public Function DateFormatString() As String
        Return Value.ToString(DateFormat, CultureInfo.InvariantCulture)
    End Function

    Public Function DateTimeFormatString() As String
        Return Value.ToString(DateFormat & " " & TimeFormat, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>yyyy-MM-dd: sorts as text, and is the key of a day.</summary>
    Public ReadOnly Property DateFormatStringDB() As String
        Get
            Return Value.ToString(DateFormatDB, CultureInfo.InvariantCulture)
        End Get
    End Property

    ''' <summary>yyyyMMdd, as used in folder names.</summary>
    Public ReadOnly Property DateFormatStringRevDB() As String
        Get
            Return Value.ToString("yyyyMMdd", CultureInfo.InvariantCulture)
        End Get
    End Property

    Public ReadOnly Property DateTimeFormatStringDB() As String
        Get
            Return Value.ToString(DateFormatDB & " " & TimeFormat, CultureInfo.InvariantCulture)
        End Get
    End Property

    ''' <summary>The day as an SQL literal ('yyyy-MM-dd'), NULL for a null date.</summary>
    Public Function DateVBtoSQL(Optional ByVal BaseType As GDeclaration.EDBDriverType = GDeclaration.EDBDriverType.EDBPostgreSQL) As String
        If DateIsNull Then Return "NULL"
        Return "'" & DateFormatStringDB & "'"
    End Function

    ''' <summary>The date and time as an SQL literal ('yyyy-MM-dd HH:mm:ss'), NULL for a null date.</summary>
    Public Function DateTimeVBtoSQL(Optional ByVal BaseType As GDeclaration.EDBDriverType = GDeclaration.EDBDriverType.EDBPostgreSQL) As String
        If DateIsNull Then Return "NULL"
        Return "'" & DateTimeFormatStringDB & "'"
    End Function

    Public Sub SQLToVB(ByVal v As Object)
        v = FromSQL(v)
        If v Is Nothing Then SetDateNull() Else Value = CDate(v)
    End Sub

    Public Function IsEgalTo(ByVal d As GBDate) As Boolean
        Return Value = d.Value
    End Function

    Public Function IsInfTo(ByVal d As GBDate) As Boolean
        Return Value < d.Value
    End Function

    Public Function IsInfOrEgalTo(ByVal d As GBDate) As Boolean
        Return Value <= d.Value
    End Function

    Public Function IsSupTo(ByVal d As GBDate) As Boolean
        Return Value > d.Value
    End Function

    Public Function IsSupOrEgalTo(ByVal d As GBDate) As Boolean
        Return Value >= d.Value
    End Function

    ''' <summary>True when the day (time left aside) is after the day of d.</summary>
    Public Function IsDaySupTo(ByVal d As GBDate) As Boolean
        Return Value.Date > d.Value.Date
    End Function

    ''' <summary>The day at 00:00:00.</summary>
    Public ReadOnly Property StartOfDay() As GBDate
        Get
            Return New GBDate(Value.Date)
        End Get
    End Property

    ''' <summary>The day at 23:59:59.</summary>
    Public ReadOnly Property EndOfDay() As GBDate
        Get
            Return New GBDate(Value.Date.AddDays(1).AddSeconds(-1))
        End Get
    End Property

    ''' <summary>The first day of the month, at 00:00:00.</summary>
    Public ReadOnly Property StartOfMonth() As GBDate
        Get
            Return New GBDate(New Date(Value.Year, Value.Month, 1))
        End Get
    End Property

    ''' <summary>The last day of the month, at 00:00:00.</summary>
    Public Function EndOfMonth() As GBDate
        Return New GBDate(New Date(Value.Year, Value.Month, 1).AddMonths(1).AddDays(-1))
    End Function

    Public Overrides Function ToString() As String
        Return DateTimeFormatString()
    End Function
End Class
