Option Strict Off
Option Explicit On

Imports GBasic
Imports GSale
Imports GUI
Imports GXMask
Imports GAccount
Imports GReport
Imports C1.Win.C1TrueDBGrid
Imports GUIGeski.GUIGlobal

''' <summary>
''' Lists the cash-desk sessions of a date range, verifies each session's signature, shows its
''' certification status and any incident, and prints the same list as a report.
''' </summary>
Friend Class frmCertificationList
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Enumération des libellés utilisés par la forme.
    ''' </summary>
    Private Enum ELabel
        ''' <summary>
        ''' Each value is a message number in message group EUIADCertificationList, used with MMessage.FindMessage. The
        ''' numbers must stay aligned with that group.
        ''' </summary>
        EFrmTitle = 0

        EColAccountingDate = 1
        EColShift = 2
        EColIncident = 3

        EStatusBarConsultingDB = 4
        EStatusBarFinalCashStates = 5
        EStatusBarLoadingCashStates = 6
        EStatusBarUpdatingCashStateIncidents = 7

        EFilterGroup = 8
        EFilterNotCertified = 9

        EReportTitle = 10
        EReportEditionDate = 11
        EReportFilterOnlyNotCertifiedShift = 12
        EReportCertificationValid = 13
        EReportCertificationInvalid = 14
        EReportColCertification = 15
        EReportColAccountingDate = 16
        EReportColShift = 17
        EReportColIncident = 18
    End Enum

    ''' <summary>
    ''' Statut de la certification d'une caisse d'une session de caisse.
    ''' </summary>
    Private Enum ECertificationStatus
        ''' <summary>
        ''' Sorting by the status column compares the names of these members, not their numbers, so
        ''' ascending order puts "Invalid" before "Valid".
        ''' </summary>
        Valid = 0
        Invalid = 1
    End Enum

    'Classe interne utilisée pour mémoriser les informations de la liste des sessions de caisse
    'affichées par la présente forme.
    Private Class CashStateItem
        ''' <summary>
        ''' One session as loaded from CashState. Signature is an empty GBString when the column is
        ''' null. IncidentDate is null and IncidentDetails is empty until an incident is attached.
        ''' </summary>
        Public AccountingDate As GBDate
        Public Signature As GBString
        Public InternalRef As GBString
        Public Shift As GBString
        Public CertificationStatus As ECertificationStatus
        Public IncidentDate As GBDate
        Public IncidentDetails As GBString
    End Class

    ''' <summary>
    ''' Column indexes shared by the grid and the GXArray X. They must match the column order of the
    ''' grid layout, and CINTERNALREF must stay the last column because the arrays are dimensioned
    ''' up to it.
    ''' </summary>
    Private Const CSTATUS As Short = 0 'Statut de la certification.
    Private Const CACCOUNTINGDATE As Short = 1 'Date comptable de la session de caisse.
    Private Const CSHIFT As Short = 2 'Code de la session de caisse.
    Private Const CINCIDENT As Short = 3 'Détail de l'incident (ou "" si aucun incident).
    Private Const CINTERNALREF As Short = 4 'Clé interne.

    'Affichage de la liste des sessions de caisse.
    Private X As GUI.GXArray

    'Liste des sessions de caisse affichées.
    Private CCashStateItems As Dictionary(Of String, CashStateItem)

    'Critère de tri pour la colonne [colOrder] de la liste affichée.
    Private Shared descOrder As Boolean = False
    'Numéro de la colonne de tri de la liste affichée.
    Private Shared colOrder As Short = CACCOUNTINGDATE

    ''' <summary>
    ''' Comparison used by both the grid and the report. A Nothing item sorts before any other item.
    ''' descOrder reverses the whole result, including where Nothing items fall.
    ''' </summary>
    Private Shared Function CompareCashStateItem(c1 As CashStateItem, c2 As CashStateItem) As Integer
        Dim result As Integer = 0

        If c1 Is Nothing Then
            If c2 Is Nothing Then
                result = 0
            Else
                result = -1
            End If
        ElseIf c2 Is Nothing Then
            result = 1
        Else
            Dim string1 As GBString = Nothing
            Dim string2 As GBString = Nothing
            Dim date1 As GBDate = Nothing
            Dim date2 As GBDate = Nothing

            ' Date columns fill only date1 and date2, and the other columns fill only the strings.
            ' With both strings left Nothing, the tests below fall through to the date comparison.
            Select Case colOrder
                Case CACCOUNTINGDATE
                    date1 = c1.AccountingDate
                    date2 = c2.AccountingDate
                Case CSHIFT
                    string1 = c1.Shift
                    string2 = c2.Shift
                Case CSTATUS
                    ' The enum name is compared as text. For example, "Invalid".CompareTo("Valid")
                    ' is negative.
                    string1 = New GBString(c1.CertificationStatus.ToString())
                    string2 = New GBString(c2.CertificationStatus.ToString())
                Case CINCIDENT
                    string1 = c1.IncidentDetails
                    string2 = c2.IncidentDetails
                Case Else
                    string1 = string2
            End Select
            If (string1 Is Nothing OrElse string1.Value Is Nothing) AndAlso Not string2 Is Nothing Then
                result = -1
            ElseIf Not string1 Is Nothing AndAlso (string2 Is Nothing OrElse string2.Value Is Nothing) Then
                result = 1
            ElseIf Not string1 Is Nothing AndAlso Not string2 Is Nothing Then
                result = string1.Value.CompareTo(string2.Value)
            ElseIf date1 Is Nothing AndAlso date2 IsNot Nothing Then
                result = -1
            ElseIf date1 IsNot Nothing AndAlso date2 Is Nothing Then
                result = 1
            ElseIf date1 IsNot Nothing AndAlso date2 IsNot Nothing Then
                result = date1.Value.CompareTo(date2.Value)
            End If
        End If

        ' colOrder and descOrder are Shared, so the chosen sort survives closing and reopening the
        ' form within the same process.
        If descOrder Then
            result *= -1
        End If

        Return result
    End Function

    Private Sub cmdPeriod_Click(ByVal sender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPeriod.Click
        Dim startDate = New GBDate()
        Dim endDate = New GBDate

        Dim cancel As New GBBoolean()
        GUG.ShowPeriod(startDate, endDate, cancel)

        ' The masks keep their previous dates when the period dialog is cancelled.
        If Not cancel.Value Then
            mskDateDeb.Text = startDate.DateFormatString()
            mskDateEnd.Text = endDate.DateFormatString()
        End If
    End Sub

    Private Sub mskDateDeb_Change(ByVal Sender As Object, ByVal e As System.EventArgs) Handles mskDateDeb.Change
        'Actualiser l'état des contrôles en fonction des dates compabales saisies.
        UpdateContext()
    End Sub

    Private Sub mskDateEnd_Change(ByVal Sender As Object, ByVal e As System.EventArgs) Handles mskDateEnd.Change
        'Actualiser l'état des contrôles en fonction des dates compabales saisies.
        UpdateContext()
    End Sub

    Private Sub cmdList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdList.Click
        Me.Cursor = Cursors.WaitCursor

        GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCertificationList, ELabel.EStatusBarConsultingDB) & "...")

        'Charger la liste des sessions de caisse répondant au critère.
        UpdateCashStates()

        'Charger la liste à partir des sessions de caisse filtrées.
        UpdateList()

        'Afficher le nombre de sessions de caisse chargées.
        GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, List.RowCount & " " & GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCertificationList, ELabel.EStatusBarFinalCashStates))

        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' The grid row index addresses the sorted array X, not the dictionary. The session is
    ''' therefore found through its internal key in the hidden CINTERNALREF column.
    ''' </summary>
    Private Sub cmdOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOpen.Click
        ' Détermine la ligne sélectionnée de la liste.
        Dim index As Integer = List.Bookmark
        ' Vérifie le bookmark sélectionné.
        If index < 0 OrElse index >= List.RowCount Then Exit Sub

        ' Récupère la clé interne de la session de caisse.
        Dim cashStateInternalRef As String = X.Value(index, CINTERNALREF)
        ' Compare la session de caisse à la liste complète des sessions de caisses.
        If String.IsNullOrWhiteSpace(cashStateInternalRef) OrElse _
           (Not CCashStateItems.ContainsKey(cashStateInternalRef)) Then
            Exit Sub
        End If

        ' Sessions with a non-blank signature are passed to the incident form as signed.
        Dim stateItem As CashStateItem = CCashStateItems.Item(cashStateInternalRef)

        Me.Cursor = Cursors.WaitCursor

        ' Affiche la forme de saisie de l'incident.
        Dim frm As New frmCashStateIncident(stateItem.InternalRef, stateItem.AccountingDate, stateItem.Shift, (stateItem.CertificationStatus = ECertificationStatus.Valid), Not String.IsNullOrWhiteSpace(stateItem.Signature.Value))
        ' Active le mode de saisie modal de la forme pour intercepter sa terminaison.
        frm.ShowDialog(Me)
        ' Intercepte la fermeture après validation.
        If frm.DialogResult = System.Windows.Forms.DialogResult.OK Then

            ' Met à jour les informations de l'incident.
            UpdateCashStateIncident(CCashStateItems.Item(cashStateInternalRef))

            ' Recharge la liste en affichant la ligne sélectionnée.
            UpdateList()
            ' UpdateList sorts the list again. This restores the row position, which holds the
            ' same session unless the new incident text moves it in the current sort.
            List.Bookmark = index
        End If

        Me.Cursor = Cursors.Default
    End Sub

    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrint.Click
        DisplayReport()
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub frmCertificationList_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' The body runs only on the first activation of this instance. Later activations return at
        ' once.
        Static ActivateEvents As Boolean = True

        If Not ActivateEvents Then Exit Sub
        ActivateEvents = False
        On Error Resume Next

        Me.Cursor = Cursors.WaitCursor

        ' Actualiser l'état des contrôles de la présente forme en fonction des dates comptables saisies.
        UpdateContext()

        cmdList.Focus()

        Me.Cursor = Cursors.Default
    End Sub

    Private Sub frmCertificationList_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        GGlobal.mdiMainForm.Cursor = Cursors.WaitCursor

        'Initialiser les dates de début et de fin.
        mskDateDeb.Text = GGlobal.UI.StartDate.DateFormatString()
        ' These defaults are the dates that DisplayReport stores after a report has been made.
        mskDateEnd.Text = GGlobal.UI.EndDate.DateFormatString()

        GTDBGrid.SetFlatStyle(List)

        'Charger les libellés de la présente forme.
        LoadMessage()

        Me.Cursor = Cursors.Default
        GGlobal.mdiMainForm.Cursor = Cursors.Default
    End Sub

    Private Sub frmCertificationList_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, String.Empty)
    End Sub

    Private Sub List_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles List.DoubleClick
        ' Double-click follows the same availability rule as the Open button, so an empty list
        ' does nothing.
        If cmdOpen.Enabled Then
            cmdOpen.PerformClick()
        End If
    End Sub

    Private Sub List_RowColChange(ByVal sender As Object, ByVal e As RowColChangeEventArgs) Handles List.RowColChange
        UpdateContext()
    End Sub

    Private Sub List_HeadClick(ByVal sender As System.Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles List.HeadClick
        Me.Cursor = Cursors.WaitCursor

        ' Clicking the current sort column toggles the direction. Clicking another column restarts
        ' in ascending order.
        If e.ColIndex = colOrder Then
            descOrder = Not descOrder
        Else
            descOrder = False
        End If

        colOrder = Convert.ToInt16(e.ColIndex)
        UpdateList()

        Me.Cursor = Cursors.Default
    End Sub

    Private Sub List_SelChange(ByVal sender As System.Object, ByVal e As C1.Win.C1TrueDBGrid.CancelEventArgs) Handles List.SelChange
        UpdateContext()
    End Sub

    Private Sub List_FetchCellStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchCellStyleEventArgs) Handles List.FetchCellStyle
        ' The guard is needed because an empty list still binds an array with no rows. Only the
        ' status column gets an icon.
        If X.NumberOfRows = 0 OrElse e.Col <> CSTATUS Then Exit Sub
        ' A missing or Invalid status shows image 0 (warning16x16). Any other status shows image 1
        ' (check16x16).
        If X.Value(e.Row, e.Col) Is Nothing OrElse CInt(X.Value(e.Row, e.Col)) = ECertificationStatus.Invalid Then
            e.CellStyle.ForegroundImage = ImageList.Images(0)
        Else
            e.CellStyle.ForegroundImage = ImageList.Images(1)
        End If
        e.CellStyle.ForeGroundPicturePosition = ForeGroundPicturePositionEnum.PictureOnly
    End Sub

    ''' <summary>
    ''' Actualise l'état des contrôles de la forme en fonction des dates comptables.
    ''' </summary>
    Private Sub UpdateContext()
        'Les filtres de la présente forme sont toujours accessibles.
        cmdPeriod.Enabled = True
        mskDateDeb.GEnabled = True
        mskDateEnd.GEnabled = True

        'Les dates début et fin entrées doivent être valides avant de pouvoir lister.
        cmdList.Enabled = GU.IsPeriodFieldValid(mskDateDeb.Text, mskDateEnd.Text, lblDeb, lblEnd)

        'Le bouton d'ouverture n'est disponible que si la liste contient des données.
        cmdOpen.Enabled = List.VisibleRows > 0
    End Sub

    ''' <summary>
    ''' Charge les libellés de la forme :
    ''' </summary>
    Private Sub LoadMessage()
        gpBoxFilters.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCertificationList, ELabel.EFilterGroup)
        lblDeb.Text = GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EBegin)
        lblEnd.Text = GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EEnd)
        chkNotCertified.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCertificationList, ELabel.EFilterNotCertified)

        cmdList.Text = GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EGList)

        List.Columns(CSTATUS).Caption = String.Empty
        List.Columns(CACCOUNTINGDATE).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCertificationList, ELabel.EColAccountingDate)
        List.Columns(CSHIFT).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCertificationList, ELabel.EColShift)
        List.Columns(CINCIDENT).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCertificationList, ELabel.EColIncident)

        cmdOpen.Text = GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EGOpen)

        Me.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCertificationList, ELabel.EFrmTitle)

        cmdPrint.Text = GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EcmdPrint)
        cmdClose.Text = GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EClose)
    End Sub

    ''' <summary>
    ''' Fonction permettant de charger la liste des sessions de caisse en fonction du critère de sélection.
    ''' </summary>
    Private Sub UpdateCashStates()
        Dim SQL As String

        'La liste des sessions de caisse ne contient que les sessions de caisse dont la date
        'comptable appartient à la période spécifiée.
        SQL = "SELECT CS.AccountingDate, CS.Signature, CS.InternalRef"

        ' Builds Shift as the trimmed CashDeskCode, CashDeskModelCode, UserCode and PositionNumber
        ' joined by "-". For example, "01", "A", "U7" and 2 give "01-A-U7-2".
        Dim value As String = GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskCode")
        value += "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskModelCode")
        value += "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.UserCode")
        value += "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.PositionNumber"))
        SQL += ", " & value & " AS [Shift]"

        SQL += " , S.TicketQuantity, S.Amount, S.RateTax, S.OperationType"
        SQL += " FROM CashState as CS "
        ' The LEFT JOIN gives one row per sale operation. A session with no operation still gives
        ' one row, with OperationType null.
        SQL += " LEFT JOIN SaleOperation as S "
        SQL += " ON (CS.InternalRef = S.CashState_InternalRef) AND (CS.CompanyCode = S.CompanyCode)"
        ' Both bounds are inclusive on the accounting date.
        SQL += " WHERE CS.AccountingDate >= " & New GBDate(CDate(mskDateDeb.Text)).DateTimeVBtoSQL(GA.BaseType)
        SQL += " AND CS.AccountingDate <= " & New GBDate(CDate(mskDateEnd.Text)).DateTimeVBtoSQL(GA.BaseType)
        SQL += " AND CS.CompanyCode " & GGlobal.UI.company.Code.VBtoSQLEgal()
        ' Ordering by CS.InternalRef keeps all rows of a session contiguous. The grouping loop
        ' below relies on this to detect where a session ends.
        SQL += " ORDER BY CS.InternalRef, S.InternalRef"

        Dim resultSet As GMDBResultSet = Nothing
        ' When the query returns no result, the list is cleared, and UpdateList then shows no
        ' rows.
        If Not GA.ExecuteQueryWithResultNoNbr(SQL, resultSet) Then
            ' Aucune donnée pour la période demandée.
            CCashStateItems = Nothing
            Exit Sub
        End If

        'Clé interne du SignCashState courant.
        Dim oldInternalRef As String = Nothing
        Dim cashStateSigner As SignCashState = Nothing
        Dim stateItem As CashStateItem = Nothing

        Dim foundItems As New Dictionary(Of String, CashStateItem)

        Do While Not resultSet.EOF
            'Verifie si c'est la premiere operation appartenant au CashState courant.
            If oldInternalRef Is Nothing Then
                oldInternalRef = Trim(resultSet.rdoColumns("InternalRef").Value)
                cashStateSigner = New SignCashState(oldInternalRef)

                stateItem = New CashStateItem()

                stateItem.AccountingDate = New GBDate(CDate(resultSet.rdoColumns("AccountingDate").Value))
                If Not IsDBNull(resultSet.rdoColumns("Signature").Value) Then
                    stateItem.Signature = New GBString(CStr(resultSet.rdoColumns("Signature").Value))
                Else
                    stateItem.Signature = New GBString()
                End If
                stateItem.InternalRef = New GBString(Trim(resultSet.rdoColumns("InternalRef").Value))
                stateItem.Shift = New GBString(CStr(resultSet.rdoColumns("Shift").Value))
                stateItem.CertificationStatus = ECertificationStatus.Invalid
                stateItem.IncidentDate = New GBDate()
                stateItem.IncidentDate.SetDateNull()
                stateItem.IncidentDetails = New GBString()
            End If

            If oldInternalRef = Trim(resultSet.rdoColumns("InternalRef").Value) AndAlso Not IsDBNull(resultSet.rdoColumns("OperationType").Value) Then
                Select Case CInt(resultSet.rdoColumns("OperationType").Value)
                    ' Only sales, sale cancellations, inflows and outflows feed the signed data.
                    ' Other operation types and null operations are left out of the verification.
                    Case GsaleNS.EOperationType.EOPSale, GsaleNS.EOperationType.EOPSaleCancel, GsaleNS.EOperationType.EOPInflow, GsaleNS.EOperationType.EOPOutFlow
                        cashStateSigner.AddOperation(CInt(resultSet.rdoColumns("TicketQuantity").Value), CDbl(resultSet.rdoColumns("Amount").Value), CDbl(resultSet.rdoColumns("RateTax").Value))
                End Select
            End If

            'Avance le SaleOperation courant.
            resultSet.MoveNext()

            'Verifie si c'est la derniere operation appartenant au CashState courant.
            If resultSet.EOF OrElse Trim(resultSet.rdoColumns("InternalRef").Value) <> oldInternalRef Then
                ' The session counts as certified only if its stored signature matches the data
                ' rebuilt from its operations.
                If HashSign.Verify(cashStateSigner.GetDataToSign, stateItem.Signature.Value) Then
                    'La signature de la session de caisse est valide.
                    stateItem.CertificationStatus = ECertificationStatus.Valid
                Else
                    'La signature de la session de caisse est invalide.
                    stateItem.CertificationStatus = ECertificationStatus.Invalid
                End If

                ' When "Non certifiées" is checked, only Invalid sessions are kept. For a repeated
                ' key, the first item is kept.
                If (stateItem.CertificationStatus = ECertificationStatus.Invalid OrElse Not chkNotCertified.Checked) AndAlso Not foundItems.ContainsKey(oldInternalRef) Then
                    foundItems(oldInternalRef) = stateItem

                    GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, String.Format("{0} ({1})", GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCertificationList, ELabel.EStatusBarLoadingCashStates), foundItems.Count))
                End If

                'Prépare le traitement du SignCashState suivant.
                oldInternalRef = Nothing
                cashStateSigner = Nothing
                stateItem = Nothing
            End If
        Loop

        'Charger les incidents des sessions de caisse retenues.
        GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCertificationList, ELabel.EStatusBarUpdatingCashStateIncidents) & "...")
        ' Incidents are attached before the dictionary is published, so the first display already
        ' shows them.
        UpdateCashStateIncident(foundItems)

        If foundItems.Count > 0 Then
            CCashStateItems = foundItems
        Else
            CCashStateItems = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Attaches to each non-certified session the incident found for the period. Valid sessions and
    ''' unknown keys are skipped. If a session has several incidents, the last one in the list wins.
    ''' </summary>
    Private Sub UpdateCashStateIncident(ByRef cashStateItems As Dictionary(Of String, CashStateItem))
        If cashStateItems Is Nothing OrElse cashStateItems.Count = 0 Then
            Exit Sub
        End If

        ' Charge la liste des incidents de session de caisse certifiés.
        Dim cashStateIncidents As List(Of GCashStateIncident) = New List(Of GCashStateIncident)
        ' A failed or empty lookup leaves every session without an incident.
        If Not GA.FindCertifiedCashStateIncidents(GGlobal.UI.company.Code, New GBTimePeriod(New GBDate(CDate(mskDateDeb.Text)), New GBDate(CDate(mskDateEnd.Text))), cashStateIncidents) OrElse cashStateIncidents Is Nothing OrElse cashStateIncidents.Count = 0 Then
            Exit Sub
        End If

        ' Associe les incidents de la liste aux sessions de caisses correspondantes.
        For Each cashStateIncident As GCashStateIncident In cashStateIncidents
            If String.IsNullOrWhiteSpace(cashStateIncident.SCashState_InternalRef.Value) OrElse _
               (Not cashStateItems.ContainsKey(cashStateIncident.SCashState_InternalRef.Value)) OrElse _
               cashStateItems(cashStateIncident.SCashState_InternalRef.Value).CertificationStatus = ECertificationStatus.Valid Then
                Continue For
            End If

            ' Met à jour les détails de la session de caisse avec les informations de l'incident.
            cashStateItems(cashStateIncident.SCashState_InternalRef.Value).IncidentDate = cashStateIncident.CreationDate
            cashStateItems(cashStateIncident.SCashState_InternalRef.Value).IncidentDetails = cashStateIncident.Label
        Next
    End Sub

    ''' <summary>
    ''' Refreshes the incident of one session in place, so the dictionary entry sees the change.
    ''' Unlike the overload above, this one does not check the certification status. When nothing is
    ''' found, it clears both incident fields.
    ''' </summary>
    Private Sub UpdateCashStateIncident(ByRef stateItem As CashStateItem)
        If stateItem Is Nothing Then
            Exit Sub
        End If

        Dim cashStateIncident As New GCashStateIncident()
        If GA.FindCertifiedCashStateIncident(GGlobal.UI.company.Code, stateItem.InternalRef, cashStateIncident) Then
            ' Met à jour les détails de la session de caisse avec les informations de l'incident.
            stateItem.IncidentDate = cashStateIncident.CreationDate
            stateItem.IncidentDetails = cashStateIncident.Label
        Else
            ' Redéfini les détails de la session de caisse sans incident.
            stateItem.IncidentDate.SetDateNull()
            stateItem.IncidentDetails.Value = ""
        End If
    End Sub

    ''' <summary>
    ''' Charge la liste affichée à partir des sessions de caisse retenues.
    ''' </summary>
    Private Sub UpdateList()
        ' A new array is built on every call, so rows never carry over from an earlier listing.
        X = New GUI.GXArray

        If CCashStateItems Is Nothing Then
            ' Dimensions one row of columns 0 to CINTERNALREF and then removes that row, which
            ' leaves an empty array with the full column set to bind.
            X.Redim(0, 0, 0, CINTERNALREF)
            X.RemoveRowAt(0)
        Else
            Dim nbCashStateItems As Integer = CCashStateItems.Count

            If CCashStateItems.Count = 0 Then
                X.Redim(0, 0, 0, CINTERNALREF)
                X.RemoveRowAt(0)
            Else
                ' Rows are indexed from 0. For example, 3 sessions give Redim(0, 2, 0, 4).
                X.Redim(0, nbCashStateItems - 1, 0, CINTERNALREF)

                'Trier les sessions de caisse de la liste.
                Dim listCashStateItems As New List(Of CashStateItem)
                listCashStateItems.AddRange(CCashStateItems.Values)
                listCashStateItems.Sort(AddressOf CompareCashStateItem)

                Dim row As Integer = 0
                For Each stateItem As CashStateItem In listCashStateItems
                    ' The status is stored as the enum value. List_FetchCellStyle reads it back
                    ' with CInt.
                    X.Value(row, CSTATUS) = stateItem.CertificationStatus
                    X.Value(row, CACCOUNTINGDATE) = stateItem.AccountingDate.Value
                    X.Value(row, CSHIFT) = stateItem.Shift.Value
                    X.Value(row, CINCIDENT) = stateItem.IncidentDetails.Value
                    X.Value(row, CINTERNALREF) = stateItem.InternalRef.Value
                    row += 1
                Next
            End If
        End If

        X.BindToGrid(List)
        List.Refresh()

        UpdateContext()
    End Sub

    ''' <summary>
    ''' Affiche le rapport des sessions de caisse non certifiées.
    ''' </summary>
    Private Sub DisplayReport()
        Me.Cursor = Cursors.WaitCursor
        Me.Refresh()
        List.UpdateData()

        Dim certifications = New List(Of GCertification)

        'D'abord charger les certifications à rapporter.
        If Not CCashStateItems Is Nothing Then
            Dim listCashStateItems As New List(Of CashStateItem)
            listCashStateItems.AddRange(CCashStateItems.Values)
            listCashStateItems.Sort(AddressOf CompareCashStateItem)

            For Each stateItem As CashStateItem In listCashStateItems
                Dim certification As New GCertification()

                certification.AccountingDate = stateItem.AccountingDate
                certification.CashState = stateItem.Shift
                ' Incident fields are filled only when the details are non-blank. Otherwise the
                ' certification keeps its own defaults.
                If Not String.IsNullOrWhiteSpace(stateItem.IncidentDetails.Value) Then
                    certification.Incident = stateItem.IncidentDetails
                    certification.IncidentCreationDateTimeString.Value = stateItem.IncidentDate.DateTimeFormatString()
                End If
                If stateItem.CertificationStatus = ECertificationStatus.Invalid Then
                    certification.Status.Value = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCertificationList, ELabel.EReportCertificationInvalid)
                Else
                    certification.Status.Value = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCertificationList, ELabel.EReportCertificationValid)
                End If
                certifications.Add(certification)
            Next
        End If

        'Ensuite, charger les informations d'entête du rapport.
        Dim title As String = GB.VBtoCR(GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCertificationList, ELabel.EReportTitle))

        Dim criterions = New List(Of String)

        ' Each criterion is a report field assignment whose text is enclosed in single quotes,
        ' with values passed through VBtoCR first.
        criterions.Add("FGH1Company='" & GGlobal.UI.company.Name.VBtoCR() & " (" & GGlobal.UI.company.Code.VBtoCR() & ")'")
        criterions.Add("FRHNow='" & GB.VBtoCR(GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCertificationList, ELabel.EReportEditionDate)) & " " & Now & " - " & GB.VBtoCR(GB.ActiveSeasonLabel) & "'")

        Dim startDate As New GBDate(CDate(mskDateDeb.Text))
        Dim EndDate As New GBDate(CDate(mskDateEnd.Text))

        criterions.Add("FRHBeginDate='" & GB.VBtoCR(GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EBegin)) & " " & startDate.DateFormatString() & "'")
        criterions.Add("FRHEndDate='" & GB.VBtoCR(GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EEnd)) & " " & EndDate.DateFormatString() & "'")
        If chkNotCertified.Checked Then
            criterions.Add("FRHNotCertified='" & GB.VBtoCR(GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCertificationList, ELabel.EReportFilterOnlyNotCertifiedShift)) & "'")
        Else
            criterions.Add("FRHNotCertified=''")
        End If

        criterions.Add("FGH2Status='" & GB.VBtoCR(GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCertificationList, ELabel.EReportColCertification)) & "'")
        criterions.Add("FGH2AccountingDate='" & GB.VBtoCR(GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCertificationList, ELabel.EReportColAccountingDate)) & "'")
        criterions.Add("FGH2Shift='" & GB.VBtoCR(GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCertificationList, ELabel.EReportColShift)) & "'")
        criterions.Add("FGH2Incident='" & GB.VBtoCR(GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCertificationList, ELabel.EReportColIncident)) & "'")

        'Créer le rapport prêt à être visualisé.
        Dim report As New GReportCertification()
        Dim made As Boolean = report.Make(certifications, title, criterions)
        If made Then
            report.Edit(GUI.GReportViewer.DestinationEnum.EWindow)

            ' The period is remembered only after a successful report. The next opening of the
            ' form starts from these dates.
            GGlobal.UI.StartDate.Value = startDate.Value
            GGlobal.UI.EndDate.Value = EndDate.Value
        End If

        'Réinitialisez la status bar du MDIMain.
        GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, String.Empty)

        GGlobal.mdiMainForm.Cursor = Cursors.Default

        'Si le rapport n'a pas été créé avec succès.
        If Not made Then
            GErrorMessage.Display(GA.Error, True, "", "", Nothing)
        End If

        Me.Cursor = Cursors.Default
    End Sub
End Class
