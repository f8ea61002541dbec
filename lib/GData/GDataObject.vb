''' <summary>
''' Base of the data classes kept in the main database. Each public field of the class whose name
''' is a column of its table (GBString, GBDate, GBDouble, GBBoolean, GBLong, numbers, booleans and
''' enums) is read by the Find members and written by AddNew, Update and Delete, row by row through
''' the key columns. Renames gives the columns that are spelled otherwise than the field
''' ("CType=Type").
''' </summary>
Public MustInherit Class GDataObject
    Friend ReadOnly Table As String
    Friend ReadOnly Keys() As String
    Friend ReadOnly Renames As String

    Protected Sub New(ByVal Table As String, ByVal Keys As String, Optional ByVal Renames As String = "")
        Me.Table = Table
        Me.Keys = Keys.Split(","c)
        Me.Renames = Renames
    End Sub

    ''' <summary>Column name of a field: the field's own name unless Renames says otherwise.</summary>
    Friend Function ColumnOf(ByVal FieldName As String) As String
        For Each Pair As String In Renames.Split(","c)
            Dim Parts() As String = Pair.Split("="c)
            If Parts.Length = 2 AndAlso String.Compare(Parts(0), FieldName, True) = 0 Then Return Parts(1)
        Next
        Return FieldName
    End Function

    ''' <summary>The fields of this class that are columns of its table.</summary>
    Friend Function MappedFields() As List(Of FieldInfo)
        Dim Columns As List(Of String) = GDB.ColumnsOf(Table)
        Dim Result As New List(Of FieldInfo)
        If Columns Is Nothing Then Return Result
        For Each F As FieldInfo In Me.GetType().GetFields(BindingFlags.Public Or BindingFlags.Instance)
            If Columns.Contains(ColumnOf(F.Name).ToLowerInvariant()) AndAlso GDB.IsMappable(F.FieldType) Then Result.Add(F)
        Next
        Return Result
    End Function

    ''' <summary>Value of the field that stands for a key column.</summary>
    Friend Function KeyValue(ByVal Key As String) As Object
        For Each F As FieldInfo In MappedFields()
            If String.Compare(ColumnOf(F.Name), Key, True) = 0 Then Return GDB.ToDb(F.GetValue(Me))
        Next
        Return DBNull.Value
    End Function

    ''' <summary>Copies a row read from the table (or any row with the same column names) into the fields.</summary>
    Friend Sub LoadRow(ByVal Row As DataRow, Optional ByVal Skip As String = "")
        For Each F As FieldInfo In Me.GetType().GetFields(BindingFlags.Public Or BindingFlags.Instance)
            Dim Col As String = ColumnOf(F.Name)
            If Row.Table.Columns.Contains(Col) AndAlso GDB.IsMappable(F.FieldType) AndAlso
                    Array.IndexOf(Skip.ToLowerInvariant().Split(","c), Col.ToLowerInvariant()) < 0 Then
                F.SetValue(Me, GDB.FromDb(F.GetValue(Me), F.FieldType, Row(Col)))
            End If
        Next
    End Sub

    ''' <summary>Loads the first row of the table that matches Where (a condition with ? parameters).</summary>
    Friend Function LoadWhere(ByVal Where As String, ByVal ParamArray Args() As Object) As Boolean
        Dim Rows As DataTable = GDB.Rows("SELECT * FROM " & Table & " WHERE " & Where, Args)
        If Rows Is Nothing Then Return False
        If Rows.Rows.Count = 0 Then
            GD.SetError(Me.GetType().Name, "Find", "Not found: " & Table & " " & String.Join(" ", Array.ConvertAll(Args, Function(A) CStr(A))))
            Return False
        End If
        LoadRow(Rows.Rows(0))
        Return True
    End Function

    ''' <summary>Loads the row whose key columns hold the given values, in the order of Keys.</summary>
    Friend Function LoadKey(ByVal ParamArray Values() As Object) As Boolean
        Return LoadWhere(KeyCondition(), Array.ConvertAll(Values, Function(V) GDB.ToDb(V)))
    End Function

    Friend Function KeyCondition() As String
        Return String.Join(" AND ", Array.ConvertAll(Keys, Function(K) K & " IS NOT DISTINCT FROM ?"))
    End Function

    Private Function KeyValues() As Object()
        Return Array.ConvertAll(Keys, Function(K) KeyValue(K))
    End Function

    ''' <summary>Inserts this object as a new row; False (and GD.Error) when the row exists or the insert fails.
    ''' ShowError (as for each write here) is taken for the callers that pass it: the error is kept in GD.Error either way.</summary>
    Public Overridable Function AddNew(Optional ByVal ShowError As Boolean = True) As Boolean
        Dim Fields As List(Of FieldInfo) = MappedFields()
        Dim Cols As New List(Of String), Marks As New List(Of String), Values As New List(Of Object)
        For Each F As FieldInfo In Fields
            Cols.Add(ColumnOf(F.Name)) : Marks.Add("?") : Values.Add(GDB.ToDb(F.GetValue(Me)))
        Next
        Return GDB.Execute("INSERT INTO " & Table & " (" & String.Join(",", Cols) & ") VALUES (" & String.Join(",", Marks) & ")", Values.ToArray()) = 1
    End Function

    ''' <summary>Writes every column of this object to its row; False when no row has its key.</summary>
    Public Overridable Function Update(Optional ByVal ShowError As Boolean = True) As Boolean
        Dim Sets As New List(Of String), Values As New List(Of Object)
        For Each F As FieldInfo In MappedFields()
            If Array.FindIndex(Keys, Function(K) String.Compare(K, ColumnOf(F.Name), True) = 0) < 0 Then
                Sets.Add(ColumnOf(F.Name) & "=?") : Values.Add(GDB.ToDb(F.GetValue(Me)))
            End If
        Next
        Values.AddRange(KeyValues())
        Dim N As Integer = GDB.Execute("UPDATE " & Table & " SET " & String.Join(",", Sets) & " WHERE " & KeyCondition(), Values.ToArray())
        If N = 0 Then GD.SetError(Me.GetType().Name, "Update", "Not found: " & Table)
        Return N > 0
    End Function

    ''' <summary>Deletes the row of this object.</summary>
    Public Overridable Function Delete(Optional ByVal ShowError As Boolean = True) As Boolean
        Return GDB.Execute("DELETE FROM " & Table & " WHERE " & KeyCondition(), KeyValues()) >= 0
    End Function

    ''' <summary>All rows of a table that match Where, each loaded into a new T.</summary>
    Friend Shared Function ListOf(Of T As {GDataObject, New})(ByVal Where As String, ByVal OrderBy As String, ByVal ParamArray Args() As Object) As List(Of T)
        Dim Sample As New T
        Dim Sql As String = "SELECT * FROM " & Sample.Table
        If Where <> "" Then Sql &= " WHERE " & Where
        If OrderBy <> "" Then Sql &= " ORDER BY " & OrderBy
        Dim Rows As DataTable = GDB.Rows(Sql, Args)
        If Rows Is Nothing Then Return Nothing
        Dim Result As New List(Of T)
        For Each Row As DataRow In Rows.Rows
            Dim Item As New T
            Item.LoadRow(Row)
            Result.Add(Item)
        Next
        Return Result
    End Function

    ''' <summary>The objects of T whose ExternalRef is Ref, Nothing when the query fails.</summary>
    Friend Shared Function ByExternalRef(Of T As {GDataObject, New})(ByVal Ref As GBString) As GGenericCollection(Of T)
        Dim Found As List(Of T) = ListOf(Of T)("ExternalRef=?", "", Ref.Value)
        If Found Is Nothing Then Return Nothing
        Dim Result As New GGenericCollection(Of T)
        For Each Item As T In Found
            Result.Add(Item)
        Next
        Return Result
    End Function

    ''' <summary>Text of a field of this object (a GBString's value, or the value itself).</summary>
    Friend Function FieldText(ByVal FieldName As String) As String
        Dim V As Object = Me.GetType().GetField(FieldName).GetValue(Me)
        Return CStr(If(GDB.ToDb(V), ""))
    End Function

    ''' <summary>
    ''' The objects of T that match Where as items: code, company (suffix) and label (LabelField), in code order;
    ''' WithEmpty puts an empty item first. Nothing when the query fails.
    ''' </summary>
    Friend Shared Function ItemList(Of T As {GDataObject, New})(ByVal WithEmpty As Boolean, ByVal LabelField As String, ByVal Where As String, ByVal ParamArray Args() As Object) As GItemList
        Dim Found As List(Of T) = ListOf(Of T)(Where, "Code", Args)
        If Found Is Nothing Then Return Nothing
        Dim Items As New GItemList(False, False)
        If WithEmpty Then Items.Add(New GItem("", "", ""))
        For Each Item As T In Found
            Items.Add(New GItem(Item.FieldText("Code"), Item.FieldText("CompanyCode"), Item.FieldText(LabelField)))
        Next
        Return Items
    End Function

    ''' <summary>The key of this object in LocalizedLabel: its key values but the company, joined by "|".</summary>
    Private Function LabelKey() As String
        Dim Parts As New List(Of String)
        For Each K As String In Keys
            If String.Compare(K, "CompanyCode", True) <> 0 Then Parts.Add(CStr(KeyValue(K)))
        Next
        Return String.Join("|", Parts)
    End Function

    ''' <summary>Adds this object's label in one language (a LocalizedLabel row).</summary>
    Public Function AddNewLocalizedLabel(ByVal View As GLabelView, Optional ByVal WithTransaction As Boolean = True) As Boolean
        Return GDB.Execute("INSERT INTO LocalizedLabel (Kind,CompanyCode,ObjectKey,Language,Label) VALUES (?,?,?,?,?)",
                           Table, KeyValue("CompanyCode"), LabelKey(), CInt(View.Language), View.Label) = 1
    End Function

    ''' <summary>Removes this object's label in one language; True when none is left.</summary>
    Public Function DeleteLocalizedLabel(ByVal Language As GDeclaration.EListLanguage, Optional ByVal WithTransaction As Boolean = True) As Boolean
        Return GDB.Execute("DELETE FROM LocalizedLabel WHERE Kind=? AND CompanyCode=? AND ObjectKey=? AND Language=?", Table, KeyValue("CompanyCode"), LabelKey(), CInt(Language)) >= 0
    End Function

    ''' <summary>Removes this object's labels in every language.</summary>
    Public Function DeleteLocalizedLabels(Optional ByVal WithTransaction As Boolean = True) As Boolean
        Return GDB.Execute("DELETE FROM LocalizedLabel WHERE Kind=? AND CompanyCode=? AND ObjectKey=?", Table, KeyValue("CompanyCode"), LabelKey()) >= 0
    End Function

    ''' <summary>This object's label in a language, else its own Label.</summary>
    Friend Function BestLabel(ByVal Language As GDeclaration.EListLanguage) As String
        Dim Found As Object = GDB.Scalar("SELECT Label FROM LocalizedLabel WHERE Kind=? AND CompanyCode=? AND ObjectKey=? AND Language=?", Table, KeyValue("CompanyCode"), LabelKey(), CInt(Language))
        If Found IsNot Nothing AndAlso CStr(Found).Trim() <> "" Then Return CStr(Found)
        Return FieldText("Label")
    End Function

    ''' <summary>FindBestLabel of the data classes: the label in a language (else the own label) of the object with Key; False when there is none.</summary>
    Friend Shared Function LabelOf(Of T As {GDataObject, New})(ByVal Language As GDeclaration.EListLanguage, ByRef Label As GLabelView, ByVal ParamArray Key() As Object) As Boolean
        Dim Item As New T
        If Not Item.LoadKey(Key) Then Return False
        If Label Is Nothing Then Label = New GLabelView
        Label.Label = Item.BestLabel(Language)
        Label.Language = Language
        Return True
    End Function

    ''' <summary>Copies the mapped fields of Source into this object (same class).</summary>
    Friend Sub CopyFrom(ByVal Source As GDataObject)
        For Each F As FieldInfo In Me.GetType().GetFields(BindingFlags.Public Or BindingFlags.Instance)
            If GDB.IsMappable(F.FieldType) Then F.SetValue(Me, GDB.FromDb(F.GetValue(Me), F.FieldType, GDB.ToDb(F.GetValue(Source))))
        Next
    End Sub
End Class

''' <summary>
''' Walks the rows of a query one at a time for the FindFirst/FindNext pairs: First loads the first
''' row into the object it is given, each Next the following one; both answer False past the end.
''' </summary>
Friend Class GCursor
    Private mRows As DataTable
    Private mPos As Integer

    Public Function First(ByVal Rows As DataTable, ByVal Target As GDataObject) As Boolean
        mRows = Rows
        mPos = -1
        Return [Next](Target)
    End Function

    Public Function [Next](ByVal Target As GDataObject) As Boolean
        If mRows Is Nothing Then Return False
        mPos += 1
        If mPos >= mRows.Rows.Count Then mRows = Nothing : Return False
        Target.LoadRow(mRows.Rows(mPos))
        Return True
    End Function
End Class
