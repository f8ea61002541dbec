' Edits a limit record: a code, a label, a comment, and a grid of criteria that each have a
' criterion, a comparison and a value. On load, GCreate is set when the limit has no code, and the
' criteria rows are copied into the XTab array, which is bound to the List grid. Add, open and
' delete keep Limit.CriteriaList (1-based) and the XTab rows (0-based) in step, and they call
' UpdateContext to refresh which buttons are enabled. OK saves the limit and rewrites all its
' criteria inside one transaction.
Option Strict Off
Option Explicit On
Friend Class frmLimit
	Inherits System.Windows.Forms.Form
	
	'------------------------------------------------
	' frmLimit
	'------------------------------------------------
	' Created:  25/09/00
	' Modified:
	'------------------------------------------------
	' Identification relative au client
	
	Public Limit As GLimit
	
	''' <summary>
	''' Grid backing store with one row per criterion, indexed from 0, so row i matches CriteriaList
	''' item i + 1.
	''' </summary>
	Private XTab As New GUI.GXArray
	''' <summary>
	''' Row count shared by XTab and the grid. Every add and delete path updates it before touching
	''' XTab.
	''' </summary>
	Private nbList As Short

	''' <summary>
	''' Message indexes within this form's message domain, passed to FindMessage to fetch each
	''' caption.
	''' </summary>
	Private Enum EfrmLimit
		ETitle
		EfraIdentification
		ElblCode
		ElblLabel
		ENew
		EcmdAdd
		EcmdDelete
		ECCriteria
		ECVal
        EcmdOK
        EcmdCancel
        EcmdOpen
        EtabComment
        EtabParam
    End Enum
	
    ''' <summary>
    ''' Column indexes in XTab and the grid. NBCOL is the column count, so the last index is NBCOL -
    ''' 1.
    ''' </summary>
    Private Const CCRITERIA As Short = 0
    Private Const CCOMPARISON As Short = 1
    Private Const CVAL As Short = 2
    Private Const NBCOL As Short = 3

	''' <summary>
	''' True when the form opened with an empty limit code.
	''' </summary>
	Private GCreate As Boolean
	''' <summary>
	''' Set by any edit and cleared after a successful save. The close handler uses it to decide
	''' whether to ask the user.
	''' </summary>
	Private Modify As Boolean
	''' <summary>
	''' Cashier permission that gates every editing control and the close prompt.
	''' </summary>
	Private AllowUpd As Boolean
	
	
    ''' <summary>
    ''' Page indexes of the tab control.
    ''' </summary>
    Private Const TABPARAM As Short = 0
	Private Const TABCOMMENT As Short = 1
	
	Private Sub LoadMessage()
        ' Titre de la page

        Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLimit, EfrmLimit.ETitle) & " - " & IIf(Limit.Code.Value = "", GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLimit, EfrmLimit.ENew), Limit.Code.Value)
        fraIdentification.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLimit, EfrmLimit.EfraIdentification)
        lblCode.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLimit, EfrmLimit.ElblCode)
        lblLabel.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLimit, EfrmLimit.ElblLabel)

        cmdAdd.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLimit, EfrmLimit.EcmdAdd)
        cmdDelete.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLimit, EfrmLimit.EcmdDelete)

        List.Columns(CCRITERIA).Caption = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLimit, EfrmLimit.ECCriteria)
        List.Columns(CVAL).Caption = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLimit, EfrmLimit.ECVal)

        SSTab1.TabPages.Item(TABCOMMENT).Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLimit, EfrmLimit.EtabComment)
        SSTab1.TabPages.Item(TABPARAM).Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLimit, EfrmLimit.EtabParam)

        cmdOK.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLimit, EfrmLimit.EcmdOK)
        cmdCancel.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLimit, EfrmLimit.EcmdCancel)
        cmdOpen.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLimit, EfrmLimit.EcmdOpen)

        lblComment.Text = GGlobal.MMsg.GetGlobalMessage(GDeclaration.EGlobalMessage.EGMComment, False)
    End Sub
	
	Private Sub cmdOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOpen.Click
        ' The Bookmark is a 0-based grid row, so Bookmark 2 opens CriteriaList item 3. The row is
        ' only refilled when the criterion reports a change.
        If nbList > 0 Then
            Limit.CriteriaList(List.Bookmark + 1).Show()
            If Limit.CriteriaList(List.Bookmark + 1).Modified Then
                FillGridLine(CShort(List.Bookmark))
                List.Refresh()
                Modify = True
            End If
        End If
    End Sub
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		
		Me.Close()
	End Sub
	
	Private Sub CmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
        Dim K As Short

        ' Any runtime error jumps to the empty handler at L0, leaving the sub without refreshing
        ' the grid.
        On Error GoTo L0

        K = CShort(List.Bookmark)
        ' The count is lowered first so that List.Update is skipped when the last row is being
        ' removed.
        nbList = nbList - 1

        If nbList <> 0 Then List.Update()

        ' The list is 1-based and XTab is 0-based, so grid row K maps to list item K + 1.
        Limit.CriteriaList.Remove(K + 1)
        XTab.Delete(1, K)

        ' The selection moves to the previous row. Deleting row 3 selects row 2, and deleting row
        ' 0 keeps row 0.
        If nbList > 0 Then
            If K > 0 Then
                List.Bookmark = K - 1
            Else
                List.Bookmark = 0
            End If
        End If

        List.Refresh()
        UpdateContext()
        Modify = True

        Exit Sub
L0:

    End Sub
	
	Private Sub cmdAdd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAdd.Click
		
		' Nouveau critere
        Dim LimitCriteria As New GLimitCriteria
        ' A new criterion starts as the payment-type criterion, with its reference data already
        ' loaded.
        LimitCriteria.Criteria = GDeclaration.ERefCriteria.ERCPaymentType

        LimitCriteria.RefCriteria = New GRefCriteria
        LimitCriteria.RefCriteria.Find(GDeclaration.ERefCriteria.ERCPaymentType)

        LimitCriteria.Show()
		
        ' The criterion is kept only if its company code is non-empty after the dialog closes.
        ' Otherwise it is dropped, and neither the list nor the grid changes.
        If LimitCriteria.CompanyCode.Value <> "" Then
            Limit.CriteriaList.Add(LimitCriteria, Nothing, Nothing, Nothing)
            AddGridLine()

            UpdateContext()

            Modify = True
        End If
	End Sub
	
	Private Sub AddGridLine()
		
		' For the first row, XTab is sized to a single row with columns 0 to CVAL. Later rows are
		' inserted at the end: going from 2 to 3 rows inserts index 2.
		nbList = nbList + 1
		If nbList <> 1 Then
			List.Update()
			XTab.Insert(1, nbList - 1)
		Else
			XTab.Redim(0, nbList - 1, 0, CVAL)
		End If
        ' Fills and selects the new last row. It relies on the caller having already appended the
        ' matching list item.
        FillGridLine(CShort(nbList - 1))

        List.Bookmark = nbList - 1
        List.Refresh()
	End Sub
	
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		Dim inok As Boolean
		Dim i As Short
		
		' Pushes any pending grid edit before the values are saved.
		List.Update()
		
		' Each step runs only while inok stays True. The final flag is passed to EndTransaction,
		' so a failed step ends the transaction with failure.
		inok = GGlobal.MDB.BeginTransaction
		
		If inok = True Then
			Limit.Label.Value = txtLabel.Text
			Limit.Comment.Value = txtComment.Text
			' Company and code are only set when creating, because an existing limit keeps its
			' stored code.
			If GCreate Then
				Limit.CompanyCode.Value = GGlobal.GGEXPI.Company.Code.Value
				Limit.Code.Value = mskCode.Text
				inok = Limit.AddNew(False)
			Else
				inok = Limit.Update(False)
			End If
		End If
		
		' Suppression de tous les criteres
		If inok = True Then
			' Stored criteria are deleted and then re-added from the in-memory list, so the
			' database ends up matching exactly what the grid shows.
			inok = GGlobal.MLimitCriteria.DeleteAllCriteriaFromLimit(Limit, False)
		End If
		
		If inok = True Then
            For i = 1 To Limit.CriteriaList.Count
                ' Each criterion is stamped with the limit code before insert, which covers
                ' criteria added while the code was still being typed.
                Limit.CriteriaList.Item(i).Limit_Code.Value = Limit.Code.Value
                inok = GGlobal.MLimitCriteria.AddNew(Limit.CriteriaList.Item(i), False)
                If Not inok Then Exit For
            Next i
		End If
        GGlobal.MDB.EndTransaction(inok)
		If inok Then
			' Modify is cleared before Close so that the closing handler does not prompt after a
			' save.
			Modify = False
			Me.Close()
		Else
            GUI.GErrorMessage.Display(GGlobal.GGEXPI.Error, True, "", "", Nothing)
		End If
	End Sub
	
	Private Sub frmLimit_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim inok As Boolean
		
		nbList = 0
		inok = True
		
        ' An empty code means a new limit. This decides whether the editable code box or the
        ' read-only code label is shown.
        GCreate = (Limit.Code.Value = "")
		
		
        AllowUpd = GGlobal.GGEXPI.Cashier.Allow("SEUpdate")
		
        If GCreate Then
            lblCodeValue.Visible = False
        Else
            ' Existing criteria are loaded before LoadGrid, which sizes XTab from
            ' CriteriaList.Count.
            inok = Limit.GetAllCriteria()

            mskCode.Visible = False
            lblCodeValue.Text = Limit.Code.Value
            txtLabel.Text = Limit.Label.Value
            txtComment.Text = Limit.Comment.Value
        End If
		
        LoadGrid()
        LoadMessage()
        InitGrid()

        UpdateContext()

        ' The size the form opens at becomes its minimum size.
        MinimumSize = Size
        Modify = False

        ' A failed criteria load is reported, but the form still opens.
        If Not inok Then
            GUI.GErrorMessage.Display(GGlobal.GGEXPI.Error, True, "", "", Nothing)
        End If
	End Sub
	
	Private Sub InitGrid()
		
		GUI.GTDBGrid.SetFlatStyle(List)

        Dim MMessage As New GBasic.GMessage
		Dim okfind As Boolean
        Dim RefInfo As New GRefInfo
        Dim Vitem As C1.Win.C1TrueDBGrid.ValueItem


        ' XTab has already been sized by LoadGrid at this point.
        XTab.BindToGrid(List)

        ' Largeur des colonnes
        List.Splits(0).DisplayColumns(CVAL).AllowSizing = False

        List.Splits(0).DisplayColumns(CCRITERIA).Width = 220
        List.Splits(0).DisplayColumns(CCOMPARISON).Width = 23
        List.Splits(0).DisplayColumns(CVAL).Width = 100

        ' Remplissage des criteres de comparaison
        With List.Columns(CCOMPARISON)
            ' Each comparison code is stored as a string value and shown as its message text, so
            ' the cell displays the text for the code set by FillGridLine.
            .ValueItems.Translate = True
            .ValueItems.Validate = False
            .ValueItems.CycleOnClick = False
            .ValueItems.Presentation = C1.Win.C1TrueDBGrid.PresentationEnum.Normal
            okfind = GGlobal.MMessage.FindFirstMessage(GDeclaration.EGGEXPDomain.EGGEXPDComparison, MMessage)
            While okfind
                Vitem = New C1.Win.C1TrueDBGrid.ValueItem
                Vitem.Value = CStr(MMessage.Code)
                Vitem.DisplayValue = MMessage.Message

                .ValueItems.Values.Add(Vitem)
                okfind = GGlobal.MMessage.FindNextMessage(MMessage)
            End While
        End With

        ' Remplissage des valeurs initiales
        With List.Columns(CVAL)
            .ValueItems.Translate = True
            ' Values made of SYS_LIMIT followed by a message code are shown as that message's
            ' text.
            okfind = GGlobal.MMessage.FindFirstMessage(GDeclaration.EGGEXPDomain.EGGEXPDSystemLimit, MMessage)
            While okfind
                Vitem = New C1.Win.C1TrueDBGrid.ValueItem
                Vitem.Value = "SYS_LIMIT" & CStr(MMessage.Code)
                Vitem.DisplayValue = MMessage.Message

                .ValueItems.Values.Add(Vitem)
                okfind = GGlobal.MMessage.FindNextMessage(MMessage)
            End While
        End With

    End Sub
	
	Private Sub LoadGrid()
		Dim k As Short
		
		' Lecture de tous les criteres
		
        nbList = Limit.CriteriaList.Count
        ' Resizes XTab to the current list count, with columns 0 to NBCOL - 1.
        XTab.Redim(0, nbList - 1, 0, NBCOL - 1)
		
		For k = 1 To nbList
            FillGridLine(CShort(k - 1))
		Next k
	End Sub
	
	Private Sub FillGridLine(ByRef i As Short)

        ' Row i reads list item i + 1. The criterion column holds the display text, while the
        ' comparison column holds the numeric code that InitGrid translates.
        XTab.Value(i, CCRITERIA) = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDRefCriteria, Limit.CriteriaList.Item(i + 1).Criteria)
        XTab.Value(i, CCOMPARISON) = CLng(Limit.CriteriaList.Item(i + 1).Comparison)
        XTab.Value(i, CVAL) = Limit.CriteriaList.Item(i + 1).Val.Value
    End Sub
	
    Private Sub mskCode_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskCode.Change
        UpdateContext()
        Modify = True
    End Sub

    ''' <summary>
    ''' The comment does not affect whether the form is valid, so there is no UpdateContext call
    ''' here.
    ''' </summary>
    Private Sub txtComment_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtComment.TextChanged
		Modify = True
	End Sub
	
	Private Sub txtLabel_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtLabel.TextChanged
		UpdateContext()
		Modify = True
	End Sub
	
	Private Sub UpdateContext()
		
		Dim bOK As Boolean
		
        bOK = True
		
		
        ' The code is required only in create mode. The label is always required. OK also needs
        ' AllowUpd.
        bOK = bOK And GUIGUIGlobal_definst.GU.IsFieldValid(Not (GCreate And mskCode.Text = ""), lblCode)
		
        bOK = bOK And GUIGUIGlobal_definst.GU.IsFieldValid(txtLabel.Text <> "", lblLabel)
		
		'----- Boutons -----
		
        cmdOK.Enabled = bOK And AllowUpd
        ' Delete and Open need at least one row. All editing controls are turned off without the
        ' update permission.
        cmdDelete.Enabled = nbList > 0 And AllowUpd
        cmdAdd.Enabled = AllowUpd

        cmdOpen.Enabled = (nbList > 0) And AllowUpd
		
		'----- Texte libre -----
		
        txtLabel.Enabled = AllowUpd
		
		
        List.Enabled = AllowUpd

    End Sub
	
	Private Sub List_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles List.DoubleClick
        ' A double-click does the same as Open, but only when Open is currently enabled.
        If cmdOpen.Enabled Then cmdOpen_Click(cmdOpen, New System.EventArgs())
    End Sub
	
	Private Sub frmLimit_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
		' Unsaved edits prompt a question only for users allowed to update. Answering No cancels
		' the close.
		If Modify And AllowUpd Then
            If GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.Quest) = MsgBoxResult.No Then
                e.Cancel = True
                Exit Sub
            End If
		End If
		' After the close goes ahead, the form releases the criteria list, the limit and the grid
		' array.
		Limit.CriteriaList = Nothing
        Limit = Nothing

        XTab = Nothing

    End Sub
End Class
