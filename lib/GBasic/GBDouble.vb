''' <summary>
''' A number with its SQL forms. A value that was set to null is written as NULL.
''' </summary>
Public Class GBDouble
    Private mValue As Double
    Private mIsNull As Boolean

    Public Sub New()
    End Sub

    Public Sub New(ByVal value As Double)
        Me.Value = value
    End Sub

    Public Property Value() As Double
        Get
            Return mValue
        End Get
        Set(ByVal v As Double)
            mValue = v
            mIsNull = False
        End Set
    End Property

    Public ReadOnly Property DoubleIsNull() As Boolean
        Get
            Return mIsNull
        End Get
    End Property

    Public Sub SetNull()
        mValue = 0
        mIsNull = True
    End Sub

    Public Function VBtoSQL(Optional ByVal BaseType As GDeclaration.EDBDriverType = GDeclaration.EDBDriverType.EDBPostgreSQL) As String
        If mIsNull Then Return "NULL"
        Return mValue.ToString("R", CultureInfo.InvariantCulture)
    End Function

    Public Sub SQLToVB(ByVal v As Object)
        v = FromSQL(v)
        If v Is Nothing Then SetNull() Else Value = Convert.ToDouble(v, CultureInfo.InvariantCulture)
    End Sub

    ''' <summary>
    ''' Reads a number written with either a point or a comma as decimal separator. False, and
    ''' 0, when the text is not a number.
    ''' </summary>
    Public Shared Function StringToDouble(ByVal s As String, ByRef d As Double) As Boolean
        d = 0
        If String.IsNullOrEmpty(s) Then Return False
        Return Double.TryParse(s.Trim().Replace(","c, "."c), NumberStyles.Float, CultureInfo.InvariantCulture, d)
    End Function

    Public Overrides Function ToString() As String
        Return mValue.ToString()
    End Function
End Class
