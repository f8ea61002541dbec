''' <summary>
''' A two-dimensional array of values (rows, columns) that a grid shows: BindToGrid binds the grid
''' to the array's rows, one field per column, and the grid reads the values in place, so a
''' List.Refresh() after a change of Value shows it.
''' </summary>
Public Class GXArray
    Implements IList, ITypedList

    Private Data(,) As Object
    Private LB1 As Integer
    Private LB2 As Integer
    Private NbRows As Integer
    Private NbCols As Integer

    ''' <summary>
    ''' Sizes the array to rows FirstRow..LastRow and columns FirstCol..LastCol; the values whose
    ''' row and column are still within the bounds are kept. LastRow = FirstRow - 1 gives an empty
    ''' array.
    ''' </summary>
    Public Sub [Redim](ByVal FirstRow As Integer, ByVal LastRow As Integer, ByVal FirstCol As Integer, ByVal LastCol As Integer)
        Dim Old(,) As Object = Data, OldLB1 As Integer = LB1, OldLB2 As Integer = LB2, OldRows As Integer = NbRows, OldCols As Integer = NbCols
        LB1 = FirstRow
        LB2 = FirstCol
        NbRows = Math.Max(0, LastRow - FirstRow + 1)
        NbCols = Math.Max(0, LastCol - FirstCol + 1)
        ReDim Data(Math.Max(NbRows, 1) - 1, Math.Max(NbCols, 1) - 1)
        For Row As Integer = Math.Max(OldLB1, LB1) To Math.Min(OldLB1 + OldRows, LB1 + NbRows) - 1
            For Col As Integer = Math.Max(OldLB2, LB2) To Math.Min(OldLB2 + OldCols, LB2 + NbCols) - 1
                Data(Row - LB1, Col - LB2) = Old(Row - OldLB1, Col - OldLB2)
            Next
        Next
    End Sub

    Public Property Value(ByVal Row As Integer, ByVal Col As Integer) As Object
        Get
            Return Data(Row - LB1, Col - LB2)
        End Get
        Set(ByVal v As Object)
            Data(Row - LB1, Col - LB2) = v
        End Set
    End Property

    Public ReadOnly Property NumberOfRows() As Integer
        Get
            Return NbRows
        End Get
    End Property

    ''' <summary>The lowest index of Dimension: 1 for the rows, 2 for the columns.</summary>
    Public Function LowerBound(ByVal Dimension As Integer) As Integer
        Return If(Dimension = 1, LB1, LB2)
    End Function

    ''' <summary>The highest index of Dimension: 1 for the rows, 2 for the columns.</summary>
    Public Function UpperBound(ByVal Dimension As Integer) As Integer
        Return If(Dimension = 1, LB1 + NbRows - 1, LB2 + NbCols - 1)
    End Function

    ''' <summary>Inserts an empty row (Dimension 1) or column (Dimension 2) at Index.</summary>
    Public Sub Insert(ByVal Dimension As Integer, ByVal Index As Integer)
        Resize(Dimension, Index, 1)
    End Sub

    ''' <summary>Removes the row (Dimension 1) or column (Dimension 2) at Index.</summary>
    Public Sub Delete(ByVal Dimension As Integer, ByVal Index As Integer)
        Resize(Dimension, Index, -1)
    End Sub

    Public Sub RemoveRowAt(ByVal Row As Integer)
        Delete(1, Row)
    End Sub

    ''' <summary>Adds (Count = 1) or removes (Count = -1) one row or column at Index.</summary>
    Private Sub Resize(ByVal Dimension As Integer, ByVal Index As Integer, ByVal Count As Integer)
        Dim Rows As Integer = NbRows + If(Dimension = 1, Count, 0)
        Dim Cols As Integer = NbCols + If(Dimension = 2, Count, 0)
        Dim At As Integer = Index - If(Dimension = 1, LB1, LB2)
        Dim NewData(Math.Max(Rows, 1) - 1, Math.Max(Cols, 1) - 1) As Object
        For R As Integer = 0 To NbRows - 1
            For C As Integer = 0 To NbCols - 1
                Dim Pos As Integer = If(Dimension = 1, R, C)
                If Count < 0 AndAlso Pos = At Then Continue For
                Dim Shift As Integer = If(Pos >= At, Count, 0)
                If Dimension = 1 Then
                    NewData(R + Shift, C) = Data(R, C)
                Else
                    NewData(R, C + Shift) = Data(R, C)
                End If
            Next
        Next
        Data = NewData
        NbRows = Rows
        NbCols = Cols
    End Sub

    ''' <summary>
    ''' Binds Grid (a C1 TrueDBGrid) to the array: one row object per array row, one field per
    ''' column, named by its index.
    ''' </summary>
    Public Sub BindToGrid(ByVal Grid As C1.Win.C1TrueDBGrid.C1TrueDBGrid)
        Grid.DataSource = Nothing
        Grid.DataSource = Me
    End Sub

#Region "Binding"
    ''' <summary>One row of the array as the grid sees it.</summary>
    Private Class GXRow
        Public ReadOnly Owner As GXArray
        Public ReadOnly Index As Integer
        Public Sub New(ByVal Owner As GXArray, ByVal Index As Integer)
            Me.Owner = Owner
            Me.Index = Index
        End Sub
    End Class

    ''' <summary>One column of the array as a field of its rows.</summary>
    Private Class GXColumn
        Inherits PropertyDescriptor
        Private ReadOnly Col As Integer
        Public Sub New(ByVal Col As Integer)
            MyBase.New(CStr(Col), Nothing)
            Me.Col = Col
        End Sub
        Public Overrides Function GetValue(ByVal component As Object) As Object
            Dim R As GXRow = DirectCast(component, GXRow)
            If R.Index - R.Owner.LB1 >= R.Owner.NbRows Then Return Nothing
            Return R.Owner.Value(R.Index, Col)
        End Function
        Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
            Dim R As GXRow = DirectCast(component, GXRow)
            R.Owner.Value(R.Index, Col) = value
        End Sub
        Public Overrides ReadOnly Property ComponentType() As Type
            Get
                Return GetType(GXRow)
            End Get
        End Property
        Public Overrides ReadOnly Property PropertyType() As Type
            Get
                Return GetType(Object)
            End Get
        End Property
        Public Overrides ReadOnly Property IsReadOnly() As Boolean
            Get
                Return False
            End Get
        End Property
        Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
            Return False
        End Function
        Public Overrides Sub ResetValue(ByVal component As Object)
        End Sub
        Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
            Return False
        End Function
    End Class

    Private Function GetItemProperties(ByVal listAccessors() As PropertyDescriptor) As PropertyDescriptorCollection Implements ITypedList.GetItemProperties
        Dim Cols(NbCols - 1) As PropertyDescriptor
        For C As Integer = 0 To NbCols - 1
            Cols(C) = New GXColumn(LB2 + C)
        Next
        Return New PropertyDescriptorCollection(Cols)
    End Function

    Private Function GetListName(ByVal listAccessors() As PropertyDescriptor) As String Implements ITypedList.GetListName
        Return String.Empty
    End Function

    Private ReadOnly Property Count() As Integer Implements ICollection.Count
        Get
            Return NbRows
        End Get
    End Property

    Private Property Item(ByVal index As Integer) As Object Implements IList.Item
        Get
            Return New GXRow(Me, LB1 + index)
        End Get
        Set(ByVal v As Object)
        End Set
    End Property

    Private Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Dim Rows As New List(Of Object)
        For R As Integer = 0 To NbRows - 1
            Rows.Add(New GXRow(Me, LB1 + R))
        Next
        Return Rows.GetEnumerator()
    End Function

    Private ReadOnly Property IsReadOnly() As Boolean Implements IList.IsReadOnly
        Get
            Return True
        End Get
    End Property
    Private ReadOnly Property IsFixedSize() As Boolean Implements IList.IsFixedSize
        Get
            Return True
        End Get
    End Property
    Private ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
        Get
            Return Me
        End Get
    End Property
    Private ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
        Get
            Return False
        End Get
    End Property
    Private Function Add(ByVal value As Object) As Integer Implements IList.Add
        Throw New NotSupportedException()
    End Function
    Private Sub Clear() Implements IList.Clear
        Throw New NotSupportedException()
    End Sub
    Private Function Contains(ByVal value As Object) As Boolean Implements IList.Contains
        Return IndexOf(value) >= 0
    End Function
    Private Function IndexOf(ByVal value As Object) As Integer Implements IList.IndexOf
        Dim R As GXRow = TryCast(value, GXRow)
        If R Is Nothing OrElse R.Owner IsNot Me Then Return -1
        Return R.Index - LB1
    End Function
    Private Sub InsertItem(ByVal index As Integer, ByVal value As Object) Implements IList.Insert
        Throw New NotSupportedException()
    End Sub
    Private Sub Remove(ByVal value As Object) Implements IList.Remove
        Throw New NotSupportedException()
    End Sub
    Private Sub RemoveAt(ByVal index As Integer) Implements IList.RemoveAt
        Throw New NotSupportedException()
    End Sub
    Private Sub CopyTo(ByVal array As Array, ByVal index As Integer) Implements ICollection.CopyTo
        For R As Integer = 0 To NbRows - 1
            array.SetValue(New GXRow(Me, LB1 + R), index + R)
        Next
    End Sub
#End Region
End Class
