Option Strict Off
Option Explicit On
Partial Friend Class frmVATBookList
	Inherits GGlobal.GAbstractFormList
	
	''' <summary>
	''' The values double as message numbers under screen 68 in LoadMessage, and EColCode and
	''' EColLabel also as grid column indexes, so renumbering changes captions and columns together.
	''' </summary>
	Private Enum ELabel
		EColCode = 0
		EColLabel = 1
		ETitle = 2
		EStatus
		ELOpen
		ELNew
		ELDelete
		ELClose
		EcmdAfficher
		EcmdGraphic
	End Enum
	
	'*************************************************************************************************
	'Ecran VATBookList
	'*************************************************************************************************
	'Les variables Globales à la Feuille
	Private MyForm As New GUI.GForm
	Private MyList As New GUI.GTDBGrid
	
	'Les variables de messages
	Private StatusMessage As String
	
	Public Sub New()
		
		MyBase.New(GetType(mdiVATBook))
		
		' Instanciation de la feuille
		InitializeComponent()
	End Sub
	
	Private Sub cmdAfficher_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdafficher.Click
		'**************************************************************************************************
		'Afficher le VATBook
		'**************************************************************************************************
		
		Call ShowMdi(GGlobal.EShowMdiAction.EDisplayReport)
	End Sub
	
	
	Private Sub cmdGraphic_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdGraphic.Click
		'**************************************************************************************************
		'Afficher le graphique correspondant à la situation
		'**************************************************************************************************
		
		Call ShowMdi(GGlobal.EShowMdiAction.EDisplayGraphic)
	End Sub
	
	
	Private Sub cmdOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOpen.Click
		Call ShowMdi(GGlobal.EShowMdiAction.ENone)
	End Sub
	
	
	Private Sub UpdateContext()
		'**************************************************************************************************
		'Mettre à jour le contexte de la liste en fonction de la sélection
		'**************************************************************************************************
		
		If TL.VisibleRows > 0 Then
			'Autorisations d'ouverture
			Me.cmdOpen.Enabled = True
			Me.cmdafficher.Enabled = True
			Me.cmdGraphic.Enabled = True
			
			'Autorisation de suppression
			If Me.IsOpen() Is Nothing Then
				Me.cmdDelete.Enabled = True
			Else
				Me.cmdDelete.Enabled = False
			End If
		Else
			Me.cmdGraphic.Enabled = False
			Me.cmdDelete.Enabled = False
			Me.cmdOpen.Enabled = False
			Me.cmdafficher.Enabled = False
		End If
	End Sub
	
	Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
		Call Close()
	End Sub
	
	Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
		'**************************************************************************************************
		'Suppression du VATBook
		'**************************************************************************************************
		
		Dim VATBook As GUIReport
		Dim bRet As Boolean
		
		Dim Label As New GBasic.GBString
		
		VATBook = New GUIReport
		
		bRet = True
		
		'Question: Etes vous sûr de vouloir supprimer ce VATBook
		If GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.EDelete) = MsgBoxResult.Yes Then
			Me.Cursor = Windows.Forms.Cursors.WaitCursor

			' The Code column, not the Label column, is the key FindReport searches by.
			Label.Value = Me.TL.Columns(ELabel.EColCode).Text
			
			'Trouver l'objet Report
			bRet = GGlobal.MGUIAccount.FindReport(GGlobal.UI.company.Code, GDeclaration.EReportType.ERTVATBook, Label, VATBook)
			
			'Supprimer le VATBook
			If bRet Then bRet = VATBook.Delete(True)
			
			' bRet is False if either the lookup or the deletion failed, and the delete is never
			' attempted without a found report.
			If Not bRet Then
				'Erreur lors de la suppression
				GUI.GErrorMessage.Display(UpgradeSupport.GDataGDGlobal_definst.GD.Error, True, "", "", Nothing)
			Else
				'Pour ne pas avoir de Current row invalide
				Call GGlobal.ChangeCurRows(EUIAccountDomain.EUIADVATBookList, Me.TL.Bookmark)
				
				' RefreshList restores the position stored for the list, so ChangeCurRows must run
				' first or the deleted row would be targeted.
				Call RefreshList
			End If
			
			Me.Cursor = Windows.Forms.Cursors.Default
		End If


        ' This runs even when the user answers No, so the buttons always match the current
        ' selection.
        UpdateContext()
	End Sub
	
	Private Sub frmVATBookList_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
		' The Static flag survives between activations of this instance, so the list loads only on
		' the first activation, not each time the window regains focus.
		Static bGotFocusOnce As Boolean
		
		If Not bGotFocusOnce Then
			bGotFocusOnce = True
			
			' Errors while loading are ignored so the cursor is always reset below.
			On Error Resume Next
			
			Me.Cursor = Windows.Forms.Cursors.WaitCursor
			
			Me.Refresh()
			
			' Remplir la liste des opérations
			Call RefreshList
			
			'Mettre à jour le contexte de la liste
			Call UpdateContext()
			
			'Giving the focus on the Open button for a better user friendlyness
			Me.cmdOpen.Focus()
			
			Me.Cursor = Windows.Forms.Cursors.Default
		End If
	End Sub
	
	Private Sub RefreshList()
		'**************************************************************************************************
		'Recharge la liste
		'**************************************************************************************************
		
		Me.MyList.Refresh()
		
		' Mettre le nombre de VATBook
		If Me.MyList.RowCount = -1 Then Me.MyList.RowCount = Me.CountReq
		
		'RowCount = 0 si il n'y a pas d'enregistrement
		Call GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, Me.MyList.RowCount & Space(1) & Me.StatusMessage)
		
		If Me.MyList.RowCount > 0 Then
			If GGlobal.GetCurRows(EUIAccountDomain.EUIADVATBookList) = vbNullString Then
				'Positionnement sur le premier enregistrement de la table
				Me.TL.MoveFirst()
			Else
			    ' This handler is armed only on this branch, so an error here goes to ErrPosition
			    ' and any earlier error is not caught.
			    On Error GoTo ErrPosition
                Me.TL.MoveRelative(0, CInt(GGlobal.GetCurRows(EUIAccountDomain.EUIADVATBookList)))
            End If
		End If
		
		Exit Sub
		
' If the saved bookmark can no longer be reached, the grid steps back one row instead of leaving
' the position undefined.
ErrPosition: 
		Me.TL.MovePrevious()
	End Sub
	
	Private Sub frmVATBookList_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		' Modifier keys live above bit 16 of KeyData: Shift+Delete gives 1, Ctrl+Delete gives 2,
		' so 0 means Delete alone.
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		If Shift = 0 And KeyCode = System.Windows.Forms.Keys.Delete Then
			If Me.cmdDelete.Enabled Then 
				Me.cmdDelete.PerformClick()
				KeyCode = 0
			End If
		End If
	End Sub
	
	Private Sub frmVATBookList_Deactivate(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Deactivate
		' Mémoriser le curseur courant
		Call GGlobal.SaveCurRows(EUIAccountDomain.EUIADVATBookList, Me.MyList.RowCount, TL.Bookmark)
		
		' The count belongs to this list only, so it is cleared when another window takes focus.
		Call GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, "")
	End Sub
	
	Private Sub frmVATBookList_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Me.MyForm.Frm = Me
		Me.MyForm.CenterScreen()
		
		'A mettre systématiquement
		Me.Cursor = Windows.Forms.Cursors.WaitCursor
		
		' Instanciation de la liste
		Me.MyList.List = Me.TDBGrid1
        ' TL and MyList.List point to the same grid from here on.
        Me.TL = Me.MyList.List

		Me.MyList.MultipleSelect = False
		
		' Fixer la requête
		Me.MyList.Req = Me.MakeReq
		
		' Initialisation de la présentation de la liste
		Call MyList.Init(GGlobal.UI.DSN, 2, 0.3)

		' These field names must match the columns selected in MakeReq.
		Me.TL.Columns(0).DataField = "Code"
		Me.TL.Columns(1).DataField = "Label"
		
		
		' A mettre juste avant la fin du chargement de la feuille
		Call LoadMessage
		
		'A mettre systématiquement
		Me.Cursor = Windows.Forms.Cursors.Default
	End Sub
	
	Private Sub LoadMessage()
		'***************************************************************************************************
		'Charge et affiche les messages
		'***************************************************************************************************
		
		Me.TL.Columns(ELabel.EColCode).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADVATBookList, ELabel.EColCode)
		Me.TL.Columns(ELabel.EColLabel).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADVATBookList, ELabel.EColLabel)
		Me.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADVATBookList, ELabel.ETitle)
		Me.StatusMessage = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADVATBookList, ELabel.EStatus)
		
		Me.cmdOpen.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADVATBookList, ELabel.ELOpen)
		Me.cmdDelete.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADVATBookList, ELabel.ELDelete)
		Me.cmdClose.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADVATBookList, ELabel.ELClose)
		Me.cmdafficher.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADVATBookList, ELabel.EcmdAfficher)
		Me.cmdGraphic.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADVATBookList, ELabel.EcmdGraphic)
	End Sub
	
	Private Function MakeReq() As String
		'**************************************************************************************************
		'Construit la requête de recherche utilisée pour remplir la liste
		'**************************************************************************************************
		
		Dim Req As String
		
		' The WHERE clause must stay identical to CountReq so the status count matches the rows
		' shown.
		Req = " SELECT Code, Label FROM Report" & " WHERE CompanyCode" & GGlobal.UI.company.Code.VBtoSQLEgal
		Req = Req & " AND RType=" & GDeclaration.EReportType.ERTVATBook
		Req = Req & " ORDER BY Code "
		
		MakeReq = Req
	End Function
	
	Private Function CountReq() As Integer
		'**************************************************************************************************
		'Renvoie le nombre de VATBook
		'**************************************************************************************************
		
		Dim rs As GBasic.GMDBResultSet
		Dim Req As String
		
		Dim NbRows As Integer
		
		Req = " SELECT COUNT(*) AS Nbr "
		Req = Req & " FROM Report "
		' Same filter as MakeReq.
		Req = Req & " WHERE CompanyCode" & GGlobal.UI.company.Code.VBtoSQLEgal
		Req = Req & " AND RType= " & GDeclaration.EReportType.ERTVATBook
		
		If GGlobal.MDB.ExecuteQueryWithResult(Req, rs, NbRows) Then
			CountReq = rs.rdoColumns("Nbr").Value
			Call rs.Close()
		Else
			' A failed query reports zero rows rather than raising.
			CountReq = 0
		End If
	End Function
	
	Private Sub frmVATBookList_Closing(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
		' Cancel is copied back unchanged, so closing is never blocked here.
		Dim Cancel As Short = eventArgs.Cancel
		' Mémorisation du curseur
		Call GGlobal.SaveCurRows(EUIAccountDomain.EUIADVATBookList, Me.MyList.RowCount, TL.Bookmark)
		
		eventArgs.Cancel = Cancel
	End Sub
	
	Private Sub frmVATBookList_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
		'A mettre systématiquement
		Call GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, "")
	End Sub
	
	Private Sub TDBGrid1_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TDBGrid1.DoubleClick
		' Open is disabled when the grid is empty, so a double-click then does nothing.
		If Me.cmdOpen.Enabled = True Then Me.cmdOpen.PerformClick()
	End Sub

    ''' <summary>
    ''' Button states follow the selected row.
    ''' </summary>
    Private Sub TDBGrid1_RowColChange1(ByVal sender As System.Object, ByVal e As C1.Win.C1TrueDBGrid.RowColChangeEventArgs) Handles TDBGrid1.RowColChange
        Me.UpdateContext()
    End Sub
End Class
