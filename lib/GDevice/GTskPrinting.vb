''' <summary>
''' The print task: takes the requests queued in PRINT\WAIT one by one, moves each to
''' PRINT\INPROCESS, has the printer of its support print it (paper) or the encoder write it
''' (contactless medium) and writes back the outcome for the sale point to read.
''' </summary>
Public Class GTskPrinting
    Public Enum StartModeEnum
        KeepFilesInQueue = 0
    End Enum

    Private Shared mThread As Thread
    Private Shared mStop As Boolean

    ''' <summary>
    ''' Writes contactless media with their permissions; set by the access-control library
    ''' when it has an access control that encodes. Without one, contactless requests fail.
    ''' </summary>
    Public Shared Property Encoder As IEncoder

    Public Shared Function StartTskPrinting(ByVal Mode As StartModeEnum) As Boolean
        If mThread IsNot Nothing AndAlso mThread.IsAlive Then Return True
        Try
            Directory.CreateDirectory(GGDevice.PrintPath("WAIT"))
            Directory.CreateDirectory(GGDevice.PrintPath("INPROCESS"))
        Catch ex As Exception
            GGDevice.GB.Error.InitWithString("Cannot start the print task", GBasic.GDeclaration.EErrorLevel.ELError, "GTskPrinting", "StartTskPrinting", GGDevice.PrintPath("WAIT"), ex.Message, 0, "")
            Return False
        End Try
        mStop = False
        mThread = New Thread(AddressOf Run) With {.IsBackground = True, .Name = "GTskPrinting"}
        mThread.Start()
        Return True
    End Function

    Public Shared Sub StopTskPrinting(ByVal bWait As Boolean)
        mStop = True
        If bWait AndAlso mThread IsNot Nothing Then mThread.Join()
        mThread = Nothing
    End Sub

    Private Shared Sub Run()
        While Not mStop
            ProcessQueue()
            Thread.Sleep(50)
        End While
    End Sub

    ''' <summary>
    ''' Handles every request queued now, oldest first.
    ''' </summary>
    Friend Shared Sub ProcessQueue()
        Dim files As New List(Of FileInfo)(New DirectoryInfo(GGDevice.PrintPath("WAIT")).GetFiles("*.req"))
        files.Sort(Function(a, b) If(a.LastWriteTimeUtc = b.LastWriteTimeUtc, String.CompareOrdinal(a.Name, b.Name), a.LastWriteTimeUtc.CompareTo(b.LastWriteTimeUtc)))
        For Each f As FileInfo In files
            If mStop Then Exit For
            Dim request As GRequest = GRequest.Load(f.FullName)
            If request Is Nothing Then Continue For
            Try
                f.Delete()
            Catch
                Continue For
            End Try
            request.Status = ERequestStatus.EReqStatusSent
            request.UpdateInProcess()
            Execute(request)
            request.UpdateInProcess()
        Next
    End Sub

    Private Shared Sub Execute(ByVal request As GRequest)
        Dim printer As GPrinter = New GDevGlobal().GDev.FindPrinter(request.LocalPrinterCode)
        If printer Is Nothing Then
            request.Status = ERequestStatus.EReqStatusError
            request.StatusText = "No printer " & request.LocalPrinterCode & " in the device set-up"
            Return
        End If
        request.Status = ERequestStatus.EReqStatusExecInProgress
        If PrinterSource.GetKnownPrinterSource(request.PaperSource).IsContactless Then
            If Encoder Is Nothing Then
                request.Status = ERequestStatus.EReqStatusAutorisationNotOK
                request.StatusText = "No access control to encode the medium"
            ElseIf Encoder.Encode(printer, request) Then
                request.Status = ERequestStatus.EReqStatusExecDone
            End If
        Else
            Dim printed As String = Path.Combine(GGDevice.PrintPath("PRINTED"), Path.ChangeExtension(request.FileName, ".txt"))
            If TicketDevices.TicketPrinter.Print(printer.PrinterName, CInt(request.PaperSource), printed, request.PrintLines.ToArray()) Then
                request.Status = ERequestStatus.EReqStatusExecDone
            Else
                request.Status = ERequestStatus.EReqStatusPaperOut
                request.StatusText = "Printing failed"
            End If
        End If
    End Sub
End Class

''' <summary>
''' Writes a request's tickets on the contactless medium at a printer's source: sets the request's
''' serial number (the medium's id) and the permission of each ticket; on failure sets the error
''' status and returns False.
''' </summary>
Public Interface IEncoder
    Function Encode(ByVal printer As GPrinter, ByVal request As GRequest) As Boolean
End Interface
