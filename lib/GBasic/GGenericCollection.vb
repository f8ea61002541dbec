''' <summary>
''' A collection as the code uses it: items counted from 1, each optionally under a text key
''' (letter case ignored, each key once), inserted at the end or before/after a given item.
''' </summary>
Public Class GGenericCollection(Of T)
    Implements IEnumerable(Of T)

    Private ReadOnly mItems As New List(Of T)
    Private ReadOnly mKeys As New List(Of String)

    Public Sub New()
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Return mItems.Count
        End Get
    End Property

    ''' <summary>
    ''' Adds Item under Key (none when empty). Before or After, when given, is the 1-based
    ''' position or the key of the item to insert at. A key that is already there is refused
    ''' with an ArgumentException.
    ''' </summary>
    Public Overridable Sub Add(ByVal Item As T, Optional ByVal Key As String = Nothing, Optional ByVal Before As Object = Nothing, Optional ByVal After As Object = Nothing)
        If Not String.IsNullOrEmpty(Key) AndAlso IndexOfKey(Key) >= 0 Then
            Throw New ArgumentException("This key is already associated with an element of this collection: " & Key)
        End If
        Dim at As Integer = mItems.Count
        If Before IsNot Nothing AndAlso Not IsDBNull(Before) Then
            at = IndexOf(Before)
        ElseIf After IsNot Nothing AndAlso Not IsDBNull(After) Then
            at = IndexOf(After) + 1
        End If
        mItems.Insert(at, Item)
        mKeys.Insert(at, If(String.IsNullOrEmpty(Key), Nothing, Key))
    End Sub

    ''' <summary>The item at a 1-based position.</summary>
    Default Public Overridable Property Item(ByVal Index As Integer) As T
        Get
            Return mItems(IndexOf(Index))
        End Get
        Set(ByVal value As T)
            mItems(IndexOf(Index)) = value
        End Set
    End Property

    ''' <summary>The item under a key.</summary>
    Default Public Overridable Property Item(ByVal Key As String) As T
        Get
            Return mItems(IndexOf(Key))
        End Get
        Set(ByVal value As T)
            mItems(IndexOf(Key)) = value
        End Set
    End Property

    Public Function ExistItem(ByVal Key As String) As Boolean
        Return IndexOfKey(Key) >= 0
    End Function

    ''' <summary>The item under Key, or the type's empty value (Nothing) when there is none.</summary>
    Public Overridable Function FindItem(ByVal Key As String) As T
        Dim i As Integer = IndexOfKey(Key)
        If i < 0 Then Return Nothing
        Return mItems(i)
    End Function

    ''' <summary>Removes the item at a 1-based position or under a key.</summary>
    Public Sub Remove(ByVal Index As Object)
        Dim i As Integer = IndexOf(Index)
        mItems.RemoveAt(i)
        mKeys.RemoveAt(i)
    End Sub

    Public Sub Clear()
        mItems.Clear()
        mKeys.Clear()
    End Sub

    Private Function IndexOfKey(ByVal Key As String) As Integer
        If String.IsNullOrEmpty(Key) Then Return -1
        For i As Integer = 0 To mKeys.Count - 1
            If mKeys(i) IsNot Nothing AndAlso String.Compare(mKeys(i), Key, StringComparison.OrdinalIgnoreCase) = 0 Then Return i
        Next
        Return -1
    End Function

    Private Function IndexOf(ByVal Index As Object) As Integer
        If TypeOf Index Is String Then
            Dim i As Integer = IndexOfKey(CStr(Index))
            If i < 0 Then Throw New ArgumentException("Invalid key: " & CStr(Index))
            Return i
        End If
        Dim n As Integer = CInt(Index)
        If n < 1 OrElse n > mItems.Count Then Throw New IndexOutOfRangeException("Index " & n & " is outside 1 to " & mItems.Count)
        Return n - 1
    End Function

    ''' <summary>
    ''' Walks a copy of the items, so that a For Each may remove items of the collection it walks.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
        Return New List(Of T)(mItems).GetEnumerator()
    End Function

    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function
End Class
