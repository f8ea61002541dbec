' Dialog for choosing one GRefInfo entry from AlphaRefInfos through three tabs: by domain (the
' label text before a hyphen), by data type, or the full list. The caller sets RefInfo and
' AlphaRefInfos before showing it, and Load fills every tab and preselects the entry whose Code
' matches RefInfo. RI carries the current choice: each result list's selection handler sets it and
' refreshes the comment labels, and switching tabs re-syncs the new tab to it. OK writes RI back
' into RefInfo, while frmLoaded keeps UpdateContext and the tab handler idle until Load has
' finished.
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Friend Class frmRefInfoList
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Entry supplied by the caller and read during Load, so it must be set beforehand; OK writes
    ''' the choice back into this same object.
    ''' </summary>
    Public RefInfo As GRefInfo
    ''' <summary>
    ''' Full entry list, 1-based, shown as is on the alphabetical tab and filtered for the other
    ''' two. It must be set before Load, and domain grouping expects entries sharing a domain to sit
    ''' next to each other.
    ''' </summary>
    Public AlphaRefInfos As GCollectionGRefInfo
    ''' <summary>
    ''' Message ids looked up in the form's own message domain for captions and the no-domain entry.
    ''' </summary>
    Private Enum EfrmRefInfoList
        ETitle = 0
        EcmdOK = 1
        EcmdCancel = 2
        EtabAlpha = 3
        EtabTypes = 4
        EcmdSearch = 5
        ElblSearch = 6
        EtabDomains = 7
        ENoDomain = 8
    End Enum

    ''' <summary>
    ''' Current selection, set by whichever result list changed last; OK and the comment labels read
    ''' it.
    ''' </summary>
    Private RI As GRefInfo
    ''' <summary>
    ''' Rebuilt on each filter change in the same order as its list box, so SelectedIndex + 1 gives
    ''' the entry.
    ''' </summary>
    Private TypesRefInfos As GCollectionGRefInfo
    Private DomainsRefInfos As GCollectionGRefInfo
    ''' <summary>
    ''' Tab page positions; the domains tab comes first.
    ''' </summary>
    Private Const TABDOMAINS As Short = 0
    Private Const TABALPHA As Short = 2
    Private Const TABTYPES As Short = 1
    ''' <summary>
    ''' False while Load runs, so the list events it triggers skip UpdateContext and the tab
    ''' re-sync.
    ''' </summary>
    Private frmLoaded As Boolean

    Private Sub LoadMessage()
        Me.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmRefInfoList, EfrmRefInfoList.ETitle)
        Me.SSTab.TabPages.Item(TABALPHA).Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmRefInfoList, EfrmRefInfoList.EtabAlpha)
        Me.SSTab.TabPages.Item(TABTYPES).Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmRefInfoList, EfrmRefInfoList.EtabTypes)
        Me.SSTab.TabPages.Item(TABDOMAINS).Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmRefInfoList, EfrmRefInfoList.EtabDomains)
        Me.cmdOK.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmRefInfoList, EfrmRefInfoList.EcmdOK)
        Me.cmdCancel.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmRefInfoList, EfrmRefInfoList.EcmdCancel)
        Me.cmdSearch.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmRefInfoList, EfrmRefInfoList.EcmdSearch)
        Me.lblSearch.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmRefInfoList, EfrmRefInfoList.ElblSearch)
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        ' The result goes back through RefInfo itself: Find is called with the chosen code and the
        ' label is copied across.
        Me.RefInfo.Find(Me.RI.Code)
        Me.RefInfo.Label = Me.RI.Label
        Me.Close()
    End Sub

    Private Sub frmRefInfoList_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Me.frmLoaded = False
        Me.LoadMessage()
        ' RI must hold the incoming entry before the lists load, because LoadRefInfoTypes picks
        ' its default row by RI.Code.
        Me.RI = Me.RefInfo
        Me.LoadLstAlpha()
        Me.LoadLstTypes()
        ' Runs last because its loop sets RI back to the entry matching RefInfo.Code, after the
        ' types load may have moved RI to the first entry of the first type.
        Me.LoadLstDomains()
        Me.frmLoaded = True
        ' The form's starting size becomes the smallest allowed.
        Me.MinimumSize = Me.Size
        ' First effective run, now that frmLoaded is set, to enable OK and Search for the opening
        ' tab.
        Me.UpdateContext()
    End Sub

    ''' <summary>
    ''' Cancel and the close box leave RefInfo untouched, so the caller's object keeps its previous
    ''' value. The lists keep their collections: a list raises the selection of the double-click
    ''' that closed the window after the close.
    ''' </summary>
    Private Sub frmRefInfoList_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Closed
        Me.RefInfo = Nothing
        Me.RI = Nothing
    End Sub

    Private Sub LoadLstTypes()
        Me.lstTypes.Items.Clear()
        Me.lstTypes.Items.Add(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDDataType, GDeclaration.EDataType.EDTText))
        Me.lstTypes.Items.Add(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDDataType, GDeclaration.EDataType.EDTNum))
        Me.lstTypes.Items.Add(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDDataType, GDeclaration.EDataType.EDTDate))
        Me.lstTypes.Items.Add(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDDataType, GDeclaration.EDataType.EDTSign))
        Me.lstTypes.Items.Add(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDDataType, GDeclaration.EDataType.EDTAmount))
        Me.lstTypes.Items.Add(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDDataType, GDeclaration.EDataType.EDTBoolean))
        ' Row position doubles as the DataType value in LoadRefInfoTypes and the tab handler, so
        ' the rows must follow the EDataType values in order. Selecting row 0 raises
        ' lstTypes_SelectedIndexChanged, which builds the types result list.
        Me.lstTypes.SetSelected(0, True)
    End Sub

    Private Sub LoadLstDomains()
        Dim Domain As String
        Dim LastDomain As String = ""
        Dim DefItemIndex As Short
        Dim i As Short
        Me.DomainsRefInfos = New GCollectionGRefInfo
        Me.lstDomains.Items.Clear()
        'No Domain
        Me.lstDomains.Items.Add(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmRefInfoList, EfrmRefInfoList.ENoDomain))
        ' A domain is added only when it differs from the previous entry's, so duplicates are
        ' skipped only when adjacent.
        For i = 1 To Me.AlphaRefInfos.Count
            Domain = Me.GetDomain(Me.AlphaRefInfos.Item(i).Label)
            If Domain <> LastDomain And Domain <> "" Then
                Me.lstDomains.Items.Add(Domain)
            End If
            If Me.AlphaRefInfos.Item(i).Code = Me.RefInfo.Code Then
                ' Count - 1 is the row of this entry's domain, added just now or by an earlier
                ' entry with the same domain; no domain means row 0. DefItemIndex stays 0 if no
                ' entry matches.
                DefItemIndex = VB.IIf(Domain = "", 0, Me.lstDomains.Items.Count - 1)
                Me.RI = Me.AlphaRefInfos.Item(i)
            End If
            LastDomain = Domain
        Next i
        ' The list was just cleared, so this raises lstDomains_SelectedIndexChanged, which fills
        ' DomainsRefInfos and the domain result list.
        Me.lstDomains.SetSelected(DefItemIndex, True)
    End Sub

    Private Sub LoadLstAlpha()
        Dim RefInfo As GRefInfo
        Dim i As Short
        Me.lstAlpha.Items.Clear()
        For i = 1 To Me.AlphaRefInfos.Count
            Me.lstAlpha.Items.Add(Me.AlphaRefInfos.Item(i).Label)
        Next i
        ' List rows are 0-based and the collection 1-based, hence i + 1. Selecting the match
        ' raises lstAlpha_SelectedIndexChanged, which sets RI; with no match nothing is selected
        ' and RI keeps the incoming entry.
        For i = 0 To Me.lstAlpha.Items.Count - 1
            If Me.AlphaRefInfos.Item(i + 1).Code = Me.RefInfo.Code Then
                RefInfo = Me.AlphaRefInfos.Item(i + 1)
                Me.lstAlpha.SetSelected(i, True)
                Exit For
            End If
        Next i
    End Sub

    Private Sub lstAlpha_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstAlpha.SelectedIndexChanged
        ' Relies on the list rows mirroring AlphaRefInfos one to one.
        Me.RI = Me.AlphaRefInfos.Item(Me.lstAlpha.SelectedIndex + 1)
        Me.RefreshRefInfoComment()
    End Sub

    Private Sub lstRefInfoDomains_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstRefInfoDomains.SelectedIndexChanged
        Me.RI = Me.DomainsRefInfos.Item(Me.lstRefInfoDomains.SelectedIndex + 1)
        Me.RefreshRefInfoComment()
    End Sub

    Private Sub lstRefInfoTypes_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstRefInfoTypes.SelectedIndexChanged
        Me.RI = Me.TypesRefInfos.Item(Me.lstRefInfoTypes.SelectedIndex + 1)
        Me.RefreshRefInfoComment()
    End Sub

    Private Sub lstAlpha_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstAlpha.DoubleClick
        ' Double-click acts as OK only while OK is enabled, that is while the current tab's result
        ' list has rows.
        If Me.cmdOK.Enabled Then Me.cmdOK_Click(Me.cmdOK, New System.EventArgs())
    End Sub

    Private Sub lstRefInfoTypes_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstRefInfoTypes.DoubleClick
        If Me.cmdOK.Enabled Then Me.cmdOK_Click(Me.cmdOK, New System.EventArgs())
    End Sub

    Private Sub lstRefInfoDomains_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstRefInfoDomains.DoubleClick
        If Me.cmdOK.Enabled Then Me.cmdOK_Click(Me.cmdOK, New System.EventArgs())
    End Sub

    Private Sub lstDomains_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstDomains.SelectedIndexChanged
        Me.LoadRefInfoDomains()
        Me.UpdateContext()
    End Sub

    Private Sub lstTypes_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstTypes.SelectedIndexChanged
        Me.LoadRefInfoTypes()
        Me.UpdateContext()
    End Sub

    Private Sub LoadRefInfoTypes()
        Dim ListIndex As Short
        Dim RefInfoIndex As Short
        Dim i As Short
        ListIndex = Me.lstTypes.SelectedIndex
        Me.lstRefInfoTypes.Items.Clear()
        Me.TypesRefInfos = New GCollectionGRefInfo
        For i = 1 To Me.AlphaRefInfos.Count
            ' The selected row position of lstTypes is compared directly with DataType.
            If Me.AlphaRefInfos.Item(i).DataType = ListIndex Then
                Me.lstRefInfoTypes.Items.Add(Me.AlphaRefInfos.Item(i).Label)
                Me.TypesRefInfos.Add((Me.AlphaRefInfos.Item(i)))
                ' Only a row matching RI is remembered; otherwise row 0 is selected, and its
                ' selection event moves RI to the first entry of that type.
                If Me.AlphaRefInfos.Item(i).Code = Me.RI.Code Then
                    RefInfoIndex = Me.lstRefInfoTypes.Items.Count - 1
                End If
            End If
        Next i
        If Me.lstRefInfoTypes.Items.Count > 0 Then
            Me.lstRefInfoTypes.SetSelected(RefInfoIndex, True)
        End If
    End Sub

    Private Sub SSTab_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SSTab.SelectedIndexChanged
        Static PreviousIndexCommandButton As Short = Me.SSTab.SelectedIndex
        Dim i As Short
        Dim Domain As String
        Dim FormPrecedent As Boolean
        FormPrecedent = Me.frmLoaded
        ' Tab changes raised while the form is loading are ignored.
        If Not FormPrecedent Then Exit Sub
        Select Case Me.SSTab.SelectedIndex
            Case TABTYPES
                ' SetSelected raises no event when the row is already selected, so the handler is
                ' also called directly to rebuild the result list around RI.
                Me.lstTypes.SetSelected(Me.RI.DataType, True)
                Me.lstTypes_SelectedIndexChanged(Me.lstTypes, New System.EventArgs())
            Case TABALPHA
                For i = 0 To Me.lstAlpha.Items.Count - 1
                    ' Matches by label, so with duplicate labels the first row wins.
                    If VB6.GetItemString(Me.lstAlpha, i) = Me.RI.Label Then
                        Me.lstAlpha.SetSelected(i, True)
                        Exit For
                    End If
                Next i
            Case TABDOMAINS
                Domain = Me.GetDomain((Me.RI.Label))
                ' An entry without a domain is listed under row 0, the no-domain entry.
                If Domain = "" Then
                    Me.lstDomains.SetSelected(0, True)
                Else
                    For i = 0 To Me.lstDomains.Items.Count - 1
                        If VB6.GetItemString(Me.lstDomains, i) = Domain Then
                            Me.lstDomains.SetSelected(i, True)
                            Exit For
                        End If
                    Next i
                End If
                Me.lstDomains_SelectedIndexChanged(Me.lstDomains, New System.EventArgs())
        End Select
        Me.UpdateContext()
        PreviousIndexCommandButton = Me.SSTab.SelectedIndex
    End Sub

    Private Sub UpdateContext()
        Dim Nbr As Short
        Dim FormPrecedent As Boolean
        FormPrecedent = Me.frmLoaded
        If Not FormPrecedent Then Exit Sub
        Select Case Me.SSTab.SelectedIndex
            Case TABTYPES
                Nbr = Me.lstRefInfoTypes.Items.Count
            Case TABALPHA
                Nbr = Me.lstAlpha.Items.Count
            Case TABDOMAINS
                Nbr = Me.lstRefInfoDomains.Items.Count
        End Select
        ' Nbr stays 0 for any other tab index, which disables both buttons.
        Me.cmdOK.Enabled = Nbr > 0
        Me.cmdSearch.Enabled = Nbr > 0
    End Sub

    Private Sub cmdSearch_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSearch.Click
        Dim lst As System.Windows.Forms.ListBox = Nothing
        Dim Deb As Short
        Dim i As Short
        Dim Tent As Byte
        Dim Trouve As Boolean
        If Me.txtSearch.Text = "" Then Exit Sub
        Select Case Me.SSTab.SelectedIndex
            Case TABALPHA
                lst = Me.lstAlpha
            Case TABTYPES
                lst = Me.lstRefInfoTypes
            Case TABDOMAINS
                lst = Me.lstRefInfoDomains
        End Select
        ' Search starts after the selected row; from the last row, or with nothing selected (-1),
        ' it starts at the top.
        Deb = lst.SelectedIndex
        If Deb = lst.Items.Count - 1 Then Deb = -1
        ' At most two passes: after a miss the second scans the whole list. With 5 rows, row 2
        ' selected and the only match at row 1, pass one checks rows 3 to 4, pass two finds row 1.
        Do
            For i = Deb + 1 To lst.Items.Count - 1
                ' Case-insensitive substring match; selecting the hit raises the list's handler,
                ' which updates RI.
                If InStr(1, VB6.GetItemString(lst, i), Me.txtSearch.Text, CompareMethod.Text) <> 0 Then
                    Trouve = True
                    lst.SetSelected(i, True)
                    Exit For
                End If
            Next i
            Tent = Tent + 1
            If Not Trouve Then Deb = -1
        Loop Until Trouve Or Tent = 2
    End Sub

    Private Sub txtSearch_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtSearch.TextChanged
        Me.UpdateContext()
    End Sub

    Private Sub txtSearch_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtSearch.Enter
        Me.UpdateContext()
        ' While the search box has focus, Enter runs the search instead of OK.
        If Me.cmdSearch.Enabled Then Me.AcceptButton = Me.cmdSearch
    End Sub

    Private Sub txtSearch_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtSearch.Leave
        ' Once the search box loses focus, Enter confirms with OK again.
        Me.AcceptButton = Me.cmdOK
    End Sub


    Private Sub RefreshRefInfoComment()
        ' All three tabs get the same comment, keyed by RI.Code, so whichever tab is shown next
        ' already matches RI.
        Me.lblRefInfoCommentAlpha.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDRefInfoComment, Me.RI.Code)
        Me.lblRefInfoCommentTypes.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDRefInfoComment, Me.RI.Code)
        Me.lblRefInfoCommentDomains.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDRefInfoComment, Me.RI.Code)
    End Sub

    Private Function GetDomain(ByRef Label As String) As String
        Dim Obj As String = ""
        Dim Tag As String = ""
        Dim GBstring As New GBasic.GBString
        GBstring.Value = Label
        GBstring.Separate("-", Obj, Tag, CompareMethod.Binary)
        ' A label with nothing after the separator has no domain; otherwise the domain is the
        ' trimmed text before it.
        GetDomain = VB.IIf(Tag = "", "", VB.Trim(Obj))
    End Function

    Private Sub LoadRefInfoDomains()
        Dim RefInfoIndex As Short
        Dim i As Short
        Dim Domain As String
        Me.lstRefInfoDomains.Items.Clear()
        Me.DomainsRefInfos = New GCollectionGRefInfo
        For i = 1 To Me.AlphaRefInfos.Count
            Domain = Me.GetDomain((Me.AlphaRefInfos.Item(i).Label))
            ' Row 0 is the no-domain entry and gathers labels with an empty domain; other rows
            ' match on their text.
            If (Me.lstDomains.SelectedIndex = 0 And Domain = "") Or Domain = VB6.GetItemString(Me.lstDomains, Me.lstDomains.SelectedIndex) Then
                Me.lstRefInfoDomains.Items.Add(AlphaRefInfos.Item(i).Label)
                Me.DomainsRefInfos.Add((Me.AlphaRefInfos.Item(i)))
                ' If RI is not in this domain, row 0 is selected instead and its selection event
                ' moves RI to the domain's first entry.
                If Me.AlphaRefInfos.Item(i).Code = Me.RI.Code Then
                    RefInfoIndex = Me.lstRefInfoDomains.Items.Count - 1
                End If
            End If
        Next i
        ' An empty result list gets no selection, so RI keeps its value and UpdateContext disables
        ' OK.
        If Me.lstRefInfoDomains.Items.Count > 0 Then
            Me.lstRefInfoDomains.SetSelected(RefInfoIndex, True)
        End If
    End Sub

End Class
