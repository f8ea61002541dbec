' Stand-in for the DevExpress grid (DevExpress.XtraGrid with DevExpress.Data and DevExpress.Utils),
' a third-party control that can't be had here: a small working grid with only the members
' frmCriteria calls. GridControl hosts a WinForms DataGridView bound to its DataSource (a
' DataTable); its MainView, a GridView, gives the columns by field name, the selected row
' handles (row indexes as shown, after the sort of the columns' SortOrder) and their cell
' values, and raises SelectionChanged, DoubleClick, CustomDrawCell and CustomDrawColumnHeader.

Namespace DevExpress.Data
    Public Enum ColumnSortOrder
        None
        Ascending
        Descending
    End Enum

    ''' <summary>
    ''' Arguments of this stub carry nothing, while DevExpress's SelectionChangedEventArgs gives the
    ''' Action and the ControllerRow of the change.
    ''' </summary>
    Public Class SelectionChangedEventArgs
        Inherits EventArgs
    End Class
End Namespace

Namespace DevExpress.Utils
    Public Enum HorzAlignment
        [Default]
    End Enum

    Public Enum VertAlignment
        Center
    End Enum

    Public Class TextOptions
        Public Property HAlignment() As HorzAlignment
        Public Property VAlignment() As VertAlignment
    End Class

    Public Class AppearanceObject
        Public Property ForeColor() As Color
        Public ReadOnly Property TextOptions() As New TextOptions

        ''' <summary>
        ''' BeginUpdate and EndUpdate do nothing in this stub, and nothing listens to appearance
        ''' changes. In DevExpress, changes made between them are announced once at EndUpdate.
        ''' </summary>
        Public Sub BeginUpdate()
        End Sub

        Public Sub EndUpdate()
        End Sub
    End Class
End Namespace

Namespace DevExpress.Utils.Drawing
    Public Class ObjectPainter
    End Class

    ''' <summary>Paints the sort glyph of a column header.</summary>
    Public Class SortedShapeObjectPainter
        Inherits ObjectPainter
    End Class

    Public Class ObjectInfoArgs
        Public Property Bounds() As Rectangle
    End Class

    Public Class DrawElementInfo
        Public Sub New(ByVal painter As ObjectPainter, ByVal info As ObjectInfoArgs)
            ElementPainter = painter
            ElementInfo = info
        End Sub

        Public ReadOnly Property ElementPainter() As ObjectPainter
        Public ReadOnly Property ElementInfo() As ObjectInfoArgs
    End Class
End Namespace

Namespace DevExpress.XtraGrid.Columns
    Public Class OptionsColumn
        Public Property AllowMove() As Boolean = True
    End Class

    Public Class GridColumn
        Friend View As DevExpress.XtraGrid.Views.Grid.GridView
        Private mSortOrder As DevExpress.Data.ColumnSortOrder

        Friend Sub New(ByVal view As DevExpress.XtraGrid.Views.Grid.GridView, ByVal fieldName As String)
            Me.View = view
            Me.FieldName = fieldName
        End Sub

        Public ReadOnly Property FieldName() As String
        ''' <summary>
        ''' The stub never reads AppearanceCell, so a column's colors and text options don't reach
        ''' its cells, as they would in DevExpress.
        ''' </summary>
        Public ReadOnly Property AppearanceCell() As New DevExpress.Utils.AppearanceObject
        Public ReadOnly Property OptionsColumn() As New OptionsColumn

        Private ReadOnly Property Shown() As DataGridViewColumn
            Get
                Return View.GridControl.ViewColumn(FieldName)
            End Get
        End Property

        Public Property Caption() As String
            Get
                Return Shown.HeaderText
            End Get
            Set(ByVal value As String)
                Shown.HeaderText = value
            End Set
        End Property

        Public Property Width() As Integer
            Get
                Return Shown.Width
            End Get
            Set(ByVal value As Integer)
                Shown.Width = value
            End Set
        End Property

        Public Property Visible() As Boolean
            Get
                Return Shown.Visible
            End Get
            Set(ByVal value As Boolean)
                Shown.Visible = value
            End Set
        End Property

        ''' <summary>The rows are shown sorted on this column in this order.</summary>
        Public Property SortOrder() As DevExpress.Data.ColumnSortOrder
            Get
                Return mSortOrder
            End Get
            Set(ByVal value As DevExpress.Data.ColumnSortOrder)
                mSortOrder = value
                View.GridControl.ApplySort()
            End Set
        End Property
    End Class

    Public Class GridColumnCollection
        Private ReadOnly mView As DevExpress.XtraGrid.Views.Grid.GridView
        Private ReadOnly mColumns As New Dictionary(Of String, GridColumn)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(ByVal view As DevExpress.XtraGrid.Views.Grid.GridView)
            mView = view
        End Sub

        ''' <summary>The column of a field of the data source.</summary>
        Default Public ReadOnly Property Item(ByVal fieldName As String) As GridColumn
            Get
                ' Any name gets a column here, even one that is not a field of the data source.
                ' Caption, Width or Visible on such a column then throw. The DevExpress indexer
                ' gives Nothing for an unknown field name.
                If Not mColumns.ContainsKey(fieldName) Then mColumns(fieldName) = New GridColumn(mView, fieldName)
                Return mColumns(fieldName)
            End Get
        End Property

        Friend ReadOnly Property All() As IEnumerable(Of GridColumn)
            Get
                Return mColumns.Values
            End Get
        End Property
    End Class
End Namespace

Namespace DevExpress.XtraGrid.Views.Base
    Public Enum ShowFilterPanelMode
        Never
    End Enum

    Public Class BaseView
        Implements ISupportInitialize

        Public Property Name() As String = ""
        Public Property PaintStyleName() As String = ""

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>
    ''' Unlike DevExpress, these arguments carry no RowHandle, Column, CellValue, Graphics or
    ''' Bounds. The grid ignores Handled and takes only Appearance.ForeColor.
    ''' </summary>
    Public Class RowCellCustomDrawEventArgs
        Inherits EventArgs

        Public ReadOnly Property Appearance() As New DevExpress.Utils.AppearanceObject
        Public Property Handled() As Boolean
    End Class
End Namespace

Namespace DevExpress.XtraGrid.Views.Grid
    Public Enum DrawFocusRectStyle
        RowFocus
    End Enum

    Public Class OptionsBehavior
        Public Property Editable() As Boolean = True
    End Class

    Public Class OptionsCustomization
        Public Property AllowColumnMoving() As Boolean = True
        Public Property AllowFilter() As Boolean = True
    End Class

    Public Class OptionsPrint
        Public Property UsePrintStyles() As Boolean
    End Class

    Public Class OptionsSelection
        Public Property EnableAppearanceFocusedCell() As Boolean = True
        Public Property EnableAppearanceHideSelection() As Boolean = True
        ''' <summary>
        ''' The stub ignores MultiSelect, because the DataGridView always allows several selected
        ''' rows. DevExpress allows one when MultiSelect is False, its default.
        ''' </summary>
        Public Property MultiSelect() As Boolean
        Public Property UseIndicatorForSelection() As Boolean = True
    End Class

    Public Class OptionsView
        Public Property RowAutoHeight() As Boolean
        Public Property ShowAutoFilterRow() As Boolean
        Public Property ShowDetailButtons() As Boolean = True
        ''' <summary>
        ''' Never is the only member of the enum, so this defaults to Never. DevExpress defaults it
        ''' to Default.
        ''' </summary>
        Public Property ShowFilterPanelMode() As DevExpress.XtraGrid.Views.Base.ShowFilterPanelMode
        Public Property ShowGroupPanel() As Boolean = True
        Public Property ShowIndicator() As Boolean = True
    End Class

    ''' <summary>What a column header is drawn from: its inner elements (here the sort glyph).</summary>
    Public Class HeaderObjectInfoArgs
        Inherits DevExpress.Utils.Drawing.ObjectInfoArgs

        Public ReadOnly Property InnerElements() As New List(Of DevExpress.Utils.Drawing.DrawElementInfo)
        Friend Caption As String
        Friend Appearance As New DevExpress.Utils.AppearanceObject
        Friend Graphics As Graphics
    End Class

    ''' <summary>Draws a column header: its background, caption and the inner elements whose bounds are not empty.</summary>
    Public Class HeaderObjectPainter
        Public Sub DrawObject(ByVal info As HeaderObjectInfoArgs)
            Dim g As Graphics = info.Graphics
            g.FillRectangle(SystemBrushes.Control, info.Bounds)
            g.DrawRectangle(SystemPens.ControlDark, info.Bounds.X, info.Bounds.Y, info.Bounds.Width - 1, info.Bounds.Height - 1)
            Using b As New SolidBrush(If(info.Appearance.ForeColor.IsEmpty, SystemColors.ControlText, info.Appearance.ForeColor))
                g.DrawString(info.Caption, SystemFonts.DefaultFont, b, New RectangleF(info.Bounds.X + 3, info.Bounds.Y + 3, info.Bounds.Width - 20, info.Bounds.Height - 3))
            End Using
            For Each el As DevExpress.Utils.Drawing.DrawElementInfo In info.InnerElements
                If Not el.ElementInfo.Bounds.IsEmpty Then g.FillPolygon(SystemBrushes.ControlDark, New Point() {
                    New Point(el.ElementInfo.Bounds.Left, el.ElementInfo.Bounds.Bottom), New Point(el.ElementInfo.Bounds.Right, el.ElementInfo.Bounds.Bottom),
                    New Point((el.ElementInfo.Bounds.Left + el.ElementInfo.Bounds.Right) \ 2, el.ElementInfo.Bounds.Top)})
            Next
        End Sub
    End Class

    Public Class ColumnHeaderCustomDrawEventArgs
        Inherits EventArgs

        Friend Sub New(ByVal column As DevExpress.XtraGrid.Columns.GridColumn, ByVal graphics As Graphics, ByVal info As HeaderObjectInfoArgs)
            Me.Column = column
            Me.Graphics = graphics
            Me.Info = info
        End Sub

        Public ReadOnly Property Column() As DevExpress.XtraGrid.Columns.GridColumn
        Public ReadOnly Property Graphics() As Graphics
        Public ReadOnly Property Info() As HeaderObjectInfoArgs
        Public ReadOnly Property Painter() As New HeaderObjectPainter

        Public ReadOnly Property Appearance() As DevExpress.Utils.AppearanceObject
            Get
                Return Info.Appearance
            End Get
        End Property

        Public Property Handled() As Boolean
    End Class

    Public Class GridView
        Inherits DevExpress.XtraGrid.Views.Base.BaseView

        Private mGridControl As DevExpress.XtraGrid.GridControl

        Public Event SelectionChanged(ByVal sender As Object, ByVal e As DevExpress.Data.SelectionChangedEventArgs)
        Public Event DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        Public Event CustomDrawCell(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.RowCellCustomDrawEventArgs)
        Public Event CustomDrawColumnHeader(ByVal sender As Object, ByVal e As ColumnHeaderCustomDrawEventArgs)

        Public Sub New()
            Columns = New DevExpress.XtraGrid.Columns.GridColumnCollection(Me)
        End Sub

        Public ReadOnly Property Columns() As DevExpress.XtraGrid.Columns.GridColumnCollection
        Public ReadOnly Property OptionsBehavior() As New OptionsBehavior
        Public ReadOnly Property OptionsCustomization() As New OptionsCustomization
        Public ReadOnly Property OptionsPrint() As New OptionsPrint
        Public ReadOnly Property OptionsSelection() As New OptionsSelection
        Public ReadOnly Property OptionsView() As New OptionsView
        Public Property FocusRectStyle() As DrawFocusRectStyle

        Public Property GridControl() As DevExpress.XtraGrid.GridControl
            Get
                Return mGridControl
            End Get
            Set(ByVal value As DevExpress.XtraGrid.GridControl)
                mGridControl = value
                If value IsNot Nothing Then value.MainView = Me
            End Set
        End Property

        ''' <summary>The handles (indexes as shown) of the selected rows.</summary>
        Public Function GetSelectedRows() As Integer()
            Dim rows As New List(Of Integer)
            For Each r As DataGridViewRow In mGridControl.ViewRows
                If r.Selected Then rows.Add(r.Index)
            Next
            rows.Sort()
            Return rows.ToArray()
        End Function

        Public Function GetRowCellValue(ByVal rowHandle As Integer, ByVal fieldName As String) As Object
            ' An out-of-range handle throws from the row collection here. DevExpress gives Nothing
            ' for an invalid row handle.
            Dim item As DataRowView = TryCast(mGridControl.ViewRows(rowHandle).DataBoundItem, DataRowView)
            If item Is Nothing Then Return Nothing
            Return item(fieldName)
        End Function

        Friend Sub OnSelectionChanged()
            RaiseEvent SelectionChanged(Me, New DevExpress.Data.SelectionChangedEventArgs)
        End Sub

        Friend Sub OnDoubleClick()
            RaiseEvent DoubleClick(Me, EventArgs.Empty)
        End Sub

        Friend Sub OnCustomDrawCell(ByVal e As DevExpress.XtraGrid.Views.Base.RowCellCustomDrawEventArgs)
            RaiseEvent CustomDrawCell(Me, e)
        End Sub

        Friend Sub OnCustomDrawColumnHeader(ByVal e As ColumnHeaderCustomDrawEventArgs)
            RaiseEvent CustomDrawColumnHeader(Me, e)
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraGrid
    ''' <summary>The grid control: shows the rows of DataSource through its MainView.</summary>
    Public Class GridControl
        Inherits Control
        Implements ISupportInitialize

        Private WithEvents Shown As New DataGridView
        Private mMainView As DevExpress.XtraGrid.Views.Grid.GridView
        Private mDataSource As Object

        Public Sub New()
            Shown.Dock = DockStyle.Fill
            Shown.ReadOnly = True
            Shown.AllowUserToAddRows = False
            Shown.AllowUserToDeleteRows = False
            Shown.RowHeadersVisible = False
            Shown.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            Shown.MultiSelect = True
            Shown.BackgroundColor = SystemColors.Window
            Controls.Add(Shown)
        End Sub

        Public ReadOnly Property ViewCollection() As New List(Of DevExpress.XtraGrid.Views.Base.BaseView)
        Public ReadOnly Property EmbeddedNavigator() As New Control

        Public Property MainView() As DevExpress.XtraGrid.Views.Grid.GridView
            Get
                Return mMainView
            End Get
            Set(ByVal value As DevExpress.XtraGrid.Views.Grid.GridView)
                mMainView = value
            End Set
        End Property

        ''' <summary>The rows shown: a DataTable, a column to each of its fields.</summary>
        Public Property DataSource() As Object
            Get
                Return mDataSource
            End Get
            Set(ByVal value As Object)
                mDataSource = value
                Shown.AutoGenerateColumns = False
                Shown.Columns.Clear()
                If TypeOf value Is DataTable Then
                    For Each dc As DataColumn In CType(value, DataTable).Columns
                        Shown.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = dc.ColumnName, .HeaderText = dc.ColumnName,
                            .SortMode = DataGridViewColumnSortMode.Programmatic})
                    Next
                End If
                Shown.DataSource = value
                ApplySort()
            End Set
        End Property

        Friend ReadOnly Property ViewRows() As DataGridViewRowCollection
            Get
                Return Shown.Rows
            End Get
        End Property

        Friend Function ViewColumn(ByVal fieldName As String) As DataGridViewColumn
            For Each c As DataGridViewColumn In Shown.Columns
                If String.Compare(c.DataPropertyName, fieldName, True) = 0 Then Return c
            Next
            Throw New ArgumentException("No column for field " & fieldName)
        End Function

        ''' <summary>Sorts the rows on the columns whose SortOrder is set.</summary>
        Friend Sub ApplySort()
            Dim table As DataTable = TryCast(mDataSource, DataTable)
            If table Is Nothing OrElse mMainView Is Nothing Then Exit Sub
            Dim keys As New List(Of String)
            For Each col As DevExpress.XtraGrid.Columns.GridColumn In mMainView.Columns.All
                If col.SortOrder <> DevExpress.Data.ColumnSortOrder.None AndAlso table.Columns.Contains(col.FieldName) Then
                    keys.Add(col.FieldName & If(col.SortOrder = DevExpress.Data.ColumnSortOrder.Descending, " DESC", " ASC"))
                End If
            Next
            table.DefaultView.Sort = String.Join(", ", keys)
        End Sub

        Private Function ColumnOf(ByVal index As Integer) As DevExpress.XtraGrid.Columns.GridColumn
            Return mMainView.Columns(Shown.Columns(index).DataPropertyName)
        End Function

        Private Sub Shown_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Shown.SelectionChanged
            If mMainView IsNot Nothing Then mMainView.OnSelectionChanged()
        End Sub

        Private Sub Shown_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles Shown.DoubleClick
            If mMainView IsNot Nothing Then mMainView.OnDoubleClick()
            OnDoubleClick(e)
        End Sub

        ''' <summary>
        ''' The custom draw event fires during formatting, once per cell, with no row or column to
        ''' tell the handler which cell it is.
        ''' </summary>
        Private Sub Shown_CellFormatting(ByVal sender As Object, ByVal e As DataGridViewCellFormattingEventArgs) Handles Shown.CellFormatting
            If mMainView Is Nothing OrElse e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Exit Sub
            Dim args As New DevExpress.XtraGrid.Views.Base.RowCellCustomDrawEventArgs
            mMainView.OnCustomDrawCell(args)
            If Not args.Appearance.ForeColor.IsEmpty Then e.CellStyle.ForeColor = args.Appearance.ForeColor
        End Sub

        Private Sub Shown_CellPainting(ByVal sender As Object, ByVal e As DataGridViewCellPaintingEventArgs) Handles Shown.CellPainting
            If mMainView Is Nothing OrElse e.RowIndex <> -1 OrElse e.ColumnIndex < 0 Then Exit Sub
            Dim col As DevExpress.XtraGrid.Columns.GridColumn = ColumnOf(e.ColumnIndex)
            Dim info As New DevExpress.XtraGrid.Views.Grid.HeaderObjectInfoArgs With {.Bounds = e.CellBounds, .Caption = CStr(e.FormattedValue), .Graphics = e.Graphics}
            If col.SortOrder <> DevExpress.Data.ColumnSortOrder.None Then
                info.InnerElements.Add(New DevExpress.Utils.Drawing.DrawElementInfo(New DevExpress.Utils.Drawing.SortedShapeObjectPainter,
                    New DevExpress.Utils.Drawing.ObjectInfoArgs With {.Bounds = New Rectangle(e.CellBounds.Right - 16, e.CellBounds.Top + (e.CellBounds.Height - 8) \ 2, 9, 8)}))
            End If
            Dim args As New DevExpress.XtraGrid.Views.Grid.ColumnHeaderCustomDrawEventArgs(col, e.Graphics, info)
            mMainView.OnCustomDrawColumnHeader(args)
            If Not args.Handled Then args.Painter.DrawObject(info)
            e.Handled = True
        End Sub

        ''' <summary>
        ''' BeginInit and EndInit do nothing in this stub. DevExpress holds off layout and data
        ''' updates between them.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace
