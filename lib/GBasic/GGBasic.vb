''' <summary>
''' The base services of the programs: install paths, the user, the last error, file and folder
''' helpers, SQL helpers, keys and the licence dongle. One instance is shared (GBGlobal.GB).
''' The install folder is named by the GPATH environment variable.
''' </summary>
Public Class GGBasic
    ''' <summary>Separator of the two parts of an external id (see FormatId).</summary>
    Private Const IdSeparator As String = "|"

    Private Shared mLastInternalRef As Double
    Private Shared ReadOnly InternalRefLock As New Object

    Public ReadOnly Property [Error]() As New GError
    Public ReadOnly Property SQLConverter() As New GSQLConverter
    Public ReadOnly Property Dongle() As New GDongle
    Public ReadOnly Property FSystem() As New GFileSystem

    Public Property UserName() As String = String.Empty
    Public Property Password() As String = String.Empty
    Public Property Language() As String = String.Empty

    ''' <summary>The active season, read by Init from [Season] of ini\GBasic.ini.</summary>
    Public Property ActiveSeasonCode() As String = String.Empty
    Public Property ActiveSeasonLabel() As String = String.Empty
    Public Property SeasonStartDate() As Date = Date.MinValue
    Public Property SeasonEndDate() As Date = Date.MinValue

    ''' <summary>Errors go to the trace only, never to a message box (unattended programs).</summary>
    Public ReadOnly Property NoMsgBoxForError() As Boolean
        Get
            Return mNoMsgBoxForError
        End Get
    End Property
    Private mNoMsgBoxForError As Boolean

    Public Sub SetNoMsgBoxForError()
        mNoMsgBoxForError = True
    End Sub

    Public ReadOnly Property GPath() As String
        Get
            Return GBasicCS.GG7.GetGPath
        End Get
    End Property

    Public ReadOnly Property G7Path() As String
        Get
            Return GBasicCS.GG7.GetG7Path
        End Get
    End Property

    ''' <summary>The folder of this machine's own files (LocalIni, LocalDB, PRINT ...).</summary>
    Public ReadOnly Property GLocalPath() As String
        Get
            Return GPath
        End Get
    End Property

    Public ReadOnly Property GHelpPath() As String
        Get
            Return GPath & "\Help"
        End Get
    End Property

    ''' <summary>
    ''' Checks the install folder and reads the active season. False, with GB.Error, when the
    ''' install folder does not exist.
    ''' </summary>
    Public Function Init(Optional ByVal ShowError As Boolean = True) As Boolean
        If Not Directory.Exists(GBasicCS.GG7.LocalPath(GPath)) Then
            Me.Error.InitWithString("Install folder not found (GPATH)", GDeclaration.EErrorLevel.ELError, "GGBasic", "Init", GPath, "", 0, "")
            Return False
        End If
        Dim ini As New GConfig
        ini.Init(GPath & "\ini\GBasic.ini")
        Dim s As String = String.Empty
        If ini.ReadString("Season", "Code", String.Empty, s) Then ActiveSeasonCode = s
        If ini.ReadString("Season", "Label", String.Empty, s) Then ActiveSeasonLabel = s
        ini.ReadDate("Season", "StartDate", SeasonStartDate)
        ini.ReadDate("Season", "EndDate", SeasonEndDate)
        Return True
    End Function

    ''' <summary>True when today lies in the active season (both ends included).</summary>
    Public ReadOnly Property IsSeasonCurrent() As Boolean
        Get
            If SeasonStartDate = Date.MinValue AndAlso SeasonEndDate = Date.MinValue Then Init()
            Return Today >= SeasonStartDate.Date AndAlso Today <= SeasonEndDate.Date
        End Get
    End Property

    ''' <summary>
    ''' Records an error met while a program starts and shows it (unless SetNoMsgBoxForError).
    ''' </summary>
    Public Sub ErrorInitMessage(ByVal Text As String, ByVal ClassName As String, ByVal Method As String, ByVal Info As String)
        Me.Error.InitWithString(Text, GDeclaration.EErrorLevel.ELError, ClassName, Method, Info, "", 0, "")
        If Not mNoMsgBoxForError Then MsgBox(Me.Error.ToString(), MsgBoxStyle.Critical)
    End Sub

    ''' <summary>A new unique number to key a row: yyMMddHHmmss and a 3-digit counter.</summary>
    Public Function InternalRef() As Double
        SyncLock InternalRefLock
            Dim r As Double = CDbl(Now.ToString("yyMMddHHmmss")) * 1000
            If r <= mLastInternalRef Then r = mLastInternalRef + 1
            mLastInternalRef = r
            Return r
        End SyncLock
    End Function

    ''' <summary>The key that ties a cash desk to this machine: the machine's name.</summary>
    Public Function LockKey(ByRef Key As GBString) As Boolean
        If Key Is Nothing Then Key = New GBString
        Key.Value = Environment.MachineName
        Return Key.Value <> ""
    End Function

    Public Function IsDoubleEQ(ByVal A As Double, ByVal B As Double) As Boolean
        Return Math.Abs(A - B) < 0.000001
    End Function

    ''' <summary>Text padded with spaces (or cut) to Length characters.</summary>
    Public Function Tabul(ByVal Text As String, ByVal Length As Short) As String
        Text = If(Text, String.Empty)
        If Text.Length >= Length Then Return Text.Substring(0, Length)
        Return Text.PadRight(Length)
    End Function

    ''' <summary>Text of a report formula in single quotes: quotes are doubled.</summary>
    Public Function VBtoCR(ByVal Text As String) As String
        Return If(Text, String.Empty).Replace("'", "''")
    End Function

#Region "Ids"
    ''' <summary>The external id of Id in the catalogue (or company) Owner: "Owner|Id".</summary>
    Public Shared Function FormatId(ByVal Owner As GBString, ByVal Id As GBString) As String
        Return Owner.Value & IdSeparator & Id.Value
    End Function

    ''' <summary>The owner part of an external id (all of it when it has no owner).</summary>
    Public Shared Function GetCompanyCodeFromId(ByVal ExternalId As String) As GBString
        Dim p As Integer = If(ExternalId, "").IndexOf(IdSeparator)
        Return New GBString(If(p < 0, ExternalId, ExternalId.Substring(0, p)))
    End Function

    ''' <summary>The owner part of an external id: the catalogue of the contractor.</summary>
    Public Shared Function GetChildCompanyCodeFromId(ByVal ExternalId As String) As GBString
        Return GetCompanyCodeFromId(ExternalId)
    End Function

    ''' <summary>The id part of an external id (all of it when it has no owner).</summary>
    Public Shared Function GetCodeFromId(ByVal ExternalId As String) As GBString
        Dim p As Integer = If(ExternalId, "").IndexOf(IdSeparator)
        Return New GBString(If(p < 0, ExternalId, ExternalId.Substring(p + IdSeparator.Length)))
    End Function

    ''' <summary>
    ''' The number First followed by Second and the Luhn check digit of the two.
    ''' </summary>
    Public Shared Function LuhnCheck(ByVal First As String, ByVal Second As String) As String
        Dim digits As String = First.Trim() & Second.Trim()
        Dim sum As Integer = 0
        Dim twice As Boolean = True
        For i As Integer = digits.Length - 1 To 0 Step -1
            If Not Char.IsDigit(digits(i)) Then Continue For
            Dim d As Integer = AscW(digits(i)) - AscW("0"c)
            If twice Then d *= 2 : If d > 9 Then d -= 9
            sum += d
            twice = Not twice
        Next
        Return digits & CStr((10 - sum Mod 10) Mod 10)
    End Function
#End Region

#Region "Programs"
    ''' <summary>The folder of the installed programs.</summary>
    Public Shared Function GetExePath() As String
        Dim a As Reflection.Assembly = If(Reflection.Assembly.GetEntryAssembly(), Reflection.Assembly.GetExecutingAssembly())
        Return Path.GetDirectoryName(a.Location)
    End Function

    ''' <summary>True when a program of that name runs on this machine.</summary>
    Public Shared Function ExistInstance(ByVal ProgramName As String) As Boolean
        Return Process.GetProcessesByName(ProgramName).Length > 0
    End Function

    ''' <summary>True when the installation has the new cash desk program (GUICashDesk).</summary>
    Public Shared ReadOnly Property IsNewCashDesk() As Boolean
        Get
            Dim p As String = Path.Combine(GetExePath(), "GUICashDesk")
            Return File.Exists(p & ".exe") OrElse File.Exists(p)
        End Get
    End Property
#End Region

#Region "SQL"
    ''' <summary>
    ''' Field compared with Value: LIKE (NOT LIKE) when Value holds % or _, = (&lt;&gt;)
    ''' otherwise. Value is quoted unless NumValue.
    ''' </summary>
    Public Function CreateSQLLimitation(ByVal Egality As Boolean, ByVal Field As String, ByVal Value As String, ByVal NumValue As Boolean) As String
        Dim v As String = If(NumValue, Value, Quote(Value))
        If Not NumValue AndAlso (Value.Contains("%") OrElse Value.Contains("_")) Then
            Return " " & Field & If(Egality, " LIKE ", " NOT LIKE ") & v & " "
        End If
        Return " " & Field & If(Egality, " = ", " <> ") & v & " "
    End Function

    ''' <summary>"A, B,C" as the SQL list 'A','B','C'.</summary>
    Public Function PrepareEnumCriteria(ByVal Values As String) As String
        Dim items As New List(Of String)
        For Each s As String In If(Values, "").Split(","c)
            items.Add(Quote(s.Trim()))
        Next
        Return String.Join(",", items.ToArray())
    End Function

    ''' <summary>A list of ticket keys (code and 2-digit usage) as the SQL list of their codes.</summary>
    Public Function PrepareTicketEnumCriteria(ByVal Values As String) As String
        Dim items As New List(Of String)
        For Each s As String In If(Values, "").Split(","c)
            items.Add(Quote(New GTicketCodeUsage(String.Empty, s.Trim()).Code))
        Next
        Return String.Join(",", items.ToArray())
    End Function

    ''' <summary>The item of a collection under Key, or Nothing.</summary>
    Public Function FindColItem(ByVal Col As Object, ByVal Key As String) As Object
        If Col Is Nothing Then Return Nothing
        Try
            Return Col.Item(Key)
        Catch ex As Exception When TypeOf ex Is ArgumentException OrElse TypeOf ex Is IndexOutOfRangeException OrElse TypeOf ex Is KeyNotFoundException
            Return Nothing
        End Try
    End Function
#End Region

#Region "Files"
    ''' <summary>Creates the folder and those above it. False when it can't be made.</summary>
    Public Function MakeDirectory(ByVal DirPath As String) As Boolean
        Try
            Directory.CreateDirectory(GBasicCS.GG7.LocalPath(DirPath))
            Return True
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is ArgumentException
            FileError(ex, "MakeDirectory", DirPath)
            Return False
        End Try
    End Function

    Public Function CopyFile(ByVal Source As String, ByVal Destination As String, Optional ByVal Overwrite As Boolean = True) As Boolean
        Try
            File.Copy(GBasicCS.GG7.LocalPath(Source), GBasicCS.GG7.LocalPath(Destination), Overwrite)
            Return True
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is ArgumentException
            FileError(ex, "CopyFile", Source & " -> " & Destination)
            Return False
        End Try
    End Function

    ''' <summary>Deletes the folder with all it holds.</summary>
    Public Function DeleteAllDirectory(ByVal DirPath As String) As Boolean
        Try
            Directory.Delete(GBasicCS.GG7.LocalPath(DirPath), True)
            Return True
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is ArgumentException
            FileError(ex, "DeleteAllDirectory", DirPath)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes the files of the folder that match Pattern, except those named in Keep.
    ''' </summary>
    Public Function DeleteFilesInDirectory(ByVal DirPath As String, ByVal Pattern As String, ByVal Keep As ICollection(Of String)) As Boolean
        Dim ok As Boolean = True
        Dim d As String = GBasicCS.GG7.LocalPath(DirPath)
        If Not Directory.Exists(d) Then Return True
        If Pattern = "*.*" Then Pattern = "*"
        For Each f As String In Directory.GetFiles(d, Pattern)
            If Keep IsNot Nothing AndAlso Keep.Contains(Path.GetFileName(f)) Then Continue For
            Try
                File.Delete(f)
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                FileError(ex, "DeleteFilesInDirectory", f)
                ok = False
            End Try
        Next
        Return ok
    End Function

    ''' <summary>Splits a file path into its folder and its file name.</summary>
    Public Sub AnalyzePath(ByVal FullPath As String, ByRef DirPath As String, ByRef FileName As String)
        Dim p As Integer = If(FullPath, "").LastIndexOfAny(New Char() {"\"c, "/"c})
        If p < 0 Then
            DirPath = String.Empty
            FileName = If(FullPath, String.Empty)
        Else
            DirPath = FullPath.Substring(0, p)
            FileName = FullPath.Substring(p + 1)
        End If
    End Sub

    ''' <summary>True when the folder exists; False, with GB.Error when ShowError, otherwise.</summary>
    Public Function DirIsAccessible(ByVal DirPath As String, Optional ByVal ShowError As Boolean = False) As Boolean
        If Directory.Exists(GBasicCS.GG7.LocalPath(DirPath)) Then Return True
        If ShowError Then Me.Error.InitWithString("Folder not accessible", GDeclaration.EErrorLevel.ELError, "GGBasic", "DirIsAccessible", DirPath, "", 0, "")
        Return False
    End Function

    ''' <summary>The file's name when it exists, else an empty text.</summary>
    Public Function ExistFile(ByVal FilePath As String, Optional ByVal ShowError As Boolean = False) As String
        If File.Exists(GBasicCS.GG7.LocalPath(FilePath)) Then Return Path.GetFileName(GBasicCS.GG7.LocalPath(FilePath))
        If ShowError Then Me.Error.InitWithString("File not found", GDeclaration.EErrorLevel.ELWarning, "GGBasic", "ExistFile", FilePath, "", 0, "")
        Return String.Empty
    End Function

    Private Sub FileError(ByVal ex As Exception, ByVal Method As String, ByVal Info As String)
        Me.Error.InitWithString(ex.Message, GDeclaration.EErrorLevel.ELError, "GGBasic", Method, Info, ex.GetType().Name, 0, "")
    End Sub
#End Region
End Class
