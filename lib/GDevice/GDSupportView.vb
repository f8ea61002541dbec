''' <summary>
''' A view support of the set-up: the support of a company that a reader reads from one source.
''' </summary>
Public Class GDSupportView
    Public Property CompanyCode As String
    Public Property SupportCode As String
    Public Property Reader As GReader
    ''' <summary>
    ''' The reader's source reuses the printer-source type and is rebuilt in Read from the stored
    ''' EPaperSource number.
    ''' </summary>
    Public Property ReaderSource As PrinterSource

    Public Sub New(ByVal CompanyCode As String, ByVal SupportCode As String, ByVal Reader As GReader, ByVal ReaderSource As PrinterSource)
        Me.CompanyCode = CompanyCode
        Me.SupportCode = SupportCode
        Me.Reader = Reader
        Me.ReaderSource = ReaderSource
    End Sub

    ''' <summary>
    ''' Replaces every view support by these ones and saves the set-up.
    ''' </summary>
    Public Shared Function SaveAll(ByVal Supports As GDSupportView()) As Boolean
        Dim dev As GGDevice = New GDevGlobal().GDev
        ' Clearing first makes the given array replace every view support rather than adding to
        ' them, and Save then rewrites all of GDevice.ini.
        dev.ViewSupports.Clear()
        dev.ViewSupports.AddRange(Supports)
        Return dev.Save()
    End Function

    Public Shared Function GetAll() As GDSupportView()
        ' A support whose reader was not found when the set-up was read stays in the list and is
        ' saved, but is not returned here.
        Return New GDevGlobal().GDev.ViewSupports.FindAll(Function(s) s.Reader IsNot Nothing).ToArray()
    End Function

    Friend Shared Function Read(ByVal ini As GBasic.GConfig, ByVal section As String) As GDSupportView
        Dim company As String = "", code As String = ""
        Dim reader, source As Integer
        ini.ReadString(section, "CompanyCode", "", company)
        ini.ReadString(section, "Code", "", code)
        ini.ReadLong(section, "Reader", 0, reader)
        ini.ReadLong(section, "Source", 0, source)
        ' ConnectDB numbers readers 1 to n and reads them before view supports, so a stored 0 or
        ' out-of-range Reader leaves Reader Nothing.
        Return New GDSupportView(company, code, New GDevGlobal().GDev.Readers.Find(Function(r) r.Code = reader), PrinterSource.GetKnownPrinterSource(CType(source, EPaperSource)))
    End Function

    Friend Sub Write(ByVal lines As List(Of String), ByVal section As String)
        lines.Add("[" & section & "]")
        lines.Add("CompanyCode=" & CompanyCode)
        lines.Add("Code=" & SupportCode)
        ' The 0 for a missing reader maps back to no reader on Read.
        lines.Add("Reader=" & If(Reader Is Nothing, 0, Reader.Code))
        lines.Add("Source=" & CInt(ReaderSource.Value))
    End Sub
End Class
