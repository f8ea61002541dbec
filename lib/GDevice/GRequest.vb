''' <summary>
''' A request to print or encode one ticket (with the tickets it carries), as the sale point
''' queues it for the print task: a file &lt;cash desk&gt;_&lt;code&gt;.req in PRINT\WAIT, then
''' in PRINT\INPROCESS while the task handles it. The task writes back its status and, for an
''' encoded medium, the serial number of the medium.
''' </summary>
Public Class GRequest
    Public Property Code As New GBasic.GBString
    Public Property RequestType As ERequestType
    Public Property CompanyCode As New GBasic.GBString
    Public Property CashDeskCode As New GBasic.GBString
    Public Property CashDeskModelCode As New GBasic.GBString
    Public Property UserCode As New GBasic.GBString
    Public Property ClientCode As New GBasic.GBString
    Public Property ContractCustomerCode As New GBasic.GBString
    Public Property PriceGroupCode As New GBasic.GBString
    Public Property PrintingFormatCode As New GBasic.GBString
    Public Property TicketCode As New GBasic.GBString
    Public Property StartValidityDate As New GBasic.GBDate
    Public Property StopValidityDate As New GBasic.GBDate
    Public Property IsDeposit As Boolean
    Public Property Quantity As Integer
    Public Property BatchNumOrder As Integer
    Public Property BatchQuantity As Integer
    Public Property LocalPrinterCode As String = ""
    Public Property DistantPrinterCode As String = ""
    Public Property PaperSource As EPaperSource
    Public Property Support As GBasic.GCodeAndCompany
    ''' <summary>
    ''' The medium that must be presented (a rewritten key card); empty for any.
    ''' </summary>
    Public Property SerialNumberToCheck As New GBasic.GBString
    ''' <summary>
    ''' The id of the medium printed or encoded (empty for plain paper).
    ''' </summary>
    Public Property SerialNumber As New GBasic.GBString
    Public Property Status As ERequestStatus = ERequestStatus.EReqStatusInit
    Public Property StatusText As String = ""
    Public Property RTicketsCodes As New GCollectionRTicketCode
    ''' <summary>
    ''' The more-infos printed with the ticket: company, code and text of each.
    ''' </summary>
    Public ReadOnly Property RMoreInfos As New List(Of String())
    ''' <summary>
    ''' The text of the ticket, one line per field, as the printing format laid it out.
    ''' </summary>
    Public ReadOnly Property PrintLines As New List(Of String)

    Public Sub AddMoreInfo(ByVal CompanyCode As String, ByVal Code As String, ByVal Info As String)
        RMoreInfos.Add(New String() {CompanyCode, Code, Info})
    End Sub

    Public Sub DeleteAllRMoreInfos()
        RMoreInfos.Clear()
    End Sub

    Public Sub DeleteAllRTicketsCodes()
        RTicketsCodes = New GCollectionRTicketCode
    End Sub

    Public Sub AddPrintLine(ByVal Text As String)
        PrintLines.Add(Text)
    End Sub

    ''' <summary>
    ''' The control number of the ticket: the last part of the request code
    ''' (&lt;prefix&gt;-&lt;ticket number&gt;-&lt;control number&gt;); 0 when there is none.
    ''' </summary>
    Public Function GetControlNumber() As Integer
        Dim parts() As String = Code.Value.Split("-"c)
        Dim n As Integer
        If Integer.TryParse(parts(parts.Length - 1), n) Then Return n
        Return 0
    End Function

    Public Shared Function GetStatus(ByVal Status As ERequestStatus) As String
        Return Status.ToString()
    End Function

    Friend Shared Function FileNameOf(ByVal CashDeskCode As String, ByVal Code As String) As String
        Return CashDeskCode & "_" & Code & ".req"
    End Function

    Friend ReadOnly Property FileName As String
        Get
            Return FileNameOf(CashDeskCode.Value, Code.Value)
        End Get
    End Property

    ''' <summary>
    ''' Queues the request for the print task (its file in PRINT\WAIT). A copy is written, so the
    ''' caller may go on filling the same object for the next ticket.
    ''' </summary>
    Public Function AddNew() As Boolean
        Status = ERequestStatus.EReqStatusWaiting
        Return Save(Path.Combine(GGDevice.PrintPath("WAIT"), FileName))
    End Function

    ''' <summary>
    ''' Writes back the request taken by the print task (status, serial number, permissions).
    ''' </summary>
    Public Function UpdateInProcess() As Boolean
        Return Save(Path.Combine(GGDevice.PrintPath("INPROCESS"), FileName))
    End Function

    Public Function DeleteInProcess(ByVal bKeepCopy As Boolean) As Boolean
        Try
            File.Delete(Path.Combine(GGDevice.PrintPath("INPROCESS"), FileName))
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

#Region "File"
    Private Shared Function DateText(ByVal d As GBasic.GBDate) As String
        Return d.Value.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
    End Function

    Private Shared Function DateText(ByVal d As Date) As String
        Return d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
    End Function

    Private Shared Function ParseDate(ByVal s As String) As Date
        Return Date.ParseExact(s, "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
    End Function

    Private Shared Function Text(ByVal s As String) As String
        Return If(s, "").Replace(vbCr, "").Replace(vbLf, "|")
    End Function

    ''' <summary>
    ''' Writes the request to a file as Key=Value lines: first the request, then one section per
    ''' ticket, more-info and printed line. The file is replaced at once, so that a reader never
    ''' sees half of it.
    ''' </summary>
    Friend Function Save(ByVal fileName As String) As Boolean
        Dim lines As New List(Of String)
        lines.Add("[Request]")
        Dim put = Sub(key As String, value As String) lines.Add(key & "=" & Text(value))
        put("Code", Code.Value) : put("CompanyCode", CompanyCode.Value) : put("CashDeskCode", CashDeskCode.Value)
        put("CashDeskModelCode", CashDeskModelCode.Value) : put("UserCode", UserCode.Value) : put("ClientCode", ClientCode.Value)
        put("ContractCustomerCode", ContractCustomerCode.Value) : put("PriceGroupCode", PriceGroupCode.Value)
        put("PrintingFormatCode", PrintingFormatCode.Value) : put("TicketCode", TicketCode.Value)
        put("SerialNumberToCheck", SerialNumberToCheck.Value) : put("SerialNumber", SerialNumber.Value) : put("StatusText", StatusText)
        put("StartValidityDate", DateText(StartValidityDate)) : put("StopValidityDate", DateText(StopValidityDate))
        put("RequestType", CStr(CInt(RequestType))) : put("IsDeposit", If(IsDeposit, "1", "0")) : put("Quantity", CStr(Quantity))
        put("BatchNumOrder", CStr(BatchNumOrder)) : put("BatchQuantity", CStr(BatchQuantity)) : put("LocalPrinterCode", LocalPrinterCode)
        put("DistantPrinterCode", DistantPrinterCode) : put("PaperSource", CStr(CInt(PaperSource))) : put("Status", CStr(CInt(Status)))
        put("SupportCode", If(Support Is Nothing, "", Support.Code)) : put("SupportCompanyCode", If(Support Is Nothing, "", Support.CompanyCode))
        lines.Add("Tickets=" & RTicketsCodes.Count)
        lines.Add("MoreInfos=" & RMoreInfos.Count)
        lines.Add("Lines=" & PrintLines.Count)
        Dim i As Integer = 0
        For Each t As GRTicketCode In RTicketsCodes
            i += 1
            lines.Add("[Ticket" & i & "]")
            lines.Add("TicketCode=" & Text(t.TicketCode))
            lines.Add("Price=" & t.Price.ToString(CultureInfo.InvariantCulture))
            lines.Add("StartValidity=" & DateText(t.StartValidity))
            lines.Add("EndValidity=" & DateText(t.EndValidity))
            lines.Add("NumberOfUnit=" & t.NumberOfUnit)
            lines.Add("PermissionUPID=" & Text(t.PermissionUPID))
            lines.Add("PermissionSerialNumber=" & Text(t.PermissionSerialNumber))
        Next
        For i = 1 To RMoreInfos.Count
            lines.Add("[MoreInfo" & i & "]")
            lines.Add("CompanyCode=" & Text(RMoreInfos(i - 1)(0)))
            lines.Add("Code=" & Text(RMoreInfos(i - 1)(1)))
            lines.Add("Info=" & Text(RMoreInfos(i - 1)(2)))
        Next
        For i = 1 To PrintLines.Count
            lines.Add("[Line" & i & "]")
            lines.Add("Text=" & Text(PrintLines(i - 1)))
        Next
        Try
            Dim tmp As String = fileName & ".tmp"
            File.WriteAllLines(tmp, lines.ToArray())
            If File.Exists(fileName) Then File.Delete(fileName)
            File.Move(tmp, fileName)
            Return True
        Catch ex As Exception
            GGDevice.GB.Error.InitWithString("Cannot write the request", GBasic.GDeclaration.EErrorLevel.ELError, "GRequest", "Save", fileName, ex.Message, 0, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The request of a file; Nothing when there is no such file or it can't be read.
    ''' </summary>
    Friend Shared Function Load(ByVal fileName As String) As GRequest
        If Not File.Exists(fileName) Then Return Nothing
        Try
            Dim values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Dim section As String = ""
            For Each line As String In File.ReadAllLines(fileName)
                If line.StartsWith("[") Then
                    section = line.Trim("["c, "]"c)
                ElseIf line.Contains("=") Then
                    Dim eq As Integer = line.IndexOf("="c)
                    values(section & "." & line.Substring(0, eq)) = line.Substring(eq + 1).Replace("|", vbCrLf)
                End If
            Next
            Dim r As New GRequest
            Dim v = Function(key As String) If(values.ContainsKey("Request." & key), values("Request." & key), "")
            r.Code.Value = v("Code") : r.CompanyCode.Value = v("CompanyCode") : r.CashDeskCode.Value = v("CashDeskCode")
            r.CashDeskModelCode.Value = v("CashDeskModelCode") : r.UserCode.Value = v("UserCode") : r.ClientCode.Value = v("ClientCode")
            r.ContractCustomerCode.Value = v("ContractCustomerCode") : r.PriceGroupCode.Value = v("PriceGroupCode")
            r.PrintingFormatCode.Value = v("PrintingFormatCode") : r.TicketCode.Value = v("TicketCode")
            r.SerialNumberToCheck.Value = v("SerialNumberToCheck") : r.SerialNumber.Value = v("SerialNumber") : r.StatusText = v("StatusText")
            r.StartValidityDate.Value = ParseDate(v("StartValidityDate")) : r.StopValidityDate.Value = ParseDate(v("StopValidityDate"))
            r.RequestType = CType(CInt(v("RequestType")), ERequestType) : r.IsDeposit = v("IsDeposit") = "1"
            r.Quantity = CInt(v("Quantity")) : r.BatchNumOrder = CInt(v("BatchNumOrder")) : r.BatchQuantity = CInt(v("BatchQuantity"))
            r.LocalPrinterCode = v("LocalPrinterCode") : r.DistantPrinterCode = v("DistantPrinterCode")
            r.PaperSource = CType(CInt(v("PaperSource")), EPaperSource) : r.Status = CType(CInt(v("Status")), ERequestStatus)
            If v("SupportCode") <> "" Then r.Support = New GBasic.GCodeAndCompany(v("SupportCode"), v("SupportCompanyCode"))
            For i As Integer = 1 To CInt(v("Tickets"))
                Dim t = Function(key As String) values("Ticket" & i & "." & key)
                r.RTicketsCodes.Add(New GRTicketCode With {.TicketCode = t("TicketCode"), .Price = Double.Parse(t("Price"), CultureInfo.InvariantCulture),
                    .StartValidity = ParseDate(t("StartValidity")), .EndValidity = ParseDate(t("EndValidity")), .NumberOfUnit = CInt(t("NumberOfUnit")),
                    .PermissionUPID = t("PermissionUPID"), .PermissionSerialNumber = t("PermissionSerialNumber")})
            Next
            For i As Integer = 1 To CInt(v("MoreInfos"))
                r.AddMoreInfo(values("MoreInfo" & i & ".CompanyCode"), values("MoreInfo" & i & ".Code"), values("MoreInfo" & i & ".Info"))
            Next
            For i As Integer = 1 To CInt(v("Lines"))
                r.AddPrintLine(values("Line" & i & ".Text"))
            Next
            Return r
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
#End Region
End Class
