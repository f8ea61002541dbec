' Writes text lines to one file, opening it in append mode for every line with the encoding chosen
' at Init. Init must come before any write, because it sets the path, file type, encoding and, for
' trace files, the maximum trace level. TraceLine filters by that level, echoes the line to the
' working window and adds a timestamp to the file copy. Write failures are not thrown; they are
' recorded through GGlobal.GGEXPI.Error.Init and signalled by a False result.
#Region "BririRix"
Public Class GFileExp
    Private Enum EGFileExp
        EWriteError
    End Enum

    Private mvarEncodingMode As GDeclaration.EEncodingMode = GDeclaration.EEncodingMode.ANSI
    ''' <summary>
    ''' Stays 0 (ETLNone) unless Init is given a trace file, so for other files TraceLine passes
    ''' only ETLNone lines.
    ''' </summary>
    Private mvarTraceLevelMax As GDeclaration.ETraceLevel
    Private mvarFileType As GDeclaration.EFileType
    Private mvarPath As String
    Public ReadOnly Property Path() As String
        Get
            Return mvarPath
        End Get
    End Property

    Public Function Show(ByRef AdditionalTitle As String) As Boolean
        Dim f As New frmFileExp

        f.FileType = mvarFileType
        f.FilePath = mvarPath
        f.AdditionalTitle = AdditionalTitle

        f.ShowDialog()
    End Function

    Public Sub Init(ByRef Path As String, _
                    ByRef FileType As GDeclaration.EFileType, _
                    ByVal EncodingMode As GDeclaration.EEncodingMode, _
                    Optional ByRef TraceLevelMax As GDeclaration.ETraceLevel = GDeclaration.ETraceLevel.ETLNone)

        mvarPath = Path
        mvarFileType = FileType
        mvarEncodingMode = EncodingMode

        ' Only trace files take the level; for other types, a value set by an earlier Init
        ' remains.
        If FileType = GDeclaration.EFileType.EFTTrace Then
            mvarTraceLevelMax = TraceLevelMax
        End If
    End Sub

    Public Sub TraceLine(ByRef s As String, ByRef Level As GDeclaration.ETraceLevel)
        ' For example, with a maximum of ETLExport (2), an ETLLine (4) line returns here, while an
        ' ETLBatch (1) line is written.
        If Level > mvarTraceLevelMax Then
            Exit Sub
        End If

        frmWorking.DefInstance.WriteLine_Renamed(s)

        ' Now is turned to text in the current culture's format and placed before the line, but
        ' only in the file and not in the working window.
        WriteLine_Renamed(Now & " " & s)
    End Sub

    Public Function WriteLine_Renamed(ByRef s As String) As Boolean
        Try
            ' True opens the file for appending and creates it when missing, so each call adds
            ' exactly one line.
            Dim f As New System.IO.StreamWriter(mvarPath, True, GetEncoding)

            f.WriteLine(s)
            f.Flush()
            f.Close()

            WriteLine_Renamed = True

        Catch ee As System.Exception
            ' The error is recorded under the GFileExp domain, together with the path and the
            ' exception text.
            GGlobal.GGEXPI.Error.Init(GGlobal.MMessage, GDeclaration.EGGEXPDomain.EGGEXPDGFileExp, EGFileExp.EWriteError, 0, "GFileExp", "WriteLine", mvarPath, ee.Message)

            WriteLine_Renamed = False
        End Try
    End Function

    Public Function CreateEmptyFile() As Boolean
        Try
            ' False empties an existing file or creates a new one.
            Dim f As New System.IO.StreamWriter(mvarPath, False, GetEncoding)

            f.Close()

            CreateEmptyFile = True

        Catch ee As System.Exception
            GGlobal.GGEXPI.Error.Init(GGlobal.MMessage, GDeclaration.EGGEXPDomain.EGGEXPDGFileExp, EGFileExp.EWriteError, 0, "GFileExp", "CreateEmptyFile", mvarPath, ee.Message)

            CreateEmptyFile = False
        End Try
    End Function

    Private Function GetEncoding() As System.Text.Encoding
        ' Unicode and UTF8 map to their own encodings; ANSI and any other value fall through to
        ' Encoding.Default.
        Select Case mvarEncodingMode
            Case GDeclaration.EEncodingMode.Unicode
                Return System.Text.Encoding.Unicode
            Case GDeclaration.EEncodingMode.UTF8
                Return System.Text.Encoding.UTF8
        End Select

        Return System.Text.Encoding.Default
    End Function
End Class
#End Region
