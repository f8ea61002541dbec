''' <summary>
''' A card system of a company (magnetic stripe or key card) and the reader/writer of its cards.
''' The company's systems are in ini\GGCardSystem.ini under the install path, section
''' [&lt;company&gt;]: eMagStripCard=&lt;device&gt;, eKeyCard=&lt;device&gt;, the address of the reader/writer
''' of its cards.
''' </summary>
Public Class GCardSystem
    Public Property Code As GDeclaration.ECardSystem
    Public Property CompanyCode As String = ""
    Public Property Device As String = ""
    Private mReaderReady As Boolean

    Public Function Find(ByVal CompanyCode As GBasic.GBString, ByVal Code As GDeclaration.ECardSystem) As Boolean
        Dim ini As New GBasic.GConfig
        ini.Init(GBasic.GBGlobal.GB.GPath & "\ini\GGCardSystem.ini")
        Dim device As String = ""
        If Not ini.ReadString(CompanyCode.Value, Code.ToString(), "", device) OrElse device = "" Then
            GBasic.GBGlobal.GB.Error.InitWithString("No card system", GBasic.GDeclaration.EErrorLevel.ELError, "GCardSystem", "Find", CompanyCode.Value & " " & Code.ToString(), "", 0, "")
            Return False
        End If
        Me.Code = Code
        Me.CompanyCode = CompanyCode.Value
        Me.Device = GBasicCS.GG7.LocalPath(device)
        Return True
    End Function

    ''' <summary>
    ''' Opens the reader/writer of the system's cards: it is there when its folder is.
    ''' </summary>
    Public Function InitReader() As Boolean
        mReaderReady = TicketDevices.CardReaderWriter.IsPresent(Device)
        If Not mReaderReady Then
            GBasic.GBGlobal.GB.Error.InitWithString("Card reader not found", GBasic.GDeclaration.EErrorLevel.ELError, "GCardSystem", "InitReader", Device, "", 0, "")
        End If
        Return mReaderReady
    End Function

    ''' <summary>
    ''' The data of the card on the reader; False when there is none.
    ''' </summary>
    Public Function ReadCard(ByRef Data As String) As Boolean
        Return TicketDevices.CardReaderWriter.Read(Device, Data)
    End Function

    ''' <summary>
    ''' Encodes the data on the card on the writer.
    ''' </summary>
    Public Function WriteCard(ByVal Data As String) As Boolean
        If Not mReaderReady AndAlso Not InitReader() Then Return False
        Return TicketDevices.CardReaderWriter.Write(Device, Data)
    End Function
End Class
