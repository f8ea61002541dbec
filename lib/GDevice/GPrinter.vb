''' <summary>
''' A printer or encoder of the sale point, as the device set-up holds it; its code is its place
''' in the set-up.
''' </summary>
Public Class GPrinter
    Public Property Code As Integer
    Public Property PrinterName As String = ""
    Public Property PrinterType As GPrinterType
    Public Property Param As String = ""
    Public Property Connection As String = ""
    Public Property IsLocal As Boolean

    Public ReadOnly Property PrinterTypeCode As EPrinterType
        Get
            If PrinterType Is Nothing Then Return EPrinterType.Undefined
            Return PrinterType.Code
        End Get
    End Property

    Public ReadOnly Property LocalPrinterCode As String
        Get
            Return CStr(Code)
        End Get
    End Property

    ''' <summary>
    ''' The sale point has no printers of other sale points: always empty.
    ''' </summary>
    Public ReadOnly Property DistantPrinterCode As String
        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Adds the printer to the set-up (GGDevice.Save writes it).
    ''' </summary>
    Public Function AddNew() As Boolean
        Dim dev As GGDevice = New GDevGlobal().GDev
        Code = dev.Printers.Count + 1
        dev.Printers.Add(Me)
        Return True
    End Function

    Friend Shared Function Read(ByVal ini As GBasic.GConfig, ByVal code As Integer) As GPrinter
        Dim p As New GPrinter With {.Code = code}
        Dim section As String = "Printer" & code
        Dim s As String = ""
        Dim n As Integer
        ini.ReadString(section, "Name", "", s) : p.PrinterName = s
        ini.ReadLong(section, "Type", 0, n) : p.PrinterType = GPrinterType.GetKnownPrinterType(CType(n, EPrinterType))
        ini.ReadString(section, "Param", "", s) : p.Param = s
        ini.ReadString(section, "Connection", "", s) : p.Connection = s
        ini.ReadBoolean(section, "IsLocal", False, p.IsLocal)
        Return p
    End Function

    Friend Sub Write(ByVal lines As List(Of String))
        lines.Add("[Printer" & Code & "]")
        lines.Add("Name=" & PrinterName)
        lines.Add("Type=" & CInt(PrinterTypeCode))
        lines.Add("Param=" & Param)
        lines.Add("Connection=" & Connection)
        lines.Add("IsLocal=" & If(IsLocal, "1", "0"))
    End Sub
End Class
