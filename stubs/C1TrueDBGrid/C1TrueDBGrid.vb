' Stand-in for ComponentOne's C1.Win.C1TrueDBGrid.C1TrueDBGrid, a third-party data grid that can't
' be had here. A small working grid: a WinForms DataGridView in virtual mode shows the rows of the
' data source, with only the members the parts call.
' Data source (DataSource): a DataTable/DataView (any IListSource) or an IList
' whose items are rows: a row that is itself an IList (e.g. an Object()) is read and written by
' column index, any other row by the property named by the column's DataField (or at the
' column's index). The grid holds the source, so Refresh/Rebind show what it holds now.
' Columns come from the PropBag layout (its C1DataColumn elements: Caption, DataField, and
' C1DisplayColumn elements: Visible, FetchStyle, Width), else from the source's fields at binding. Bookmark is the index of the current row in the source.
' A column whose values are Boolean (and not translated) shows check boxes that a click toggles.

Public Class C1TrueDBGrid
    Inherits Control
    Implements ISupportInitialize

    Private WithEvents View As New DataGridView
    Private ReadOnly mColumns As C1DataColumnCollection
    Private ReadOnly mSplits As SplitCollection
    Private ReadOnly mImages As New List(Of Image)
    Private ReadOnly mSelBookmarks As New SelectedRowCollection(Me)
    ''' <summary>The selected rows (SelBookmarks); the view's highlight follows them.</summary>
    Private ReadOnly mSel As New List(Of Integer)
    Private mSyncing As Boolean
    Private mSource As Object
    Private mList As IList
    Private mPos As Integer = -1
    Private mMoving As Boolean
    Private mPropBag As String = ""
    Private mRowHeight As Integer
    Private mMultiSelect As MultiSelectEnum = MultiSelectEnum.Extended
    Private mMarquee As MarqueeEnum = MarqueeEnum.DottedCellBorder
    Private mAllowUpdate As Boolean = True
    Private ReadOnly mCellImages As New Dictionary(Of Long, Image)

    Public Event RowColChange(ByVal sender As Object, ByVal e As RowColChangeEventArgs)
    Public Event HeadClick(ByVal sender As Object, ByVal e As ColEventArgs)
    Public Event SelChange(ByVal sender As Object, ByVal e As CancelEventArgs)
    Public Event AfterColUpdate(ByVal sender As Object, ByVal e As ColEventArgs)
    Public Event AfterUpdate(ByVal sender As Object, ByVal e As EventArgs)
    Public Event FetchRowStyle(ByVal sender As Object, ByVal e As FetchRowStyleEventArgs)
    Public Event FetchCellStyle(ByVal sender As Object, ByVal e As FetchCellStyleEventArgs)

    Public Sub New()
        mColumns = New C1DataColumnCollection(Me)
        mSplits = New SplitCollection(Me)
        View.Dock = DockStyle.Fill
        View.VirtualMode = True
        View.AllowUserToAddRows = False
        View.AllowUserToDeleteRows = False
        View.AllowUserToResizeRows = False
        View.RowHeadersWidth = 20
        View.BackgroundColor = SystemColors.Window
        Controls.Add(View)
        ApplySelectionMode()
    End Sub

#Region "Settings kept or applied to the view"
    Public Property AllowColMove() As Boolean
        Get
            Return View.AllowUserToOrderColumns
        End Get
        Set(ByVal value As Boolean)
            View.AllowUserToOrderColumns = value
        End Set
    End Property

    Public Property AllowRowSizing() As RowSizingEnum
        Get
            Return If(View.AllowUserToResizeRows, RowSizingEnum.AllRows, RowSizingEnum.None)
        End Get
        Set(ByVal value As RowSizingEnum)
            View.AllowUserToResizeRows = (value <> RowSizingEnum.None)
        End Set
    End Property

    Public Property AllowUpdate() As Boolean
        Get
            Return mAllowUpdate
        End Get
        Set(ByVal value As Boolean)
            mAllowUpdate = value
            ColumnsChanged()
        End Set
    End Property

    Public Property RecordSelectors() As Boolean
        Get
            Return View.RowHeadersVisible
        End Get
        Set(ByVal value As Boolean)
            View.RowHeadersVisible = value
        End Set
    End Property

    ''' <summary>
    ''' The rows' height, never below what the grid's font needs: under Mono a row lower than its
    ''' text shows no text at all.
    ''' </summary>
    Public Property RowHeight() As Integer
        Get
            Return View.RowTemplate.Height
        End Get
        Set(ByVal value As Integer)
            If value > 0 Then mRowHeight = value : ApplyRowHeight()
        End Set
    End Property

    Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
        MyBase.OnFontChanged(e)
        ApplyRowHeight()
    End Sub

    Private Sub ApplyRowHeight()
        If mRowHeight = 0 Then Exit Sub
        View.RowTemplate.Height = Math.Max(mRowHeight, View.Font.Height + 4)
        For Each Row As DataGridViewRow In View.Rows
            Row.Height = View.RowTemplate.Height
        Next
    End Sub

    Public Property CaptionHeight() As Integer
        Get
            Return View.ColumnHeadersHeight
        End Get
        Set(ByVal value As Integer)
            If value > 3 Then View.ColumnHeadersHeight = value + 4
        End Set
    End Property

    Public Property MultiSelect() As MultiSelectEnum
        Get
            Return mMultiSelect
        End Get
        Set(ByVal value As MultiSelectEnum)
            mMultiSelect = value
            ApplySelectionMode()
        End Set
    End Property

    Public Property MarqueeStyle() As MarqueeEnum
        Get
            Return mMarquee
        End Get
        Set(ByVal value As MarqueeEnum)
            mMarquee = value
            ApplySelectionMode()
        End Set
    End Property

    ''' <summary>The last column takes the width that is left.</summary>
    Public Property ExtendRightColumn() As Boolean

    ''' <summary>True: FetchRowStyle is raised for each row shown.</summary>
    Public Property FetchRowStyles() As Boolean

    ''' <summary>The look of the grid (kept; the grid is drawn by the DataGridView).</summary>
    Public Property FlatStyle() As FlatModeEnum = FlatModeEnum.Standard

    Public Property AllowColSelect() As Boolean
    Public Property AllowSort() As Boolean
    Public Property AllowFilter() As Boolean
    Public Property AllowRowSelect() As Boolean = True
    Public Property GroupByCaption() As String = ""
    Public ReadOnly Property PreviewInfo() As New PrintPreviewWinSettings
    Public ReadOnly Property PrintInfo() As New PrintInfo

    Public ReadOnly Property Images() As List(Of Image)
        Get
            Return mImages
        End Get
    End Property

    Private Sub ApplySelectionMode()
        View.MultiSelect = (mMultiSelect <> MultiSelectEnum.None)
        If mMarquee = MarqueeEnum.HighlightRow OrElse mMarquee = MarqueeEnum.HighlightRowRaiseCell OrElse mMultiSelect <> MultiSelectEnum.None Then
            View.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        Else
            View.SelectionMode = DataGridViewSelectionMode.RowHeaderSelect
        End If
    End Sub
#End Region

#Region "Layout"
    Public ReadOnly Property Columns() As C1DataColumnCollection
        Get
            Return mColumns
        End Get
    End Property

    Public ReadOnly Property Splits() As SplitCollection
        Get
            Return mSplits
        End Get
    End Property

    ''' <summary>
    ''' The saved layout: the columns (C1DataColumn elements, Caption and DataField attributes)
    ''' and their display (C1DisplayColumn elements: Visible, FetchStyle, Width).
    ''' </summary>
    Public Property PropBag() As String
        Get
            Return mPropBag
        End Get
        Set(ByVal value As String)
            mPropBag = If(value, "")
            If mPropBag.Trim() = "" Then Exit Property
            Dim doc As New System.Xml.XmlDocument
            doc.LoadXml(mPropBag)
            mColumns.Clear()
            For Each node As System.Xml.XmlElement In doc.GetElementsByTagName("C1DataColumn")
                mColumns.Add(New C1DataColumn(node.GetAttribute("Caption"), node.GetAttribute("DataField")))
            Next
            ' The display of each column, in column order (the first split's DisplayColumns).
            Dim i As Integer = 0
            Dim shown As System.Xml.XmlNodeList = doc.GetElementsByTagName("DisplayColumns")
            If shown.Count > 0 Then
                For Each node As System.Xml.XmlElement In CType(shown(0), System.Xml.XmlElement).GetElementsByTagName("C1DisplayColumn")
                    If i >= mColumns.Count Then Exit For
                    Dim d As C1DisplayColumn = mColumns(i).Display
                    If node("Visible") IsNot Nothing Then d.Visible = CBool(node("Visible").InnerText)
                    If node("FetchStyle") IsNot Nothing Then d.FetchStyle = CBool(node("FetchStyle").InnerText)
                    If node("Width") IsNot Nothing Then d.Width = CInt(node("Width").InnerText)
                    i += 1
                Next
            End If
        End Set
    End Property

    ''' <summary>Rebuilds the view's columns from Columns.</summary>
    Friend Sub ColumnsChanged()
        View.RowCount = 0
        View.Columns.Clear()
        For Each col As C1DataColumn In mColumns
            Dim vc As DataGridViewColumn = New DataGridViewTextBoxColumn
            If IsComboBox(col) Then
                ' Edited with a drop-down of the value items' display values.
                Dim texts As List(Of String) = col.ValueItems.Values.Select(Function(v) CStr(v.DisplayValue)).ToList()
                If col.ValueItems.Presentation = PresentationEnum.SortedComboBox Then texts.Sort()
                Dim cc As New DataGridViewComboBoxColumn With {.DisplayStyleForCurrentCellOnly = True}
                cc.Items.AddRange(texts.ToArray())
                vc = cc
            ElseIf IsCheckBox(col) Then
                ' A Boolean column: a check box that a click toggles.
                vc = New DataGridViewCheckBoxColumn
            End If
            vc.SortMode = DataGridViewColumnSortMode.NotSortable
            View.Columns.Add(vc)
            ColumnChanged(col)
        Next
        If View.Columns.Count > 0 Then View.RowCount = RowCount
    End Sub

    Private Function IsCheckBox(ByVal col As C1DataColumn) As Boolean
        Return RowCount > 0 AndAlso Not col.ValueItems.Translate AndAlso TypeOf GetCellValue(0, mColumns.IndexOf(col)) Is Boolean
    End Function

    Private Shared Function IsComboBox(ByVal col As C1DataColumn) As Boolean
        Return col.ValueItems.Presentation = PresentationEnum.ComboBox OrElse col.ValueItems.Presentation = PresentationEnum.SortedComboBox
    End Function

    Friend Sub ColumnChanged(ByVal col As C1DataColumn)
        Dim i As Integer = mColumns.IndexOf(col)
        If i < 0 OrElse i >= View.Columns.Count Then Exit Sub
        Dim vc As DataGridViewColumn = View.Columns(i)
        Dim d As C1DisplayColumn = col.Display
        vc.HeaderText = col.Caption
        ' Out of Fill while the width is set: Mono's view keeps a width set on a Fill column.
        vc.AutoSizeMode = DataGridViewAutoSizeColumnMode.NotSet
        vc.Width = Math.Max(d.Width, 2)
        vc.Visible = d.Visible
        vc.ReadOnly = d.Locked OrElse Not mAllowUpdate
        vc.Resizable = If(d.AllowSizing, DataGridViewTriState.True, DataGridViewTriState.False)
        vc.DefaultCellStyle.BackColor = d.Style.BackColor
        vc.DefaultCellStyle.ForeColor = d.Style.ForeColor
        vc.AutoSizeMode = If(ExtendRightColumn AndAlso i = mColumns.Count - 1, DataGridViewAutoSizeColumnMode.Fill, DataGridViewAutoSizeColumnMode.NotSet)
    End Sub
#End Region

#Region "Data"
    Public Property DataSource() As Object
        Get
            Return mSource
        End Get
        ' Binds the grid to the source; a grid with no columns takes the source's fields.
        Set(ByVal value As Object)
            mSource = value
            If TypeOf value Is IListSource Then
                mList = CType(value, IListSource).GetList()
            Else
                mList = TryCast(value, IList)
            End If
            If mColumns.Count = 0 Then
                For Each name As String In SourceFields()
                    mColumns.Add(New C1DataColumn(name, name))
                Next
            End If
            mPos = If(RowCount > 0, 0, -1)
            mSel.Clear()
            Rebind(True)
        End Set
    End Property

    Private Function SourceFields() As List(Of String)
        Dim names As New List(Of String)
        Dim props As PropertyDescriptorCollection = Nothing
        If TypeOf mList Is ITypedList Then
            props = CType(mList, ITypedList).GetItemProperties(Nothing)
        ElseIf mList IsNot Nothing AndAlso mList.Count > 0 Then
            If TypeOf mList(0) Is IList Then
                For i As Integer = 0 To CType(mList(0), IList).Count - 1
                    names.Add(CStr(i))
                Next
                Return names
            End If
            props = TypeDescriptor.GetProperties(mList(0))
        End If
        If props IsNot Nothing Then
            For Each p As PropertyDescriptor In props
                names.Add(p.Name)
            Next
        End If
        Return names
    End Function

    ''' <summary>The number of rows of the data source.</summary>
    Public ReadOnly Property RowCount() As Integer
        Get
            If mList Is Nothing Then Return 0
            Return mList.Count
        End Get
    End Property

    Private Function FindProperty(ByVal item As Object, ByVal col As Integer) As PropertyDescriptor
        Dim props As PropertyDescriptorCollection
        If TypeOf mList Is ITypedList Then
            props = CType(mList, ITypedList).GetItemProperties(Nothing)
        Else
            props = TypeDescriptor.GetProperties(item)
        End If
        Dim field As String = mColumns(col).DataField
        If field <> "" AndAlso props.Find(field, True) IsNot Nothing Then Return props.Find(field, True)
        If col < props.Count Then Return props(col)
        Return Nothing
    End Function

    Private Function FieldIndex(ByVal col As Integer) As Integer
        Dim field As String = mColumns(col).DataField
        If IsNumeric(field) Then Return CInt(field)
        Return col
    End Function

    Friend Function GetCellValue(ByVal row As Integer, ByVal col As Integer) As Object
        If row < 0 OrElse row >= RowCount OrElse col < 0 OrElse col >= mColumns.Count Then Return Nothing
        Dim item As Object = mList(row)
        If TypeOf item Is IList Then
            Dim values As IList = CType(item, IList)
            If FieldIndex(col) >= values.Count Then Return Nothing
            Return values(FieldIndex(col))
        End If
        Dim p As PropertyDescriptor = FindProperty(item, col)
        If p Is Nothing Then Return Nothing
        Return p.GetValue(item)
    End Function

    Friend Sub SetCellValue(ByVal row As Integer, ByVal col As Integer, ByVal value As Object)
        If row < 0 OrElse row >= RowCount Then Throw New IndexOutOfRangeException("No current row")
        Dim item As Object = mList(row)
        If TypeOf item Is IList Then
            CType(item, IList)(FieldIndex(col)) = value
        Else
            Dim p As PropertyDescriptor = FindProperty(item, col)
            If IsNothing(value) OrElse (TypeOf value Is String AndAlso CStr(value) = "" AndAlso p.PropertyType IsNot GetType(String)) Then
                p.SetValue(item, If(p.PropertyType Is GetType(Object), Nothing, DBNull.Value))
            ElseIf p.PropertyType Is GetType(Object) Then
                p.SetValue(item, value)
            Else
                p.SetValue(item, Convert.ChangeType(value, p.PropertyType))
            End If
        End If
        View.InvalidateRow(row)
    End Sub

    ''' <summary>Shows again what the source holds (row count and cells).</summary>
    Public Overrides Sub Refresh()
        If View.Columns.Count > 0 Then View.RowCount = RowCount
        mSel.RemoveAll(Function(b) b >= RowCount)
        MoveTo(Math.Min(mPos, RowCount - 1))
        View.Invalidate()
        MyBase.Refresh()
    End Sub

    Public Sub Rebind(Optional ByVal holdFields As Boolean = True)
        If View.Columns.Count <> mColumns.Count OrElse mColumns.Any(Function(c) IsComboBox(c) OrElse IsCheckBox(c) <> TypeOf View.Columns(c.Index) Is DataGridViewCheckBoxColumn) Then ColumnsChanged()
        Refresh()
    End Sub

    ''' <summary>Commits the cell being edited to the source.</summary>
    Public Sub UpdateData()
        If View.IsCurrentCellInEditMode Then View.EndEdit()
    End Sub
#End Region

#Region "Position"
    ''' <summary>The index in the source of the current row (RowCount past the last row).</summary>
    Public Property Bookmark() As Integer
        Get
            Return mPos
        End Get
        Set(ByVal value As Integer)
            If value < 0 OrElse value > RowCount Then Throw New IndexOutOfRangeException("Bookmark " & value)
            MoveTo(value)
        End Set
    End Property

    ''' <summary>The current row counted from the first row shown.</summary>
    Public Property Row() As Integer
        Get
            Return mPos - TopRow()
        End Get
        Set(ByVal value As Integer)
            Bookmark = value + TopRow()
        End Set
    End Property

    Private Function TopRow() As Integer
        Return Math.Max(0, View.FirstDisplayedScrollingRowIndex)
    End Function

    ''' <summary>The number of data rows shown from the first row shown.</summary>
    Public ReadOnly Property VisibleRows() As Integer
        Get
            Dim room As Integer = (View.ClientSize.Height - If(View.ColumnHeadersVisible, View.ColumnHeadersHeight, 0)) \ Math.Max(1, View.RowTemplate.Height)
            Return Math.Min(RowCount - TopRow(), Math.Max(1, room))
        End Get
    End Property

    Public Sub MoveFirst()
        Bookmark = If(RowCount > 0, 0, -1)
    End Sub

    ''' <summary>Moves down one row; past the last row the grid stands after it.</summary>
    Public Sub MoveNext()
        If mPos <= RowCount Then MoveTo(mPos + 1)
    End Sub

    Public Sub MovePrevious()
        If mPos >= 0 Then MoveTo(mPos - 1)
    End Sub

    ''' <summary>Moves offset rows from the row of that bookmark (the current row if none); a row that isn't there raises an error, the grid then stands after the last row.</summary>
    Public Sub MoveRelative(ByVal offset As Integer, Optional ByVal bookmark As Object = Nothing)
        Dim target As Integer = If(bookmark Is Nothing, mPos, CInt(bookmark)) + offset
        If target < 0 OrElse target >= RowCount Then
            MoveTo(RowCount)
            Throw New IndexOutOfRangeException("No row at " & target)
        End If
        Me.Bookmark = target
    End Sub

    ''' <summary>
    ''' Makes Row the current row; RowColChange is raised when it changes. A multi-select grid
    ''' selects just that row; a single-select grid leaves its selection when the row changes.
    ''' </summary>
    Private Sub MoveTo(ByVal row As Integer)
        Dim last As Integer = mPos
        mPos = row
        If View.MultiSelect OrElse last <> mPos Then mSel.Clear()
        If View.MultiSelect AndAlso mPos >= 0 AndAlso mPos < RowCount Then mSel.Add(mPos)
        ShowPosition()
        If last <> mPos Then RaiseEvent RowColChange(Me, New RowColChangeEventArgs)
    End Sub

    ''' <summary>Shows the current row in the view (once the view is on screen).</summary>
    Private Sub ShowPosition()
        If Not View.IsHandleCreated Then Exit Sub
        mMoving = True
        Try
            If mPos >= 0 AndAlso mPos < View.RowCount AndAlso View.Columns.Count > 0 Then
                Dim c As Integer = If(View.CurrentCell Is Nothing, FirstVisibleColumn(), View.CurrentCell.ColumnIndex)
                If c >= 0 Then View.CurrentCell = View(c, mPos)
                ' Mono's view doesn't scroll to a cell made current by code: the row is brought into view here.
                Dim shown As Integer = Math.Max(1, View.DisplayedRowCount(False))
                If mPos < TopRow() Then
                    View.FirstDisplayedScrollingRowIndex = mPos
                ElseIf mPos >= TopRow() + shown Then
                    View.FirstDisplayedScrollingRowIndex = mPos - shown + 1
                End If
            Else
                View.CurrentCell = Nothing
            End If
        Finally
            mMoving = False
        End Try
        ShowSelection()
    End Sub

    ''' <summary>Highlights the selected rows in the view.</summary>
    Friend Sub ShowSelection()
        mSyncing = True
        Try
            View.ClearSelection()
            For Each b As Integer In mSel
                If b >= 0 AndAlso b < View.RowCount Then View.Rows(b).Selected = True
            Next
        Finally
            mSyncing = False
        End Try
    End Sub

    Private Function FirstVisibleColumn() As Integer
        For i As Integer = 0 To View.Columns.Count - 1
            If View.Columns(i).Visible Then Return i
        Next
        Return -1
    End Function

    ''' <summary>The bookmarks of the selected rows.</summary>
    Public ReadOnly Property SelBookmarks() As SelectedRowCollection
        Get
            Return mSelBookmarks
        End Get
    End Property

    Friend ReadOnly Property Selected() As List(Of Integer)
        Get
            Return mSel
        End Get
    End Property
#End Region

#Region "View events"
    Private Sub View_HandleCreated(ByVal sender As Object, ByVal e As EventArgs) Handles View.HandleCreated
        ShowPosition()
    End Sub

    Private Sub View_CellValueNeeded(ByVal sender As Object, ByVal e As DataGridViewCellValueEventArgs) Handles View.CellValueNeeded
        If e.ColumnIndex >= mColumns.Count Then Exit Sub
        e.Value = If(TypeOf View.Columns(e.ColumnIndex) Is DataGridViewCheckBoxColumn, mColumns(e.ColumnIndex).CellValue(e.RowIndex), mColumns(e.ColumnIndex).CellText(e.RowIndex))
    End Sub

    ''' <summary>A click on a check box is its new value at once.</summary>
    Private Sub View_CellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles View.CellContentClick
        If e.RowIndex >= 0 AndAlso TypeOf View.Columns(e.ColumnIndex) Is DataGridViewCheckBoxColumn Then View.EndEdit()
    End Sub

    Private Sub View_CellValuePushed(ByVal sender As Object, ByVal e As DataGridViewCellValueEventArgs) Handles View.CellValuePushed
        SetCellValue(e.RowIndex, e.ColumnIndex, mColumns(e.ColumnIndex).ValueItems.ToValue(e.Value))
        RaiseEvent AfterColUpdate(Me, New ColEventArgs(e.ColumnIndex))
        RaiseEvent AfterUpdate(Me, EventArgs.Empty)
    End Sub

    Private Sub View_CellFormatting(ByVal sender As Object, ByVal e As DataGridViewCellFormattingEventArgs) Handles View.CellFormatting
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Exit Sub
        Dim key As Long = CLng(e.RowIndex) << 16 Or e.ColumnIndex
        mCellImages.Remove(key)
        Dim st As New Style
        If FetchRowStyles Then RaiseEvent FetchRowStyle(Me, New FetchRowStyleEventArgs(e.RowIndex, st))
        If e.ColumnIndex < mColumns.Count AndAlso mColumns(e.ColumnIndex).Display.FetchStyle Then
            RaiseEvent FetchCellStyle(Me, New FetchCellStyleEventArgs(e.RowIndex, e.ColumnIndex, st))
        End If
        If Not st.ForeColor.IsEmpty Then e.CellStyle.ForeColor = st.ForeColor
        If Not st.BackColor.IsEmpty Then e.CellStyle.BackColor = st.BackColor
        If st.ForegroundImage IsNot Nothing Then
            mCellImages(key) = st.ForegroundImage
            If st.ForeGroundPicturePosition = ForeGroundPicturePositionEnum.PictureOnly Then e.Value = ""
        End If
    End Sub

    Private Sub View_CellPainting(ByVal sender As Object, ByVal e As DataGridViewCellPaintingEventArgs) Handles View.CellPainting
        Dim img As Image = Nothing
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Exit Sub
        If Not mCellImages.TryGetValue(CLng(e.RowIndex) << 16 Or e.ColumnIndex, img) Then Exit Sub
        e.Paint(e.CellBounds, DataGridViewPaintParts.All)
        e.Graphics.DrawImage(img, e.CellBounds.Left + 2, e.CellBounds.Top + (e.CellBounds.Height - img.Height) \ 2, img.Width, img.Height)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' The user moved: a single-select grid drops its selection first (Mono's view raises this
    ''' before it handles the click, so a row the RowColChange handler selects is kept).
    ''' </summary>
    Private Sub View_CurrentCellChanged(ByVal sender As Object, ByVal e As EventArgs) Handles View.CurrentCellChanged
        If mMoving OrElse View.CurrentCell Is Nothing Then Exit Sub
        Dim last As Integer = mPos
        mPos = View.CurrentCell.RowIndex
        If Not View.MultiSelect AndAlso last <> mPos Then mSel.Clear()
        RaiseEvent RowColChange(Me, New RowColChangeEventArgs)
    End Sub

    ''' <summary>
    ''' The rows the user selects are the selection; a click that selects a cell leaves it, and
    ''' its highlight comes back once the click is handled.
    ''' </summary>
    Private Sub View_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles View.SelectionChanged
        If mMoving OrElse mSyncing Then Exit Sub
        If View.SelectedRows.Count > 0 Then
            mSel.Clear()
            For Each r As DataGridViewRow In View.SelectedRows
                mSel.Add(r.Index)
            Next
            mSel.Sort()
        ElseIf mSel.Count > 0 AndAlso IsHandleCreated Then
            BeginInvoke(New MethodInvoker(AddressOf ShowSelection))
        End If
        RaiseEvent SelChange(Me, New CancelEventArgs)
    End Sub

    ''' <summary>A value that no item of a drop-down column shows is left as it is.</summary>
    Private Sub View_DataError(ByVal sender As Object, ByVal e As DataGridViewDataErrorEventArgs) Handles View.DataError
        If TypeOf View.Columns(e.ColumnIndex) Is DataGridViewComboBoxColumn Then e.ThrowException = False
    End Sub

    Private Sub View_ColumnHeaderMouseClick(ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs) Handles View.ColumnHeaderMouseClick
        RaiseEvent HeadClick(Me, New ColEventArgs(e.ColumnIndex))
    End Sub

    Private Sub View_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles View.DoubleClick
        OnDoubleClick(e)
    End Sub
#End Region

    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit
    End Sub
End Class

''' <summary>The bookmarks of the rows selected in the grid.</summary>
Public Class SelectedRowCollection
    Implements IEnumerable

    Private ReadOnly mGrid As C1TrueDBGrid

    Friend Sub New(ByVal grid As C1TrueDBGrid)
        mGrid = grid
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Return mGrid.Selected.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal index As Integer) As Integer
        Get
            Return mGrid.Selected(index)
        End Get
    End Property

    Public Sub Add(ByVal bookmark As Integer)
        If Not mGrid.Selected.Contains(bookmark) Then mGrid.Selected.Add(bookmark)
        mGrid.ShowSelection()
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return mGrid.Selected.ToList().GetEnumerator()
    End Function
End Class
