''' <summary>
''' A print support of the set-up: the support (ticket stock) of a company that a printer takes
''' from one of its sources, for one kind of use.
''' </summary>
Public Class GDSupport
    Public Property CompanyCode As String
    Public Property SupportCode As String
    Public Property Printer As GPrinter
    Public Property PrinterSource As PrinterSource
    Public Property SupportType As SupportTypeEnum = SupportTypeEnum.Print

    Public Sub New(ByVal CompanyCode As String, ByVal SupportCode As String, ByVal Printer As GPrinter, ByVal PrinterSource As PrinterSource)
        Me.CompanyCode = CompanyCode
        Me.SupportCode = SupportCode
        Me.Printer = Printer
        Me.PrinterSource = PrinterSource
    End Sub

    ''' <summary>
    ''' Replaces the supports of that use by these ones and saves the set-up.
    ''' </summary>
    Public Shared Function SaveAll(ByVal Supports As GDSupport(), ByVal SupportType As SupportTypeEnum) As Boolean
        Dim dev As GGDevice = New GDevGlobal().GDev
        dev.Supports.RemoveAll(Function(s) s.SupportType = SupportType)
        For Each s As GDSupport In Supports
            s.SupportType = SupportType
            dev.Supports.Add(s)
        Next
        Return dev.Save()
    End Function

    ''' <summary>
    ''' The supports of that use (every one for All) whose printer is in the set-up.
    ''' </summary>
    Public Shared Function GetAll(ByVal SupportType As SupportTypeEnum) As GDSupport()
        Dim dev As GGDevice = New GDevGlobal().GDev
        Return dev.Supports.FindAll(Function(s) s.Printer IsNot Nothing AndAlso (SupportType = SupportTypeEnum.All OrElse s.SupportType = SupportType)).ToArray()
    End Function

    Friend Shared Function Read(ByVal ini As GBasic.GConfig, ByVal section As String) As GDSupport
        Dim company As String = "", code As String = "", printer As String = ""
        Dim source, type As Integer
        ini.ReadString(section, "CompanyCode", "", company)
        ini.ReadString(section, "Code", "", code)
        ini.ReadString(section, "Printer", "", printer)
        ini.ReadLong(section, "Source", 0, source)
        ini.ReadLong(section, "Type", SupportTypeEnum.Print, type)
        Return New GDSupport(company, code, New GDevGlobal().GDev.FindPrinter(printer), PrinterSource.GetKnownPrinterSource(CType(source, EPaperSource))) With {.SupportType = CType(type, SupportTypeEnum)}
    End Function

    Friend Sub Write(ByVal lines As List(Of String), ByVal section As String)
        lines.Add("[" & section & "]")
        lines.Add("Type=" & CInt(SupportType))
        lines.Add("CompanyCode=" & CompanyCode)
        lines.Add("Code=" & SupportCode)
        lines.Add("Printer=" & If(Printer Is Nothing, "", Printer.LocalPrinterCode))
        lines.Add("Source=" & CInt(PrinterSource.Value))
    End Sub
End Class
