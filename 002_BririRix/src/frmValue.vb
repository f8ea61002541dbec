' Lets the user pick one value for a limit criterion. The caller sets LimitCriteria before the
' form loads. On load, LoadList picks a source from the criterion's reference code: a message
' domain, an expansion of the Ticket table, or a company-filtered SQL query. Every entry goes
' through AddItemInList, which adds a formatted line to ListNotSorted and the raw code to ValList
' in step, and preselects the line whose code equals the current value. Search moves the selection
' to the next matching line, and OK copies the chosen raw code back into LimitCriteria.Val.Value
' before closing.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports GBasic
Imports GUI

Friend Class frmValue
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The caller must set this before the form loads, because LoadList, Formatlst and
    ''' AddItemInList all read RefCriteria and Val from it. OK writes the chosen code into
    ''' Val.Value, and Closed drops this reference, so the caller must keep its own reference to
    ''' read the result.
    ''' </summary>
    Public LimitCriteria As GLimitCriteria
    ''' <summary>
    ''' Holds the raw codes, one per list line, in the same order as ListNotSorted. It is indexed
    ''' from 1, so the list line at index n has its code at ValList(n + 1).
    ''' </summary>
    Private ValList As GCollectionString

    ''' <summary>
    ''' Message numbers in the frmValue domain, used to look up the form's captions.
    ''' </summary>
    Private Enum EfrmValue
        ETitle = 0
        EcmdOK = 1
        EcmdCancel = 2
        EcmdSearch = 3
        ElblSearch = 4
    End Enum

    ''' <summary>
    ''' Captions come from the message store, keyed by the frmValue domain and an EfrmValue number,
    ''' not from designer text.
    ''' </summary>
    Private Sub LoadMessage()
        cmdOK.Text = MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmValue, EfrmValue.EcmdOK)
        cmdCancel.Text = MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmValue, EfrmValue.EcmdCancel)
        cmdSearch.Text = MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmValue, EfrmValue.EcmdSearch)
        lblSearch.Text = MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmValue, EfrmValue.ElblSearch)
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        ' Closes without touching LimitCriteria.Val.Value, so the previous value stays.
        Me.Close()
    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        ' With no selection (index -1), the current value is kept and the form still closes.
        If ListNotSorted.SelectedIndex >= 0 Then
            ' The list index starts at 0 and ValList starts at 1, so the third line (index 2)
            ' reads ValList(3). The stored code is written back, not the padded display text. A
            ' validity-date line therefore stores 'SYS_LIMIT' plus its message code even though it
            ' shows only a label.
            LimitCriteria.Val.Value = ValList(ListNotSorted.SelectedIndex + 1)
        End If
        Me.Close()
    End Sub

    Private Sub cmdSearch_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSearch.Click
        Dim i As Short
        Dim FoundIdx As Short
        Dim Cpt As Byte
        Dim Trouve As Boolean

        ' An empty search text does nothing.
        If txtSearch.Text <> "" Then
            i = ListNotSorted.SelectedIndex
            ' With nothing selected, i is already -1. Resetting it here also makes a search from
            ' the last line, or in an empty list, start at index 0 instead of running a pass over
            ' no lines.
            If i = ListNotSorted.Items.Count - 1 Then
                i = -1
            End If
            Do 
                For FoundIdx = (i + 1) To (ListNotSorted.Items.Count - 1)
                    ' InStr returns the 1-based position of the match or 0, and under Option
                    ' Strict Off a non-zero position counts as True. The match runs against the
                    ' formatted text, so both the code and the label are searched.
                    If InStr(1, VB6.GetItemString(ListNotSorted, FoundIdx), txtSearch.Text, CompareMethod.Text) Then
                        Trouve = True
                        ' The match becomes the new selection, so the next click continues the
                        ' search from it.
                        ListNotSorted.SetSelected(FoundIdx, True)
                        Exit For
                    End If
                Next 
                Cpt = Cpt + 1
                ' Only a failed pass restarts from the top; a found match ends the loop through
                ' Trouve.
                If Not Trouve Then
                    i = -1
                End If
            Loop Until (Trouve Or Cpt = 2)
        End If
    End Sub

    Private Sub frmValue_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' The wait cursor covers the message and database reads done in LoadList.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        LoadMessage()
        LoadList()
        ' The size after loading becomes the minimum, so the user can enlarge the dialog but not
        ' shrink it below its layout.
        Me.MinimumSize = Me.Size
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    Private Sub frmValue_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        ' This releases only the form's own references; the LimitCriteria object, including any
        ' value set by OK, stays with the caller.
        LimitCriteria = Nothing
        ValList = Nothing
    End Sub

    ''' <summary>
    ''' Fills the list from one source chosen by the criterion's reference code. The message-domain
    ''' cases walk FindFirstMessage and FindNextMessage until no message is left, adding one line
    ''' per message. The Ticket case expands each row into one line per unit. The other listed
    ''' criteria run a query whose columns are aliased TCode and TLabel, so one shared loop reads
    ''' them. A criterion that matches no case adds nothing, because Trouve stays False.
    ''' </summary>
    Private Sub LoadList()
        Dim SQLQuery As String
        Dim rs As GMDBResultSet = Nothing
        Dim MCode As String
        Dim MLabel As String
        Dim NbrAffected As Integer
        Dim Code As String
        Dim MinMCode As Short
        Dim MaxMCode As Short
        Dim Trouve As Boolean
        Dim Msg As GMessage
        Dim CodeMess As Short
        Dim Label As String

        Msg = New GMessage
        ValList = New GCollectionString
        Select Case LimitCriteria.RefCriteria.Code
            Case GDeclaration.ERefCriteria.ERCClientCardType
                ' Client card types and contract types read GD's message store, and invoice payment
                ' kinds read GI's. The other message cases use MMessage.
                With UpgradeSupport.GDataGDGlobal_definst.GD.MMessage
                    CodeMess = 65
                    Trouve = .FindFirstMessage(CodeMess, Msg)
                    ' Each message's code is both stored and displayed, with its text as the
                    ' label. The loop ends when FindNextMessage returns False.
                    Do While Trouve
                        Code = Msg.Code
                        Label = Msg.Message
                        AddItemInList(Code, Code, Label)
                        Trouve = UpgradeSupport.GDataGDGlobal_definst.GD.MMessage.FindNextMessage(Msg)
                    Loop 
                End With
            Case GDeclaration.ERefCriteria.ERCEndValidityDate, GDeclaration.ERefCriteria.ERCStartValidityDate
                With MMessage
                    CodeMess = GDeclaration.EGGEXPDomain.EGGEXPDSystemLimit
                    Trouve = .FindFirstMessage(CodeMess, Msg)
                    Do While Trouve
                        ' Validity dates store 'SYS_LIMIT' followed by the message code and pass
                        ' an empty display code. Formatlst's padding is then stripped by LTrim, so
                        ' the line shows the message text alone.
                        MCode = "SYS_LIMIT" & CStr(Msg.Code)
                        MLabel = ""
                        Label = Msg.Message
                        AddItemInList(MCode, MLabel, Label)
                        Trouve = MMessage.FindNextMessage(Msg)
                    Loop 
                End With
            ' These three criteria share one message domain of boolean values.
            Case GDeclaration.ERefCriteria.ERCCCOrderEntry, GDeclaration.ERefCriteria.ERCBadgeHistoValid, GDeclaration.ERefCriteria.ERCSaleDeposit
                With MMessage
                    CodeMess = GDeclaration.EGGEXPDomain.EGGEXPDBooleanValue
                    Trouve = .FindFirstMessage(CodeMess, Msg)
                    Do While Trouve
                        Code = Msg.Code
                        Label = Msg.Message
                        AddItemInList(Code, Code, Label)
                        Trouve = MMessage.FindNextMessage(Msg)
                    Loop 
                End With
            Case GDeclaration.ERefCriteria.ERCSaleOperationType
                With MMessage
                    CodeMess = GDeclaration.EGGEXPDomain.EGGEXPDSaleOperationType
                    Trouve = .FindFirstMessage(CodeMess, Msg)
                    Do While Trouve
                        Code = Msg.Code
                        Label = Msg.Message
                        AddItemInList(Code, Code, Label)
                        Trouve = MMessage.FindNextMessage(Msg)
                    Loop 
                End With
            Case GDeclaration.ERefCriteria.ERCContractType
                With UpgradeSupport.GDataGDGlobal_definst.GD.MMessage
                    CodeMess = 60
                    Trouve = .FindFirstMessage(CodeMess, Msg)
                    Do While Trouve
                        Code = Msg.Code
                        Label = Msg.Message
                        AddItemInList(Code, Code, Label)
                        Trouve = UpgradeSupport.GDataGDGlobal_definst.GD.MMessage.FindNextMessage(Msg)
                    Loop 
                End With
            Case GDeclaration.ERefCriteria.ERCIPPType
                With UpgradeSupport.GInvoicingGIGlobal_definst.GI.MMessage
                    CodeMess = 12
                    Trouve = .FindFirstMessage(CodeMess, Msg)
                    Do While Trouve
                        Code = Msg.Code
                        Label = Msg.Message
                        AddItemInList(Code, Code, Label)
                        Trouve = UpgradeSupport.GInvoicingGIGlobal_definst.GI.MMessage.FindNextMessage(Msg)
                    Loop 
                End With
            Case GDeclaration.ERefCriteria.ERCTicket
                ' Code and label are trimmed in SQL so the unit suffix appended below follows the
                ' code text directly.
                SQLQuery = "SELECT ltrim(rtrim(Code)) as TCode,MinUnit,MaxUnit,ltrim(rtrim(label)) as TLabel"
                SQLQuery = SQLQuery & " FROM Ticket"
                SQLQuery = SQLQuery & " WHERE CompanyCode" & GGEXPI.Company.Code.VBtoSQLEgal & ""
                SQLQuery = SQLQuery & " ORDER BY Code"
                Trouve = UpgradeSupport.GDataGDGlobal_definst.GD.ExecuteQueryWithResultNoNbr(SQLQuery, rs)
                Do While Not rs.EOF
                    Code = rs.rdoColumns("TCode").Value
                    Label = rs.rdoColumns("TLabel").Value
                    MinMCode = rs.rdoColumns("MinUnit").Value
                    MaxMCode = rs.rdoColumns("MaxUnit").Value
                    ' Adds one entry per unit from MinUnit to MaxUnit inclusive, with the unit
                    ' padded to at least two digits. Example: Code 'SKI', MinUnit 1 and MaxUnit 3
                    ' give SKI01, SKI02 and SKI03, all with the ticket's label and with the same
                    ' text displayed and stored. A row whose MinUnit is greater than its MaxUnit
                    ' adds nothing.
                    Do While Not (MinMCode > MaxMCode)
                        MCode = Code & MinMCode.ToString("00")
                        MLabel = Code & MinMCode.ToString("00")
                        AddItemInList(MCode, MLabel, Label)
                        MinMCode = MinMCode + 1
                    Loop 
                    rs.MoveNext()
                Loop 
            Case Else
                ' Each branch only builds and runs a query and sets Trouve; reading the rows is
                ' shared below. Any new branch must therefore alias its columns TCode and TLabel.
                Select Case LimitCriteria.RefCriteria.Code
                    Case GDeclaration.ERefCriteria.ERCIPCode
                        SQLQuery = "SELECT LTRIM(RTRIM(Code)) AS TCode, '' AS TLabel"
                        SQLQuery = SQLQuery & " FROM Payment"
                        SQLQuery = SQLQuery & " WHERE CompanyCode" & GGEXPI.Company.Code.VBtoSQLEgal & ""
                        ' Payment codes sort first on their two leading characters, then on the
                        ' rest of the code wrapped by SQLConverter.GCLng for the invoicing base
                        ' type. The label column is empty, so each line shows only the code.
                        SQLQuery = SQLQuery & " ORDER BY left(ltrim(rtrim(Code)),2) ASC, "
                        SQLQuery = SQLQuery & UpgradeSupport.GBasicGBGlobal_definst.GB.SQLConverter.GCLng(UpgradeSupport.GInvoicingGIGlobal_definst.GI.BaseType, "right(ltrim(rtrim(Code)),len(ltrim(rtrim(Code)))-2)")
                        Trouve = UpgradeSupport.GInvoicingGIGlobal_definst.GI.ExecuteQueryWithResultNoNbr(SQLQuery, rs)
                    Case GDeclaration.ERefCriteria.ERCPriceGroup
                        SQLQuery = "SELECT ltrim(rtrim(Code)) AS TCode, ltrim(rtrim(Label)) AS TLabel"
                        SQLQuery = SQLQuery & " FROM PriceGroup"
                        SQLQuery = SQLQuery & " WHERE CompanyCode" & GGEXPI.Company.Code.VBtoSQLEgal & ""
                        ' Leaves out the reserved price group.
                        SQLQuery = SQLQuery & " AND Code" & UpgradeSupport.GDataGDGlobal_definst.GD.ReservedPriceGroup.VBtoSQLDiff
                        SQLQuery = SQLQuery & " ORDER BY Code"
                        Trouve = UpgradeSupport.GDataGDGlobal_definst.GD.ExecuteQueryWithResultNoNbr(SQLQuery, rs)
                    Case GDeclaration.ERefCriteria.ERCClientType
                        ' Client types repeat the code inside the label and are ordered by label
                        ' rather than by code.
                        SQLQuery = "SELECT LTRIM(RTRIM(Code)) AS TCode,Code+' '+Label AS TLabel"
                        SQLQuery = SQLQuery & " FROM InfoListItem"
                        SQLQuery = SQLQuery & " WHERE CompanyCode" & GGEXPI.Company.Code.VBtoSQLEgal & ""
                        SQLQuery = SQLQuery & " AND InfoList_Code" & New GBString(UpgradeSupport.GDataGDGlobal_definst.GD.GetSystemInfoList(CType(7, GData.GDeclaration.EInfoListType)).Code).VBtoSQLEgal()
                        SQLQuery = SQLQuery & " ORDER BY Label"
                        Trouve = UpgradeSupport.GDataGDGlobal_definst.GD.ExecuteQueryWithResultNoNbr(SQLQuery, rs)
                    Case GDeclaration.ERefCriteria.ERCContractCustomerType
                        SQLQuery = "SELECT ltrim(rtrim(Code)) as TCode,ltrim(rtrim(Label)) as TLabel"
                        SQLQuery = SQLQuery & " FROM InfoListItem"
                        SQLQuery = SQLQuery & " WHERE CompanyCode" & GGEXPI.Company.Code.VBtoSQLEgal & ""
                        SQLQuery = SQLQuery & " AND InfoList_Code" & New GBString(UpgradeSupport.GDataGDGlobal_definst.GD.GetSystemInfoList(CType(3, GData.GDeclaration.EInfoListType)).Code).VBtoSQLEgal()
                        SQLQuery = SQLQuery & " ORDER BY Code"
                        Trouve = UpgradeSupport.GDataGDGlobal_definst.GD.ExecuteQueryWithResultNoNbr(SQLQuery, rs)

                    Case GDeclaration.ERefCriteria.ERCTicketAcc
                        SQLQuery = "SELECT ltrim(rtrim(Code)) as TCode,ltrim(rtrim(Label)) as TLabel"
                        SQLQuery = SQLQuery & " FROM TGroup"
                        SQLQuery = SQLQuery & " WHERE CompanyCode" & GGEXPI.Company.Code.VBtoSQLEgal & ""
                        SQLQuery = SQLQuery & " AND GroupType_Code" & UpgradeSupport.GDataGDGlobal_definst.GD.GetGroupTypeCode(CType(0, GData.GDeclaration.EGroupTypeCode)).VBtoSQLEgal & ""
                        SQLQuery = SQLQuery & " ORDER BY Code"
                        Trouve = UpgradeSupport.GDataGDGlobal_definst.GD.ExecuteQueryWithResultNoNbr(SQLQuery, rs)

                    Case GDeclaration.ERefCriteria.ERCInvoicingGroup
                        SQLQuery = "SELECT ltrim(rtrim(Code)) as TCode,ltrim(rtrim(Label)) as TLabel"
                        SQLQuery = SQLQuery & " FROM TGroup"
                        SQLQuery = SQLQuery & " WHERE CompanyCode" & GGEXPI.Company.Code.VBtoSQLEgal & ""
                        SQLQuery = SQLQuery & " AND GroupType_Code" & UpgradeSupport.GDataGDGlobal_definst.GD.GetGroupTypeCode(CType(6, GData.GDeclaration.EGroupTypeCode)).VBtoSQLEgal & ""
                        SQLQuery = SQLQuery & " ORDER BY Code"
                        Trouve = UpgradeSupport.GDataGDGlobal_definst.GD.ExecuteQueryWithResultNoNbr(SQLQuery, rs)

                    Case GDeclaration.ERefCriteria.ERCTicketType
                        SQLQuery = "SELECT ltrim(rtrim(Code)) as TCode,ltrim(rtrim(Label)) as TLabel"
                        SQLQuery = SQLQuery & " FROM TGroup"
                        SQLQuery = SQLQuery & " WHERE CompanyCode" & GGEXPI.Company.Code.VBtoSQLEgal & ""
                        SQLQuery = SQLQuery & " AND GroupType_Code" & UpgradeSupport.GDataGDGlobal_definst.GD.GetGroupTypeCode(CType(3, GData.GDeclaration.EGroupTypeCode)).VBtoSQLEgal & ""
                        SQLQuery = SQLQuery & " ORDER BY Code"
                        Trouve = UpgradeSupport.GDataGDGlobal_definst.GD.ExecuteQueryWithResultNoNbr(SQLQuery, rs)

                    Case GDeclaration.ERefCriteria.ERCUser
                        SQLQuery = "SELECT ltrim(rtrim(Code)) as TCode,ltrim(rtrim(Name)) as TLabel"
                        SQLQuery = SQLQuery & " FROM Cashier"
                        SQLQuery = SQLQuery & " WHERE CompanyCode" & GGEXPI.Company.Code.VBtoSQLEgal & ""
                        SQLQuery = SQLQuery & " ORDER BY Code"
                        ' Unlike the other branches, this call also returns a row count into
                        ' NbrAffected.
                        Trouve = UpgradeSupport.GDataGDGlobal_definst.GD.ExecuteQueryWithResult(SQLQuery, rs, NbrAffected)
                    Case GDeclaration.ERefCriteria.ERCCashDeskModel
                        SQLQuery = "SELECT ltrim(rtrim(Code)) as TCode,ltrim(rtrim(Label)) as TLabel"
                        SQLQuery = SQLQuery & " FROM CashDeskModel"
                        SQLQuery = SQLQuery & " WHERE CompanyCode" & GGEXPI.Company.Code.VBtoSQLEgal & ""
                        SQLQuery = SQLQuery & " ORDER BY Code"
                        Trouve = UpgradeSupport.GDataGDGlobal_definst.GD.ExecuteQueryWithResultNoNbr(SQLQuery, rs)
                    Case GDeclaration.ERefCriteria.ERCCashDesk
                        SQLQuery = "SELECT ltrim(rtrim(Code)) as TCode,ltrim(rtrim(Label)) as TLabel"
                        SQLQuery = SQLQuery & " FROM CashDesk"
                        SQLQuery = SQLQuery & " WHERE CompanyCode" & GGEXPI.Company.Code.VBtoSQLEgal & ""
                        SQLQuery = SQLQuery & " ORDER BY Code"
                        Trouve = UpgradeSupport.GDataGDGlobal_definst.GD.ExecuteQueryWithResultNoNbr(SQLQuery, rs)
                    Case GDeclaration.ERefCriteria.ERCPaymentType
                        SQLQuery = "SELECT ltrim(rtrim(Code)) as TCode,ltrim(rtrim(Label)) as TLabel"
                        SQLQuery = SQLQuery & " FROM PaymentType"
                        ' Payment types are the only query here without a company filter.
                        SQLQuery = SQLQuery & " ORDER BY Code"
                        Trouve = UpgradeSupport.GDataGDGlobal_definst.GD.ExecuteQueryWithResultNoNbr(SQLQuery, rs)
                    Case GDeclaration.ERefCriteria.ERCContractCustomerCode
                        SQLQuery = "SELECT ltrim(rtrim(Code)) as TCode,ltrim(rtrim(Name)) as TLabel"
                        SQLQuery = SQLQuery & " FROM ContractCustomer "
                        SQLQuery = SQLQuery & " WHERE CompanyCode" & GGEXPI.Company.Code.VBtoSQLEgal & ""
                        SQLQuery = SQLQuery & " ORDER BY Code"
                        Trouve = UpgradeSupport.GDataGDGlobal_definst.GD.ExecuteQueryWithResultNoNbr(SQLQuery, rs)
                    Case GDeclaration.ERefCriteria.ERCMoreInfoCode
                        SQLQuery = "SELECT ltrim(rtrim(Code)) as TCode,ltrim(rtrim(Label)) as TLabel"
                        SQLQuery = SQLQuery & " FROM MoreInfo"
                        SQLQuery = SQLQuery & " WHERE CompanyCode" & GGEXPI.Company.Code.VBtoSQLEgal & ""
                        SQLQuery = SQLQuery & " ORDER BY Code"
                        Trouve = UpgradeSupport.GDataGDGlobal_definst.GD.ExecuteQueryWithResultNoNbr(SQLQuery, rs)
                End Select
                ' Rows are read only when the query call reported success.
                If Trouve Then
                    Do While Not rs.EOF
                        Code = rs.rdoColumns("tCode").Value
                        Label = rs.rdoColumns("tLabel").Value
                        AddItemInList(Code, Code, Label)
                        rs.MoveNext()
                    Loop 
                End If
        End Select

    End Sub
    ''' <summary>
    ''' Builds a display line: the code padded or cut to a fixed width, then two spaces, then the
    ''' label, with leading spaces removed. The width is 5, or 7 for tickets when long product codes
    ''' are on. Example: 'AB' and 'Adult' give 'AB' plus five spaces, then 'Adult'. A 6-character
    ''' code at width 5 loses its last character on screen, though ValList keeps it whole.
    ''' </summary>
    Private Function Formatlst(ByRef Code As String, ByRef Label As String) As String
        Dim MaxCodeSize As Integer = 5

        If LimitCriteria.RefCriteria.Code = GDeclaration.ERefCriteria.ERCTicket And UpgradeSupport.GDataGDGlobal_definst.GD.IsLongProductCode Then
            MaxCodeSize = 7
        End If
        Formatlst = LTrim(VB.Left(Code & Space(MaxCodeSize), MaxCodeSize) & "  " & Label)
    End Function

    Private Sub ListNotSorted_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ListNotSorted.SelectedIndexChanged
        ' OK is enabled whenever the list has lines, not only when one is selected; cmdOK_Click
        ' handles the case with no selection.
        cmdOK.Enabled = (ListNotSorted.Items.Count > 0)
    End Sub

    Private Sub ListNotSorted_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ListNotSorted.DoubleClick
        ' A double-click acts as OK, but only while OK is enabled.
        If cmdOK.Enabled Then
            cmdOK_Click(cmdOK, New System.EventArgs())
        End If
    End Sub

    Private Sub txtSearch_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtSearch.Enter
        If cmdSearch.Enabled Then
            ' While the search box has focus, Enter runs the search instead of confirming.
            AcceptButton = cmdSearch
        End If
    End Sub

    Private Sub txtSearch_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtSearch.Leave
        ' Once the search box loses focus, Enter confirms with OK again.
        AcceptButton = cmdOK
    End Sub

    ''' <summary>
    ''' This is the only place lines are added, so the display list and ValList always grow
    ''' together. Code is what gets stored and DisplayCode is what Formatlst shows, which lets
    ''' validity-date lines store a prefixed code while showing none.
    ''' </summary>
    Private Sub AddItemInList(ByRef Code As String, ByRef DisplayCode As String, ByRef Label As String)
        ListNotSorted.Items.Add(Formatlst(DisplayCode, Label))
        ValList.Add(Code)
        ' The line whose stored code equals the current value is selected as it is added, so the
        ' dialog opens on the existing choice. The comparison uses the stored code because the
        ' displayed text is padded and may be cut.
        If Code = LimitCriteria.Val.Value Then
            ListNotSorted.SetSelected(ListNotSorted.Items.Count - 1, True)
        End If
    End Sub
End Class
