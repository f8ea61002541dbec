''' <summary>
''' Settings of an INI file: [Section] then Key=Value lines, section and key names in any
''' letter case. A read gives the default, and returns False, when the key is missing; a write
''' adds the section and the key when needed and keeps the other lines as they are.
''' </summary>
Public Class GConfig
    Private mFileName As String = String.Empty

    ''' <summary>Kept for the callers that set it; every read and write opens the file anew.</summary>
    Public Property bUseOpenFile() As Boolean

    ''' <summary>
    ''' Names the file; it need not exist yet. False when the name is empty.
    ''' </summary>
    Public Function Init(ByVal FileName As String) As Boolean
        mFileName = GBasicCS.GG7.LocalPath(FileName)
        Return Not String.IsNullOrEmpty(mFileName)
    End Function

    Private Function ReadLines() As List(Of String)
        If String.IsNullOrEmpty(mFileName) OrElse Not File.Exists(mFileName) Then Return New List(Of String)
        Return New List(Of String)(File.ReadAllLines(mFileName))
    End Function

    Private Shared Function SectionOf(ByVal line As String) As String
        Dim t As String = line.Trim()
        If t.StartsWith("[") AndAlso t.EndsWith("]") Then Return t.Substring(1, t.Length - 2).Trim()
        Return Nothing
    End Function

    ''' <summary>
    ''' Index of the Key=Value line in Section (-1 when missing), and of the section's header
    ''' (-1 when missing) and its last line.
    ''' </summary>
    Private Shared Function Find(ByVal lines As List(Of String), ByVal Section As String, ByVal Key As String, ByRef header As Integer, ByRef last As Integer) As Integer
        header = -1
        last = -1
        Dim inSection As Boolean = False
        For i As Integer = 0 To lines.Count - 1
            Dim s As String = SectionOf(lines(i))
            If s IsNot Nothing Then
                If inSection Then Exit For
                inSection = String.Compare(s, Section, True) = 0
                If inSection Then header = i : last = i
                Continue For
            End If
            If Not inSection Then Continue For
            If lines(i).Trim().Length > 0 Then last = i
            Dim eq As Integer = lines(i).IndexOf("="c)
            If eq > 0 AndAlso Not lines(i).TrimStart().StartsWith(";") AndAlso String.Compare(lines(i).Substring(0, eq).Trim(), Key, True) = 0 Then Return i
        Next
        Return -1
    End Function

    ''' <summary>
    ''' The text of Key in Section, or Nothing when missing.
    ''' </summary>
    Private Function Read(ByVal Section As String, ByVal Key As String) As String
        Dim lines As List(Of String) = ReadLines()
        Dim i As Integer = Find(lines, Section, Key, 0, 0)
        If i < 0 Then Return Nothing
        Dim v As String = lines(i).Substring(lines(i).IndexOf("="c) + 1).Trim()
        If v.Length >= 2 AndAlso v.StartsWith("""") AndAlso v.EndsWith("""") Then v = v.Substring(1, v.Length - 2)
        Return v
    End Function

    Private Function Write(ByVal Section As String, ByVal Key As String, ByVal Value As String) As Boolean
        Try
            Dim lines As List(Of String) = ReadLines()
            Dim header, last As Integer
            Dim i As Integer = Find(lines, Section, Key, header, last)
            If i >= 0 Then
                lines(i) = Key & "=" & Value
            ElseIf header >= 0 Then
                lines.Insert(last + 1, Key & "=" & Value)
            Else
                lines.Add("[" & Section & "]")
                lines.Add(Key & "=" & Value)
            End If
            Dim dir As String = Path.GetDirectoryName(mFileName)
            If Not String.IsNullOrEmpty(dir) Then Directory.CreateDirectory(dir)
            File.WriteAllLines(mFileName, lines.ToArray())
            Return True
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is ArgumentException
            GBGlobal.GB.Error.InitWithString(ex.Message, GDeclaration.EErrorLevel.ELError, "GConfig", "Write", Section & "\" & Key, mFileName, 0, String.Empty)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Value gets the text of Key, or Default when the key is missing (then False is returned
    ''' and, when ErrorIfMissing, GB.Error tells which key).
    ''' </summary>
    Public Function ReadString(ByVal Section As String, ByVal Key As String, ByVal [Default] As String, ByRef Value As String, Optional ByVal ErrorIfMissing As Boolean = False) As Boolean
        Dim v As String = Read(Section, Key)
        If v Is Nothing Then
            Value = [Default]
            If ErrorIfMissing Then GBGlobal.GB.Error.InitWithString("Missing key", GDeclaration.EErrorLevel.ELError, "GConfig", "ReadString", Section & "\" & Key, mFileName, 0, String.Empty)
            Return False
        End If
        Value = v
        Return True
    End Function

    ''' <summary>
    ''' Value gets the number of Key, or Default when the key is missing or is not a number.
    ''' </summary>
    Public Function ReadInteger(ByVal Section As String, ByVal Key As String, ByVal [Default] As Short, ByRef Value As Short) As Boolean
        Dim v As Integer
        Dim ok As Boolean = ReadLong(Section, Key, [Default], v)
        Value = CShort(v)
        Return ok
    End Function

    Public Function ReadLong(ByVal Section As String, ByVal Key As String, ByVal [Default] As Integer, ByRef Value As Integer) As Boolean
        Dim v As String = Read(Section, Key)
        Dim n As Integer
        If v IsNot Nothing AndAlso Integer.TryParse(v, NumberStyles.Integer, CultureInfo.InvariantCulture, n) Then
            Value = n
            Return True
        End If
        Value = [Default]
        Return False
    End Function

    ''' <summary>
    ''' 1 or True is True, 0 or False is False; otherwise Default.
    ''' </summary>
    Public Function ReadBoolean(ByVal Section As String, ByVal Key As String, ByVal [Default] As Boolean, ByRef Value As Boolean) As Boolean
        Dim v As String = Read(Section, Key)
        Dim n As Integer
        Dim b As Boolean
        If v IsNot Nothing AndAlso Integer.TryParse(v, n) Then
            Value = n <> 0
            Return True
        ElseIf v IsNot Nothing AndAlso Boolean.TryParse(v, b) Then
            Value = b
            Return True
        End If
        Value = [Default]
        Return False
    End Function

    ''' <summary>
    ''' Dates are written dd/MM/yyyy, with HH:mm:ss when the time is not midnight; yyyy-MM-dd is
    ''' read too.
    ''' </summary>
    Public Function ReadDate(ByVal Section As String, ByVal Key As String, ByVal [Default] As Date, ByRef Value As Date) As Boolean
        Dim v As String = Read(Section, Key)
        Dim d As Date
        If v IsNot Nothing AndAlso Date.TryParseExact(v, New String() {"dd/MM/yyyy HH:mm:ss", "dd/MM/yyyy", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd"}, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then
            Value = d
            Return True
        End If
        Value = [Default]
        Return False
    End Function

    ''' <summary>
    ''' As ReadDate; a missing key leaves Value as it was.
    ''' </summary>
    Public Function ReadDate(ByVal Section As String, ByVal Key As String, ByRef Value As Date) As Boolean
        Return ReadDate(Section, Key, Value, Value)
    End Function

    Public Function WriteString(ByVal Section As String, ByVal Key As String, ByVal Value As String) As Boolean
        Return Write(Section, Key, If(Value, String.Empty))
    End Function

    Public Function WriteInteger(ByVal Section As String, ByVal Key As String, ByVal Value As Short) As Boolean
        Return Write(Section, Key, Value.ToString(CultureInfo.InvariantCulture))
    End Function

    Public Function WriteLong(ByVal Section As String, ByVal Key As String, ByVal Value As Integer) As Boolean
        Return Write(Section, Key, Value.ToString(CultureInfo.InvariantCulture))
    End Function

    Public Function WriteBoolean(ByVal Section As String, ByVal Key As String, ByVal Value As Boolean) As Boolean
        Return Write(Section, Key, If(Value, "1", "0"))
    End Function

    Public Function WriteDate(ByVal Section As String, ByVal Key As String, ByVal Value As Date) As Boolean
        Dim f As String = If(Value.TimeOfDay = TimeSpan.Zero, "dd/MM/yyyy", "dd/MM/yyyy HH:mm:ss")
        Return Write(Section, Key, Value.ToString(f, CultureInfo.InvariantCulture))
    End Function
End Class
