''' <summary>
''' Trace file of one program or library: GPATH\Trace\&lt;source&gt;.log, one line per Print with
''' time, level and text.
''' </summary>
Public Class GTrace
    Private ReadOnly mSource As TraceSourceEnum
    Private Shared ReadOnly Lock As New Object

    Public Sub New(ByVal source As TraceSourceEnum)
        mSource = source
    End Sub

    Public ReadOnly Property FilePath() As String
        Get
            Return Path.Combine(Path.Combine(GG7.LocalPath(GG7.GetGPath), "Trace"), mSource.ToString() & ".log")
        End Get
    End Property

    ''' <summary>
    ''' Without arguments the text is written as given; with arguments it is a String.Format
    ''' pattern.
    ''' </summary>
    Public Sub Print(ByVal level As TraceLevel, ByVal text As String, ByVal ParamArray args As Object())
        If args IsNot Nothing AndAlso args.Length > 0 Then text = String.Format(text, args)
        Write(level, text)
    End Sub

    ''' <summary>
    ''' Writes each public property of the object as "Name=Value" after the text.
    ''' </summary>
    Public Sub PrintObject(ByVal level As TraceLevel, ByVal text As String, ByVal obj As Object)
        Dim sb As New System.Text.StringBuilder(text)
        If obj Is Nothing Then
            sb.Append(" Nothing")
        Else
            sb.Append(" ").Append(obj.GetType().Name)
            For Each p As Reflection.PropertyInfo In obj.GetType().GetProperties()
                If p.GetIndexParameters().Length = 0 AndAlso p.CanRead Then
                    Dim v As Object
                    Try
                        v = p.GetValue(obj, Nothing)
                    Catch ex As Exception
                        v = ex.GetType().Name
                    End Try
                    sb.Append(" ").Append(p.Name).Append("=").Append(Convert.ToString(v))
                End If
            Next
        End If
        Write(level, sb.ToString())
    End Sub

    Public Sub DeleteTraceFile()
        SyncLock Lock
            If File.Exists(FilePath) Then File.Delete(FilePath)
        End SyncLock
    End Sub

    Private Sub Write(ByVal level As TraceLevel, ByVal text As String)
        Try
            SyncLock Lock
                Directory.CreateDirectory(Path.GetDirectoryName(FilePath))
                File.AppendAllText(FilePath, Now.ToString("yyyy-MM-dd HH:mm:ss.fff") & " " & level.ToString().PadRight(8) & " " & text & Environment.NewLine)
            End SyncLock
        Catch ex As IOException
            ' A trace that cannot be written must not stop the program.
        Catch ex As UnauthorizedAccessException
        End Try
    End Sub
End Class
