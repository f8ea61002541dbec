' Stand-in for ComponentOne's C1.Win.C1TrueDBGrid columns (third-party, not available here):
' the data columns of the grid, their value items (stored value <-> displayed text) and the
' display columns of a split. Only the members the parts call.

''' <summary>A column of the grid: the field it shows, its caption and its value items.</summary>
Public Class C1DataColumn
    Friend Grid As C1TrueDBGrid
    Private mCaption As String = ""
    Private ReadOnly mValueItems As New ValueItems
    Private ReadOnly mDisplay As New C1DisplayColumn(Me)

    Public Sub New()
    End Sub

    Public Sub New(ByVal caption As String, ByVal dataField As String)
        mCaption = caption
        Me.DataField = dataField
    End Sub

    Public Property Caption() As String
        Get
            Return mCaption
        End Get
        Set(ByVal value As String)
            mCaption = value
            If Grid IsNot Nothing Then Grid.ColumnChanged(Me)
        End Set
    End Property

    ''' <summary>The field of the data source the column shows; empty: the field at the column's index.</summary>
    Public Property DataField() As String = ""

    Public ReadOnly Property ValueItems() As ValueItems
        Get
            Return mValueItems
        End Get
    End Property

    Friend ReadOnly Property Display() As C1DisplayColumn
        Get
            Return mDisplay
        End Get
    End Property

    Friend ReadOnly Property Index() As Integer
        Get
            Return Grid.Columns.IndexOf(Me)
        End Get
    End Property

    ''' <summary>The value of the current row.</summary>
    Public Property Value() As Object
        Get
            Return CellValue(Grid.Bookmark)
        End Get
        Set(ByVal value As Object)
            Grid.SetCellValue(Grid.Bookmark, Index, value)
        End Set
    End Property

    ''' <summary>The text the current row shows (the display value where the value items translate).</summary>
    Public Property Text() As String
        Get
            Return CellText(Grid.Bookmark)
        End Get
        Set(ByVal value As String)
            Grid.SetCellValue(Grid.Bookmark, Index, mValueItems.ToValue(value))
        End Set
    End Property

    Friend Function CellValue(ByVal row As Integer) As Object
        Return Grid.GetCellValue(row, Index)
    End Function

    Public Function CellText(ByVal row As Integer) As String
        Return FormatText(CellValue(row))
    End Function

    Friend Function FormatText(ByVal value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        If mValueItems.Translate Then
            Dim item As ValueItem = mValueItems.Find(value)
            If item IsNot Nothing Then Return CStr(item.DisplayValue)
        End If
        Return CStr(value)
    End Function
End Class

Public Class C1DataColumnCollection
    Inherits System.Collections.ObjectModel.Collection(Of C1DataColumn)

    Private ReadOnly mGrid As C1TrueDBGrid

    Friend Sub New(ByVal grid As C1TrueDBGrid)
        mGrid = grid
    End Sub

    ''' <summary>The column of that caption, or else of that data field.</summary>
    Default Public Overloads ReadOnly Property Item(ByVal name As String) As C1DataColumn
        Get
            For Each col As C1DataColumn In Me
                If String.Compare(col.Caption, name, True) = 0 Then Return col
            Next
            For Each col As C1DataColumn In Me
                If String.Compare(col.DataField, name, True) = 0 Then Return col
            Next
            Throw New ArgumentException("No column named " & name)
        End Get
    End Property

    Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As C1DataColumn)
        item.Grid = mGrid
        MyBase.InsertItem(index, item)
        mGrid.ColumnsChanged()
    End Sub

    Protected Overrides Sub RemoveItem(ByVal index As Integer)
        MyBase.RemoveItem(index)
        mGrid.ColumnsChanged()
    End Sub

    Protected Overrides Sub ClearItems()
        MyBase.ClearItems()
        mGrid.ColumnsChanged()
    End Sub
End Class

''' <summary>One stored value of a column and the text shown for it.</summary>
Public Class ValueItem
    Public Sub New()
    End Sub

    Public Sub New(ByVal value As Object, ByVal displayValue As Object)
        Me.Value = value
        Me.DisplayValue = displayValue
    End Sub

    Public Property Value() As Object
    Public Property DisplayValue() As Object
End Class

Public Class ValueItemCollection
    Inherits System.Collections.ObjectModel.Collection(Of ValueItem)
End Class

''' <summary>The value items of a column; with Translate the grid shows DisplayValue for Value.</summary>
Public Class ValueItems
    Private ReadOnly mValues As New ValueItemCollection

    Public Property Translate() As Boolean
    Public Property Validate() As Boolean
    Public Property CycleOnClick() As Boolean
    Public Property Presentation() As PresentationEnum = PresentationEnum.Normal

    Public ReadOnly Property Values() As ValueItemCollection
        Get
            Return mValues
        End Get
    End Property

    Friend Function Find(ByVal value As Object) As ValueItem
        For Each item As ValueItem In mValues
            If item.Value IsNot Nothing AndAlso CStr(item.Value) = CStr(value) Then Return item
        Next
        Return Nothing
    End Function

    ''' <summary>The stored value for a typed text: the value of the item that displays it, else the text.</summary>
    Friend Function ToValue(ByVal text As Object) As Object
        If Translate Then
            For Each item As ValueItem In mValues
                If item.DisplayValue IsNot Nothing AndAlso CStr(item.DisplayValue) = CStr(text) Then Return item.Value
            Next
        End If
        Return text
    End Function
End Class

''' <summary>How a column of a split is shown: width, visibility, lock and style.</summary>
Public Class C1DisplayColumn
    Private ReadOnly mColumn As C1DataColumn
    Private mWidth As Integer = 100
    Private mVisible As Boolean = True
    Private mLocked As Boolean
    Private mAllowSizing As Boolean = True
    Private ReadOnly mStyle As New Style

    Friend Sub New(ByVal column As C1DataColumn)
        mColumn = column
        AddHandler mStyle.Changed, AddressOf Changed
    End Sub

    Public Property Width() As Integer
        Get
            Return mWidth
        End Get
        Set(ByVal value As Integer)
            mWidth = value
            Changed()
        End Set
    End Property

    Public Property Visible() As Boolean
        Get
            Return mVisible
        End Get
        Set(ByVal value As Boolean)
            mVisible = value
            Changed()
        End Set
    End Property

    Public Property Locked() As Boolean
        Get
            Return mLocked
        End Get
        Set(ByVal value As Boolean)
            mLocked = value
            Changed()
        End Set
    End Property

    Public Property AllowSizing() As Boolean
        Get
            Return mAllowSizing
        End Get
        Set(ByVal value As Boolean)
            mAllowSizing = value
            Changed()
        End Set
    End Property

    Public Property AllowFocus() As Boolean = True

    ''' <summary>True: the grid raises FetchCellStyle for the cells of this column.</summary>
    Public Property FetchStyle() As Boolean

    Public ReadOnly Property Style() As Style
        Get
            Return mStyle
        End Get
    End Property

    Private Sub Changed()
        If mColumn.Grid IsNot Nothing Then mColumn.Grid.ColumnChanged(mColumn)
    End Sub
End Class

Public Class C1DisplayColumnCollection
    Private ReadOnly mGrid As C1TrueDBGrid

    Friend Sub New(ByVal grid As C1TrueDBGrid)
        mGrid = grid
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As C1DisplayColumn
        Get
            Return mGrid.Columns(index).Display
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal name As String) As C1DisplayColumn
        Get
            Return mGrid.Columns(name).Display
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return mGrid.Columns.Count
        End Get
    End Property
End Class

''' <summary>A split (a vertical pane) of the grid; this grid has one.</summary>
Public Class Split
    Private ReadOnly mDisplayColumns As C1DisplayColumnCollection

    Friend Sub New(ByVal grid As C1TrueDBGrid)
        mDisplayColumns = New C1DisplayColumnCollection(grid)
    End Sub

    Public ReadOnly Property DisplayColumns() As C1DisplayColumnCollection
        Get
            Return mDisplayColumns
        End Get
    End Property
End Class

Public Class SplitCollection
    Private ReadOnly mSplit As Split

    Friend Sub New(ByVal grid As C1TrueDBGrid)
        mSplit = New Split(grid)
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As Split
        Get
            If index <> 0 Then Throw New ArgumentOutOfRangeException("index")
            Return mSplit
        End Get
    End Property
End Class
