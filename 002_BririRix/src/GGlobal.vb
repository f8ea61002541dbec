' Holds the library's shared state and helper functions. Module-level fields keep the managers,
' databases, configuration and trace files that the GBririRix constructor creates, and other
' classes use them without qualification. The helpers convert values between Visual Basic and SQL
' text, build error text from the current GBririRix's Error, pick the export worker for an export
' type and look up ski-control data through the GSDControl library. Functions that read GGEXPI or
' MMessage need a constructed GBririRix, and those that use MMessage also need Init to have
' configured it.
Imports GUIGeski.GeskiGlobal
Imports GUIGeski
Imports GUI.GUIGlobal
Imports GAccount
Imports GInvoicing
Imports GData

Imports GData.GCashier
Imports GBasic.GDeclaration.EDBDriverType
Imports GBasic
Imports GSDControl


''' <summary>
''' Shared state of the library, filled by the GBririRix constructor.
''' </summary>
Module GGlobal
    '***
    ' Application Constant
    '***
    Public Const SYS_ACC_COM As String = "SYS_ACC_COM"
    Public Const SYS_ACC_BED As String = "SYS_ACC_BED"
    Public Const DEFAULT_VALUE As String = "<DEFAULT>"


    ''' <summary>
    ''' These three are also replaced by the GBririRix constructor.
    ''' </summary>
    Public MLimit As New GMLimit
    Public MLimitCriteria As New GMLimitCriteria
    Public MNumCounter As New GMNumCounter


    ''' <summary>
    ''' Marker text that stands for a carriage return and line feed pair in stored values.
    ''' </summary>
    Private Const CRLF = "<CRLF>"
    Public RefUnitList As GCollectionGBDouble
    Public MMsg As New GMMsg

    ''' <summary>
    ''' A value that is exactly one pipe character becomes the SQL expression Chr(124), the pipe's
    ''' character code, instead of going through VBtoSQL. Any other value, including a longer one
    ''' that contains a pipe, is converted by VBtoSQL.
    ''' </summary>
    Public Function VBToSQLWithPipe(ByRef s As GBasic.GBString) As String

        If s.Value = "|" Then
            VBToSQLWithPipe = "Chr(124)"
        Else
            VBToSQLWithPipe = s.VBtoSQL
        End If


    End Function
    ''' <summary>
    ''' A database null becomes an empty string. Any other value is converted to String as it is, so
    ''' surrounding spaces are kept.
    ''' </summary>
    Public Function SQLToVBWithoutTrim(ByVal SQLValue As Object) As String
        If IsDBNull(SQLValue) Then
            SQLToVBWithoutTrim = ""
        Else
            SQLToVBWithoutTrim = SQLValue
        End If
    End Function
    ''' <summary>
    ''' An empty string gives the SQL literal NULL. Otherwise the text is parsed by CDbl under the
    ''' current culture and formatted by GBDouble.VBtoSQL, so text that is not a number raises an
    ''' invalid-cast exception.
    ''' </summary>
    Public Function DblVBToSQL(ByRef s As String) As String
        Dim dVBDouble As New GBasic.GBDouble



        If s = "" Then
            DblVBToSQL = "NULL"
        Else
            dVBDouble.Value = CDbl(s)
            DblVBToSQL = dVBDouble.VBtoSQL
        End If
    End Function
    ''' <summary>
    ''' The text of a start-up failure. It is not read from the message database, which may be the
    ''' one that failed to open.
    ''' </summary>
    Public Function MessageForInit(ByVal Message As GDeclaration.EInitMessages) As String
        Select Case Message
            Case GDeclaration.EInitMessages.EIM_Message
                MessageForInit = "Cannot open the messages of"
            Case Else
                MessageForInit = "Cannot open the database"
        End Select
    End Function
    ''' <summary>
    ''' Turns the marker &lt;CRLF&gt;, in any letter case, into a real line break and returns any
    ''' other text unchanged. CrlfToVB does the reverse, but only for text that is exactly one line
    ''' break.
    ''' </summary>
    Public Function VBToCrlf(ByRef s As String) As String
        VBToCrlf = IIf(UCase(s) = CRLF, vbCrLf, s)
    End Function
    Public Function CrlfToVB(ByRef s As String) As String
        CrlfToVB = IIf(s = vbCrLf, CRLF, s)
    End Function
    ''' <summary>
    ''' Starts with the no-error or error message depending on the level, followed by the error
    ''' text. It then appends only the parts that are set, each as ", label:value". For example,
    ''' with only Class and Method filled, the result is the first line, ": " and the message, then
    ''' the class part and the method part.
    ''' </summary>
    Public Function ErrMessage() As String

        ' First line of the error message

        If GGEXPI.Error.Level = GBasic.GDeclaration.EErrorLevel.EEL_NoError Then
            ErrMessage = MMessage.FindMessage(EGGEXPDomain.EGGEXPDTrace, 10) '  No error
        Else
            ErrMessage = MMessage.FindMessage(EGGEXPDomain.EGGEXPDTrace, 11) '  Error
        End If

        ErrMessage = ErrMessage & ": " & GGEXPI.Error.message.Message

        If GGEXPI.Error.Info <> "" Then ErrMessage = ErrMessage & ", " & MMessage.FindMessage(EGGEXPDomain.EGGEXPDTrace, 15) & ":" & GGEXPI.Error.Info
        If GGEXPI.Error.Class <> "" Then ErrMessage = ErrMessage & ", " & MMessage.FindMessage(EGGEXPDomain.EGGEXPDTrace, ETraceMessage.ETMClass) & ":" & GGEXPI.Error.Class
        If GGEXPI.Error.Method <> "" Then ErrMessage = ErrMessage & ", " & MMessage.FindMessage(EGGEXPDomain.EGGEXPDTrace, ETraceMessage.ETMMethod) & ":" & GGEXPI.Error.Method
        ' The number is appended with a fixed label rather than one from the message table.
        If GGEXPI.Error.ErrNumber <> 0 Then ErrMessage = ErrMessage & ", N°:" & GGEXPI.Error.ErrNumber
        If GGEXPI.Error.System <> "" Then ErrMessage = ErrMessage & ", " & MMessage.FindMessage(EGGEXPDomain.EGGEXPDTrace, 14) & ":" & GGEXPI.Error.System

    End Function

    ''' <summary>
    ''' Always returns True. Free-time ticket exports get their own worker, and every other export
    ''' type gets the standard one.
    ''' </summary>
    Public Function GetWorker(ByRef TypeExp As GDeclaration.EExportType, ByRef worker As GWTInterface) As Boolean
        Select Case TypeExp
            Case GDeclaration.EExportType.EEFreeTimeTickets
                worker = New GWTFreeTimeTickets
            Case Else
                worker = New GWTStandard
        End Select
        Return True
    End Function
    ''' <summary>
    ''' The lookup key is the ticket code followed by the usage number, so ticket "ABC" with usage 2
    ''' searches for "ABC2". On failure the error is recorded at the no-error level with the key as
    ''' its info, False is returned and SDCustomerType keeps its old value.
    ''' </summary>
    Public Function GetSDCustomerType(ByRef TicketCode As String, ByRef Usage As Short, ByRef SDCustomerType As GBasic.GBString) As Boolean
        Dim BSdKey As New GBasic.GBString
        Dim SDResult As GFindControlDataSki370Answer = Nothing
        BSdKey.Value = TicketCode & CStr(Usage)
        GetSDCustomerType = GSDControlGSDGlobal_definst.GGSDC.FindControlDataFromG7(GGEXPI.Company.Code, BSdKey, Nothing, Nothing, Nothing, Nothing, SDResult)
        If GetSDCustomerType Then ' for the Ski370
            SDCustomerType.Value = SDResult.ACSkiCustomerType.SDInternalRef
        Else

            GGEXPI.Error.InitWithString(MMsg.GetGlobalErrMessage(GDeclaration.ERunGlobalErrMsg.ERGEMSDCustomerTypeNotFound, True), GBasic.GDeclaration.EErrorLevel.EEL_NoError, "GGlobal", "GetSDCustomerType", TicketCode & CStr(Usage), "", 0, "")
        End If

    End Function
    ''' <summary>
    ''' Uses the same key and failure handling as GetSDCustomerType but reads the validity reference
    ''' instead.
    ''' </summary>
    Public Function GetSDValidity(ByRef TicketCode As String, ByRef Usage As Short, ByRef SDValidity As GBasic.GBString) As Boolean
        Dim BSdKey As New GBasic.GBString
        Dim SDResult As GFindControlDataSki370Answer = Nothing
        BSdKey.Value = TicketCode & CStr(Usage)
        GetSDValidity = GSDControlGSDGlobal_definst.GGSDC.FindControlDataFromG7(GGEXPI.Company.Code, BSdKey, Nothing, Nothing, Nothing, Nothing, SDResult)
        If GetSDValidity Then ' for the Ski370
            SDValidity.Value = SDResult.ACSkiValidity.SDInternalRef
        Else
            GGEXPI.Error.InitWithString(MMsg.GetGlobalErrMessage(GDeclaration.ERunGlobalErrMsg.ERGEMSDValidityNotFound, True), GBasic.GDeclaration.EErrorLevel.EEL_NoError, "GGlobal", "GetSDValidity", TicketCode & CStr(Usage), "", 0, "")
        End If

    End Function
    Public InitOK As Boolean
    Public MMessage As GMMessage
    Public Config As GConfig
    Public MDB As GMDB
    Public WMDB As GMDB
    ''' <summary>
    ''' The GBririRix constructed most recently. ErrMessage and the ski-control lookups read its
    ''' Error and Company.
    ''' </summary>
    Public GGEXPI As GBririRix
    Public Automatic As Boolean
    Public MBatch As GMBatch
    Public MExport As GMExport
    Public MTableExp As GMTableExp
    Public MRefInfo As GMRefInfo
    Public MRefCriteria As GMRefCriteria
    Public MLine As GMLine
    Public MColExp As GMColExp
    Public MTranslation As GMTranslation
    Public MTranslationItem As GMTranslationItem

    Public BatchFile As GFileExp
    Public TraceFile As GFileExp
    Public SummaryFile As GFileExp

End Module
