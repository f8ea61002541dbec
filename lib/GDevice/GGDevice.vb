''' <summary>
''' The device layer: printers, encoders and readers of the sale point, the supports they serve
''' and the queue of print requests. The set-up is the file LocalIni\&lt;season&gt;\GDevice.ini
''' under the local path; print requests are files in PRINT\WAIT (queued) and PRINT\INPROCESS
''' (taken by the print task).
''' </summary>
Public Class GGDevice
    Friend Printers As New List(Of GPrinter)
    Friend Readers As New List(Of GReader)
    Friend Supports As New List(Of GDSupport)
    Friend ViewSupports As New List(Of GDSupportView)
    Private mFiscalDevice As GFiscalDevice

    Friend Shared ReadOnly Property GB As GBasic.GGBasic
        Get
            Return GBasic.GBGlobal.GB
        End Get
    End Property

    ''' <summary>
    ''' A field style (bits: 1 reverse video, 2 bold, 4 underline, 8 italic) as a font style.
    ''' </summary>
    Public Shared Function ConvertGDevStyleToFontStyle(ByVal Style As Integer) As System.Drawing.FontStyle
        Dim fs As System.Drawing.FontStyle = System.Drawing.FontStyle.Regular
        If (Style And 2) <> 0 Then fs = fs Or System.Drawing.FontStyle.Bold
        If (Style And 4) <> 0 Then fs = fs Or System.Drawing.FontStyle.Underline
        If (Style And 8) <> 0 Then fs = fs Or System.Drawing.FontStyle.Italic
        Return fs
    End Function

    Friend Shared ReadOnly Property ConfigFile As String
        Get
            Return GB.GLocalPath & "\LocalIni\" & GB.ActiveSeasonCode & "\GDevice.ini"
        End Get
    End Property

    Friend Shared ReadOnly Property PrintPath(ByVal Folder As String) As String
        Get
            Return GBasicCS.GG7.LocalPath(GB.GLocalPath & "\PRINT\" & Folder)
        End Get
    End Property

    ''' <summary>
    ''' Reads the device set-up of the active season and makes the print folders.
    ''' </summary>
    Public Function Init() As Boolean
        For Each folder As String In New String() {"WAIT", "INPROCESS", "PHOTO", "PRINTED"}
            Directory.CreateDirectory(PrintPath(folder))
        Next
        Return ConnectDB()
    End Function

    ''' <summary>
    ''' (Re)reads GDevice.ini: printers, readers, print and view supports, fiscal device.
    ''' </summary>
    Public Function ConnectDB() As Boolean
        ResetPrintersAndReaders()
        Supports.Clear()
        ViewSupports.Clear()
        mFiscalDevice = Nothing
        Dim ini As New GBasic.GConfig
        ini.Init(ConfigFile)
        Dim n As Integer
        ini.ReadLong("Printers", "Count", 0, n)
        For i As Integer = 1 To n
            Printers.Add(GPrinter.Read(ini, i))
        Next
        ini.ReadLong("Readers", "Count", 0, n)
        For i As Integer = 1 To n
            Dim printerCode As Integer
            ini.ReadLong("Reader" & i, "Printer", 0, printerCode)
            Readers.Add(New GReader With {.Code = i, .Printer = FindPrinter(CStr(printerCode))})
        Next
        ini.ReadLong("Supports", "Count", 0, n)
        For i As Integer = 1 To n
            Supports.Add(GDSupport.Read(ini, "Support" & i))
        Next
        ini.ReadLong("ViewSupports", "Count", 0, n)
        For i As Integer = 1 To n
            ViewSupports.Add(GDSupportView.Read(ini, "ViewSupport" & i))
        Next
        Dim journal As String = ""
        If ini.ReadString("FiscalDevice", "Journal", "", journal) AndAlso journal <> "" Then
            mFiscalDevice = New GFiscalDevice(journal)
        End If
        Return True
    End Function

    Public Sub DisconnectDB()
    End Sub

    ''' <summary>
    ''' Forgets every printer and reader (and so the supports that use them) before a new set-up.
    ''' </summary>
    Public Sub ResetPrintersAndReaders()
        Printers.Clear()
        Readers.Clear()
    End Sub

    ''' <summary>
    ''' Writes the whole device set-up to GDevice.ini.
    ''' </summary>
    Public Function Save() As Boolean
        Dim lines As New List(Of String)
        lines.Add("[Printers]") : lines.Add("Count=" & Printers.Count)
        For Each p As GPrinter In Printers
            p.Write(lines)
        Next
        lines.Add("[Readers]") : lines.Add("Count=" & Readers.Count)
        For Each r As GReader In Readers
            lines.Add("[Reader" & r.Code & "]")
            lines.Add("Printer=" & If(r.Printer Is Nothing, "0", r.Printer.LocalPrinterCode))
        Next
        lines.Add("[Supports]") : lines.Add("Count=" & Supports.Count)
        For i As Integer = 1 To Supports.Count
            Supports(i - 1).Write(lines, "Support" & i)
        Next
        lines.Add("[ViewSupports]") : lines.Add("Count=" & ViewSupports.Count)
        For i As Integer = 1 To ViewSupports.Count
            ViewSupports(i - 1).Write(lines, "ViewSupport" & i)
        Next
        If mFiscalDevice IsNot Nothing Then
            lines.Add("[FiscalDevice]") : lines.Add("Journal=" & mFiscalDevice.Journal)
        End If
        Try
            Dim file As String = GBasicCS.GG7.LocalPath(ConfigFile)
            Directory.CreateDirectory(Path.GetDirectoryName(file))
            IO.File.WriteAllLines(file, lines.ToArray())
        Catch ex As Exception
            GB.Error.InitWithString("Cannot write the device set-up", GBasic.GDeclaration.EErrorLevel.ELError, "GGDevice", "Save", ConfigFile, ex.Message, 0, "")
            Return False
        End Try
        Return True
    End Function

    Friend Function FindPrinter(ByVal Code As String) As GPrinter
        Return Printers.Find(Function(p) p.LocalPrinterCode = Code)
    End Function

    ''' <summary>
    ''' The fiscal device of the set-up; Nothing when none is configured.
    ''' </summary>
    Public ReadOnly Property FiscalDevice As GFiscalDevice
        Get
            Return mFiscalDevice
        End Get
    End Property

    ''' <summary>
    ''' Reads the request of that code that the print task has taken for the cash desk; False
    ''' while it is still queued (or unknown).
    ''' </summary>
    Public Function FindRequestInProcess(ByVal CashDeskCode As GBasic.GBString, ByVal Code As GBasic.GBString, ByVal LocalPrinterCode As String, ByVal DistantPrinterCode As String, ByRef Request As GRequest) As Boolean
        Dim found As GRequest = GRequest.Load(Path.Combine(PrintPath("INPROCESS"), GRequest.FileNameOf(CashDeskCode.Value, Code.Value)))
        If found Is Nothing Then Return False
        Request = found
        Return True
    End Function

    ''' <summary>
    ''' Drops the queued requests whose file names match Pattern (e.g. "&lt;cash desk&gt;_*.*").
    ''' </summary>
    Public Sub CancelRequest(ByVal Pattern As String)
        For Each f As String In Directory.GetFiles(PrintPath("WAIT"), Pattern)
            Try
                IO.File.Delete(f)
            Catch
            End Try
        Next
    End Sub
End Class
