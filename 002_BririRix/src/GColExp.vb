' Describes one export column and prepares its value for output. GColExp holds the column's
' settings: value, reference info, translation code, size limits, order and flags. Formatting,
' defaults and the Expand routines are passed to the MColExp module with the column itself as the
' argument. GetNumCounterValue shares number counters through MBatch.NumCounterList, so every
' column using the same counter code draws from one loaded counter. Translate rewrites Val in
' place, so it only makes sense once Val holds the raw value. The five collection classes wrap a
' Visual Basic Collection with 1-based indexing and string keys, for columns, limit criteria,
' number counters, reference info and translation items.
Imports GBasic
Imports GFreeTime
Imports GInvoicing
''' <summary>
''' One export column. The mvar fields back the properties below. The public fields (the NeedExpand
''' flags, RefInfo, DefaultValue and Modified) carry no property logic.
''' </summary>
Class GColExp
    Private mvarCompanyCode As New GBasic.GBString
    Private mvarLine_Code As New GBasic.GBString
    ''' <summary>
    ''' Backs the ERefInfoCode property; the enum is stored in a Short.
    ''' </summary>
    Private mvarRefInfo_Code As Short
    Private mvarTranslation_Code As New GBasic.GBString
    Private mvarVal As New GBasic.GBString
    ''' <summary>
    ''' These Byte fields back enum-typed properties, so each enum value is narrowed on set and only
    ''' values 0 to 255 fit.
    ''' </summary>
    Private mvarLateFunction As Byte
    Private mvarEarlyFunction As Byte
    Private mvarOperation As Byte
    Private mvarSort As Byte
    ''' <summary>
    ''' The GBBoolean fields are created once here. Their setters copy only .Value, so these inner
    ''' objects are never replaced.
    ''' </summary>
    Private mvarVisible As New GBasic.GBBoolean
    Private mvarSizeMin As Byte
    Private mvarSizeMax As Byte
    Private mvarFormatCol As New GBasic.GBString
    Private mvarComment As New GBasic.GBString
    Private mvarNumOrder As Short
    Private mvarAllowEmpty As New GBasic.GBBoolean
    Private mvarAllowZero As New GBasic.GBBoolean
    Private mvarNumCounter_Code As New GBasic.GBString
    Private mvarBalancingGroup As New GBasic.GBBoolean
    ''' <summary>
    ''' One public flag per Expand routine below. Nothing in this class sets or reads them.
    ''' </summary>
    Public NeedExpandSDValidity As Boolean
    Public NeedExpandSDCustomerType As Boolean
    Public NeedExpandCC As Boolean
    Public NeedExpandTs As Boolean
    Public NeedExpandAccs As Boolean
    Public NeedExpandTTypes As Boolean
    Public NeedExpandNbRefUnit As Boolean
    Public NeedExpandCurrency As Boolean
    Public NeedExpandPaymentType As Boolean
    Public NeedExpandLuhnKey As Boolean
    Public NeedExpandCategory As Boolean
    ''' <summary>
    ''' Translate reads RefInfo.DataType, so RefInfo must be assigned before Translate runs with a
    ''' non-empty translation code.
    ''' </summary>
    Public RefInfo As GRefInfo
    ''' <summary>
    ''' Snapshot of Val's initial value, taken once in the constructor.
    ''' </summary>
    Public DefaultValue As String
    ''' <summary>
    ''' Set to False by New; nothing in this class sets it to True.
    ''' </summary>
    Public Modified As Boolean
''' <summary>
''' Created on the first Translate call that has a translation code, then reused by later calls, so
''' Find runs at most once per column.
''' </summary>
Private Translation As GTranslation
    ''' <summary>
    ''' Unlike Val and the GBBoolean properties, this setter stores the caller's object itself, so
    ''' column and caller then share one GBString. Line_Code, Translation_Code, FormatCol,
    ''' NumCounter_Code and Comment behave the same way.
    ''' </summary>
    Public Property CompanyCode() As GBasic.GBString
        Get
            CompanyCode = mvarCompanyCode
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarCompanyCode = Value
        End Set
    End Property
    Public Property Line_Code() As GBasic.GBString
        Get
            Line_Code = mvarLine_Code
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarLine_Code = Value
        End Set
    End Property
    ''' <summary>
    ''' The getter widens the stored Short back to ERefInfoCode.
    ''' </summary>
    Public Property RefInfo_Code() As ERefInfoCode
        Get
            RefInfo_Code = mvarRefInfo_Code
        End Get
        Set(ByVal Value As ERefInfoCode)
            mvarRefInfo_Code = Value
        End Set
    End Property
    Public Property Translation_Code() As GBasic.GBString
        Get
            Translation_Code = mvarTranslation_Code
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarTranslation_Code = Value
        End Set
    End Property
    ''' <summary>
    ''' The getter returns the inner object itself, so writing to its Value changes the column. The
    ''' setter copies only Value, so a GBString obtained earlier from the getter keeps showing the
    ''' current value.
    ''' </summary>
    Public Property Val() As GBasic.GBString
        Get
            Val = mvarVal
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarVal.Value = Value.Value
        End Set
    End Property
    ''' <summary>
    ''' Operation, LateFunction, EarlyFunction and Sort each convert between their enum and a Byte
    ''' field.
    ''' </summary>
    Public Property Operation() As EOperation
        Get
            Operation = mvarOperation
        End Get
        Set(ByVal Value As EOperation)
            mvarOperation = Value
        End Set
    End Property
    Public Property LateFunction() As ELateFunction
        Get
            LateFunction = mvarLateFunction
        End Get
        Set(ByVal Value As ELateFunction)
            mvarLateFunction = Value
        End Set
    End Property
    Public Property EarlyFunction() As EEarlyFunction
        Get
            EarlyFunction = mvarEarlyFunction
        End Get
        Set(ByVal Value As EEarlyFunction)
            mvarEarlyFunction = Value
        End Set
    End Property
    Public Property Sort() As ESort
        Get
            Sort = mvarSort
        End Get
        Set(ByVal Value As ESort)
            mvarSort = Value
        End Set
    End Property
    ''' <summary>
    ''' Copies the flag into the existing inner object. AllowEmpty, BalancingGroup and AllowZero
    ''' below follow the same pattern.
    ''' </summary>
    Public Property Visible() As GBasic.GBBoolean
        Get
            Visible = mvarVisible
        End Get
        Set(ByVal Value As GBasic.GBBoolean)
            mvarVisible.Value = Value.Value
        End Set
    End Property
    Public Property AllowEmpty() As GBasic.GBBoolean
        Get
            AllowEmpty = mvarAllowEmpty
        End Get
        Set(ByVal Value As GBasic.GBBoolean)
            mvarAllowEmpty.Value = Value.Value
        End Set
    End Property
    Public Property BalancingGroup() As GBasic.GBBoolean
        Get
            BalancingGroup = mvarBalancingGroup
        End Get
        Set(ByVal Value As GBasic.GBBoolean)
            mvarBalancingGroup.Value = Value.Value
        End Set
    End Property
    Public Property AllowZero() As GBasic.GBBoolean
        Get
            AllowZero = mvarAllowZero
        End Get
        Set(ByVal Value As GBasic.GBBoolean)
            mvarAllowZero.Value = Value.Value
        End Set
    End Property
    ''' <summary>
    ''' Byte range limits both sizes to 0 through 255.
    ''' </summary>
    Public Property SizeMin() As Byte
        Get
            SizeMin = mvarSizeMin
        End Get
        Set(ByVal Value As Byte)
            mvarSizeMin = Value
        End Set
    End Property
    Public Property SizeMax() As Byte
        Get
            SizeMax = mvarSizeMax
        End Get
        Set(ByVal Value As Byte)
            mvarSizeMax = Value
        End Set
    End Property
    Public Property FormatCol() As GBasic.GBString
        Get
            FormatCol = mvarFormatCol
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarFormatCol = Value
        End Set
    End Property
    Public Property NumCounter_Code() As GBasic.GBString
        Get
            NumCounter_Code = mvarNumCounter_Code
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarNumCounter_Code = Value
        End Set
    End Property
    Public Property Comment() As GBasic.GBString
        Get
            Comment = mvarComment
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarComment = Value
        End Set
    End Property
    ''' <summary>
    ''' Trace prints this number zero-padded to two digits.
    ''' </summary>
    Public Property NumOrder() As Short
        Get
            NumOrder = mvarNumOrder
        End Get
        Set(ByVal Value As Short)
            mvarNumOrder = Value
        End Set
    End Property
    ''' <summary>
    ''' Builds one line at ETLLine level: five spaces, the column object name looked up by
    ''' MMessage.FindMessage, NumOrder formatted "00", a dash and s. For example, NumOrder 7 with s
    ''' "done" gives "&lt;name&gt; 07 - done", and NumOrder 123 prints as "123".
    ''' </summary>
    Public Sub Trace(ByRef s As String)
        TraceFile.TraceLine("     " & MMessage.FindMessage(EGGEXPDomain.EGGEXPDObjectNames, EObjectName.EONColExp) & " " & mvarNumOrder.ToString("00") & " - " & s, ETraceLevel.ETLLine)
    End Sub
    ''' <summary>
    ''' Passes this column to MColExp.FormatVal and returns its success flag.
    ''' </summary>
    Public Function FormatVal() As Boolean
        Return MColExp.FormatVal(Me)
    End Function
    ''' <summary>
    ''' Converts Val according to the reference code, late function and data type, then replaces it
    ''' with its translation. Returns False when the translation table cannot be loaded or the value
    ''' is not translated.
    ''' </summary>
    Public Function Translate() As Boolean
        'success True if translation succeeds
        Dim TransVal As String = ""
        Dim ret As Boolean = True

        ' With an empty translation code every step is skipped, Val is left as it is, and the
        ' result is True.
        If mvarTranslation_Code.Value <> "" Then
            ' For this reference code, Val is overwritten with the constant "SEP" first, so that
            ' constant is what gets translated.
            If mvarRefInfo_Code = ERefInfoCode.ERICTrgFunctionalCode Then mvarVal.Value = "SEP"
            ' The sign function reduces Val to "-" when negative and "+" otherwise, so zero gives
            ' "+".
            If LateFunction = ELateFunction.ELFSign Then
                ' With a batch culture name, Val is parsed in that culture. For example, "-12,5"
                ' in a culture with a comma decimal gives -12.5, so Val becomes "-".
                If MBatch.RunningBatch.CultureName.Value <> "" Then
                    mvarVal.Value = CObj(IIf(GBDouble.StringToDouble(mvarVal.Value, MBatch.RunningBatch.CultureName.Value) < 0, "-", "+"))
                Else
                    ' Without a culture name, Val is compared with 0 through Visual Basic's
                    ' implicit string-to-number conversion.
                    mvarVal.Value = CObj(IIf(mvarVal.Value < 0, "-", "+"))
                End If
            End If
            ' Boolean columns are turned into "1" or "0" before the lookup; for example, "True"
            ' becomes "1".
            If RefInfo.DataType = EDataType.EDTBoolean Then
                mvarVal.Value = CObj(IIf(mvarVal.Value, "1", "0"))
            End If
            ' The table is loaded by company and translation code. If Find returns False, the
            ' translation step below is skipped and False is returned.
            If Translation Is Nothing Then
                Translation = New GTranslation
                ret = Translation.Find(mvarCompanyCode, mvarTranslation_Code)
            End If
            ' On success TransVal replaces Val. On failure Val keeps the converted value from the
            ' steps above.
            If ret Then ret = Translation.Translate((mvarVal.Value), TransVal, True)
            If ret Then mvarVal.Value = TransVal
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Opens the column editor as a modal dialog, passing this instance itself and the export type.
    ''' Control returns only after the dialog closes.
    ''' </summary>
    Public Sub Show(ByVal TypeExp As EExportType)
        Dim f As New frmColExp
        f.TypeExp = TypeExp
        f.ColExp = Me
        f.ShowDialog()
    End Sub
    ''' <summary>
    ''' Passes this column to MColExp.SetNoDBVal.
    ''' </summary>
    Public Sub SetNoDBVal()
        MColExp.SetNoDBVal(Me)
    End Sub
    ''' <summary>
    ''' Each Expand function passes this column to the MColExp routine of the same name and returns
    ''' its success flag.
    ''' </summary>
    Public Function ExpandSDValidity() As Boolean
        Return MColExp.ExpandSDValidity(Me)
    End Function
    Public Function ExpandSDCustomerType() As Boolean
        Return MColExp.ExpandSDCustomerType(Me)
    End Function
    Public Function ExpandNbRefUnit() As Boolean
        Return MColExp.ExpandNbRefUnit(Me)
    End Function
    Public Function ExpandCC() As Boolean
        Return MColExp.ExpandCC(Me)
    End Function
    ''' <summary>
    ''' The caller's collection is passed by reference to MColExp.ExpandTs.
    ''' </summary>
    Public Function ExpandTs(ByRef Ts As GCollectionGBString) As Boolean
        Return MColExp.ExpandTs(Me, Ts)
    End Function
    Public Function ExpandLuhnKey() As Boolean
        Return MColExp.ExpandLuhnKey(Me)
    End Function
    ''' <summary>
    ''' As with ExpandTs, the account collection goes to MColExp by reference.
    ''' </summary>
    Public Function ExpandAccs(ByRef Accs As GCollectionGBString) As Boolean
        Return MColExp.ExpandAccs(Me, Accs)
    End Function
    ''' <summary>
    ''' As with ExpandTs, the type collection goes to MColExp by reference.
    ''' </summary>
    Public Function ExpandTTypes(ByRef TTypes As GCollectionGBString) As Boolean
        Return MColExp.ExpandTTypes(Me, TTypes)
    End Function
    Public Function ExpandCurrency() As Boolean
        Return MColExp.ExpandCurrency(Me)
    End Function
    Public Function ExpandPaymentType() As Boolean
        Return MColExp.ExpandPaymentType(Me)
    End Function
    Public Function ExpandCategory() As Boolean
        Return MColExp.ExpandCategory(Me)
    End Function
    ''' <summary>
    ''' Sets the defaults: empty and zero values are allowed, and the column is not a balancing
    ''' group. Visible keeps the GBBoolean default. DefaultValue copies Val's value as it stands
    ''' right after construction.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        mvarAllowEmpty.Value = True
        mvarAllowZero.Value = True
        mvarBalancingGroup.Value = False
        DefaultValue = mvarVal.Value
    End Sub
    ''' <summary>
    ''' Clears Modified before setting the defaults, so a new column starts unmodified.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Modified = False
        Class_Initialize_Renamed()
    End Sub
    ''' <summary>
    ''' Fills Val from the number counter named by NumCounter_Code, then advances that counter.
    ''' Returns False if the counter cannot be loaded, read or advanced.
    ''' </summary>
    Public Function GetNumCounterValue() As Boolean
        Dim NumCounter As GNumCounter
        Dim Value As String = ""
        Dim ret As Boolean = True
        ' With an empty counter code, Val is not touched and True is returned.
        If mvarNumCounter_Code.Value <> "" Then
            ' Looks in the batch-wide cache first. FindItem returns Nothing for an unknown key
            ' instead of throwing.
            NumCounter = MBatch.NumCounterList.FindItem(mvarNumCounter_Code.Value)
            If NumCounter Is Nothing Then
                NumCounter = New GNumCounter
                ' Loads the counter with the company code from GGEXPI.Company, not this column's
                ' CompanyCode. The counter is cached only on success, so a failed load is tried
                ' again on the next call.
                ret = NumCounter.Find(GGEXPI.Company.Code, mvarNumCounter_Code)
                If ret Then MBatch.NumCounterList.Add(NumCounter, mvarNumCounter_Code.Value)
            End If
            If ret Then
                ' The current value is read before SetNextValue. This column gets the current
                ' number and the next caller gets the following one. If SetNextValue fails, Val is
                ' already set but False is returned.
                ret = MNumCounter.GetCurrentValue(NumCounter, Value)
                If ret Then
                    mvarVal.Value = Value
                    ret = NumCounter.SetNextValue()
                End If
            End If
        End If
        Return ret
    End Function
End Class
#Region "Collection"
''' <summary>
''' Keyed list of export columns backed by a Visual Basic Collection, so indexes start at 1.
''' </summary>
Public Class GCollectionGColExp
    Implements System.Collections.IEnumerable, _
    System.Collections.ICollection
    Private coll As New Collection
    ''' <summary>
    ''' Before and After position the new item. A key already in the collection makes Collection.Add
    ''' throw.
    ''' </summary>
    Friend Sub Add(ByVal Value As GColExp, Optional ByVal Key As String = Nothing, Optional ByVal Before As Object = Nothing, Optional ByVal After As Object = Nothing)
        coll.Add(Value, Key, Before, After)
    End Sub
    Public Sub Remove(ByVal Key As String)
        coll.Remove(Key)
    End Sub
    Public Sub Remove(ByVal Index As Integer)
        coll.Remove(Index)
    End Sub
    ''' <summary>
    ''' Index starts at 1. The key overload below throws for an unknown key, unlike FindItem.
    ''' </summary>
    Default Friend ReadOnly Property Item(ByVal Index As Integer) As GColExp
        Get
            Return coll.Item(Index)
        End Get
    End Property
    Default Friend ReadOnly Property Item(ByVal Key As String) As GColExp
        Get
            Return coll.Item(Key)
        End Get
    End Property
    ''' <summary>
    ''' Enumerates items in collection order.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return coll.GetEnumerator
    End Function
    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
        CType(coll, System.Collections.ICollection).CopyTo(array, index)
    End Sub
    Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            Return coll.Count
        End Get
    End Property
    Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            Return CType(coll, System.Collections.ICollection).IsSynchronized
        End Get
    End Property
    Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            Return CType(coll, System.Collections.ICollection).SyncRoot
        End Get
    End Property
    ''' <summary>
    ''' Matches by the element itself through the collection's IList view.
    ''' </summary>
    Friend Function Contains(ByVal value As GColExp) As Boolean
        Return CType(coll, System.Collections.IList).Contains(value)
    End Function
    ''' <summary>
    ''' Converts IList's 0-based result to the 1-based index used by Item: the first item gives 0 +
    ''' 1 = 1, and an absent item gives -1 + 1 = 0.
    ''' </summary>
    Friend Function IndexOf(ByVal value As GColExp) As Integer
        Return CType(coll, System.Collections.IList).IndexOf(value) + 1
    End Function
    ''' <summary>
    ''' Swallows the lookup exception, so an unknown key yields Nothing.
    ''' </summary>
    Friend Function FindItem(ByVal key As String) As GColExp
        Try
            Return coll.Item(key)
        Catch
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' True when the key lookup succeeds; any exception from the lookup gives False.
    ''' </summary>
    Public Function ExistItem(ByVal key As String) As Boolean
        Try
            Dim o As Object = coll.Item(key)
            Return True
        Catch
            Return False
        End Try
    End Function
End Class
''' <summary>
''' Same keyed wrapper as GCollectionGColExp, holding GLimitCriteria items.
''' </summary>
Public Class GCollectionGLimitCriteria
    Implements System.Collections.IEnumerable, _
    System.Collections.ICollection
    Private coll As New Collection
    Friend Sub Add(ByVal Value As GLimitCriteria, Optional ByVal Key As String = Nothing, Optional ByVal Before As Object = Nothing, Optional ByVal After As Object = Nothing)
        coll.Add(Value, Key, Before, After)
    End Sub
    Public Sub Remove(ByVal Key As String)
        coll.Remove(Key)
    End Sub
    Public Sub Remove(ByVal Index As Integer)
        coll.Remove(Index)
    End Sub
    ''' <summary>
    ''' Index starts at 1; an unknown key in the string overload throws.
    ''' </summary>
    Default Friend ReadOnly Property Item(ByVal Index As Integer) As GLimitCriteria
        Get
            Return coll.Item(Index)
        End Get
    End Property
    Default Friend ReadOnly Property Item(ByVal Key As String) As GLimitCriteria
        Get
            Return coll.Item(Key)
        End Get
    End Property
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return coll.GetEnumerator
    End Function
    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
        CType(coll, System.Collections.ICollection).CopyTo(array, index)
    End Sub
    Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            Return coll.Count
        End Get
    End Property
    Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            Return CType(coll, System.Collections.ICollection).IsSynchronized
        End Get
    End Property
    Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            Return CType(coll, System.Collections.ICollection).SyncRoot
        End Get
    End Property
    Friend Function Contains(ByVal value As GLimitCriteria) As Boolean
        Return CType(coll, System.Collections.IList).Contains(value)
    End Function
    ''' <summary>
    ''' Adds 1 to IList's 0-based index, so an absent item gives 0.
    ''' </summary>
    Friend Function IndexOf(ByVal value As GLimitCriteria) As Integer
        Return CType(coll, System.Collections.IList).IndexOf(value) + 1
    End Function
    ''' <summary>
    ''' Unknown key gives Nothing instead of an exception.
    ''' </summary>
    Friend Function FindItem(ByVal key As String) As GLimitCriteria
        Try
            Return coll.Item(key)
        Catch
            Return Nothing
        End Try
    End Function
    Public Function ExistItem(ByVal key As String) As Boolean
        Try
            Dim o As Object = coll.Item(key)
            Return True
        Catch
            Return False
        End Try
    End Function
End Class
''' <summary>
''' Same keyed wrapper, holding GNumCounter items. GetNumCounterValue uses one of these,
''' MBatch.NumCounterList, as its counter cache keyed by counter code.
''' </summary>
Public Class GCollectionGNumCounter
    Implements System.Collections.IEnumerable, _
    System.Collections.ICollection
    Private coll As New Collection
    ''' <summary>
    ''' GetNumCounterValue adds a counter only after FindItem misses, so it never passes a duplicate
    ''' key here.
    ''' </summary>
    Friend Sub Add(ByVal Value As GNumCounter, Optional ByVal Key As String = Nothing, Optional ByVal Before As Object = Nothing, Optional ByVal After As Object = Nothing)
        coll.Add(Value, Key, Before, After)
    End Sub
    Public Sub Remove(ByVal Key As String)
        coll.Remove(Key)
    End Sub
    Public Sub Remove(ByVal Index As Integer)
        coll.Remove(Index)
    End Sub
    Default Friend ReadOnly Property Item(ByVal Index As Integer) As GNumCounter
        Get
            Return coll.Item(Index)
        End Get
    End Property
    Default Friend ReadOnly Property Item(ByVal Key As String) As GNumCounter
        Get
            Return coll.Item(Key)
        End Get
    End Property
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return coll.GetEnumerator
    End Function
    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
        CType(coll, System.Collections.ICollection).CopyTo(array, index)
    End Sub
    Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            Return coll.Count
        End Get
    End Property
    Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            Return CType(coll, System.Collections.ICollection).IsSynchronized
        End Get
    End Property
    Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            Return CType(coll, System.Collections.ICollection).SyncRoot
        End Get
    End Property
    Friend Function Contains(ByVal value As GNumCounter) As Boolean
        Return CType(coll, System.Collections.IList).Contains(value)
    End Function
    ''' <summary>
    ''' 1-based result; an absent counter gives 0.
    ''' </summary>
    Friend Function IndexOf(ByVal value As GNumCounter) As Integer
        Return CType(coll, System.Collections.IList).IndexOf(value) + 1
    End Function
    ''' <summary>
    ''' GetNumCounterValue relies on the Nothing returned here to detect a counter not yet loaded.
    ''' </summary>
    Friend Function FindItem(ByVal key As String) As GNumCounter
        Try
            Return coll.Item(key)
        Catch
            Return Nothing
        End Try
    End Function
    Public Function ExistItem(ByVal key As String) As Boolean
        Try
            Dim o As Object = coll.Item(key)
            Return True
        Catch
            Return False
        End Try
    End Function
End Class
''' <summary>
''' Same keyed wrapper, holding GRefInfo items.
''' </summary>
Public Class GCollectionGRefInfo
    Implements System.Collections.IEnumerable, _
    System.Collections.ICollection
    Private coll As New Collection
    Friend Sub Add(ByVal Value As GRefInfo, Optional ByVal Key As String = Nothing, Optional ByVal Before As Object = Nothing, Optional ByVal After As Object = Nothing)
        coll.Add(Value, Key, Before, After)
    End Sub
    Public Sub Remove(ByVal Key As String)
        coll.Remove(Key)
    End Sub
    Public Sub Remove(ByVal Index As Integer)
        coll.Remove(Index)
    End Sub
    Default Friend ReadOnly Property Item(ByVal Index As Integer) As GRefInfo
        Get
            Return coll.Item(Index)
        End Get
    End Property
    Default Friend ReadOnly Property Item(ByVal Key As String) As GRefInfo
        Get
            Return coll.Item(Key)
        End Get
    End Property
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return coll.GetEnumerator
    End Function
    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
        CType(coll, System.Collections.ICollection).CopyTo(array, index)
    End Sub
    Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            Return coll.Count
        End Get
    End Property
    Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            Return CType(coll, System.Collections.ICollection).IsSynchronized
        End Get
    End Property
    Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            Return CType(coll, System.Collections.ICollection).SyncRoot
        End Get
    End Property
    Friend Function Contains(ByVal value As GRefInfo) As Boolean
        Return CType(coll, System.Collections.IList).Contains(value)
    End Function
    ''' <summary>
    ''' 1-based result; an absent item gives 0.
    ''' </summary>
    Friend Function IndexOf(ByVal value As GRefInfo) As Integer
        Return CType(coll, System.Collections.IList).IndexOf(value) + 1
    End Function
    ''' <summary>
    ''' Unknown key gives Nothing instead of an exception.
    ''' </summary>
    Friend Function FindItem(ByVal key As String) As GRefInfo
        Try
            Return coll.Item(key)
        Catch
            Return Nothing
        End Try
    End Function
    Public Function ExistItem(ByVal key As String) As Boolean
        Try
            Dim o As Object = coll.Item(key)
            Return True
        Catch
            Return False
        End Try
    End Function
End Class
''' <summary>
''' Same keyed wrapper, holding GTranslationItem items.
''' </summary>
Public Class GCollectionGTranslationItem
    Implements System.Collections.IEnumerable, _
    System.Collections.ICollection
    Private coll As New Collection
    Friend Sub Add(ByVal Value As GTranslationItem, Optional ByVal Key As String = Nothing, Optional ByVal Before As Object = Nothing, Optional ByVal After As Object = Nothing)
        coll.Add(Value, Key, Before, After)
    End Sub
    Public Sub Remove(ByVal Key As String)
        coll.Remove(Key)
    End Sub
    Public Sub Remove(ByVal Index As Integer)
        coll.Remove(Index)
    End Sub
    Default Friend ReadOnly Property Item(ByVal Index As Integer) As GTranslationItem
        Get
            Return coll.Item(Index)
        End Get
    End Property
    Default Friend ReadOnly Property Item(ByVal Key As String) As GTranslationItem
        Get
            Return coll.Item(Key)
        End Get
    End Property
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return coll.GetEnumerator
    End Function
    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
        CType(coll, System.Collections.ICollection).CopyTo(array, index)
    End Sub
    Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            Return coll.Count
        End Get
    End Property
    Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            Return CType(coll, System.Collections.ICollection).IsSynchronized
        End Get
    End Property
    Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            Return CType(coll, System.Collections.ICollection).SyncRoot
        End Get
    End Property
    Friend Function Contains(ByVal value As GTranslationItem) As Boolean
        Return CType(coll, System.Collections.IList).Contains(value)
    End Function
    ''' <summary>
    ''' 1-based result; an absent item gives 0.
    ''' </summary>
    Friend Function IndexOf(ByVal value As GTranslationItem) As Integer
        Return CType(coll, System.Collections.IList).IndexOf(value) + 1
    End Function
    Friend Function FindItem(ByVal key As String) As GTranslationItem
        Try
            Return coll.Item(key)
        Catch
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' True when the key lookup succeeds, False on any lookup exception.
    ''' </summary>
    Public Function ExistItem(ByVal key As String) As Boolean
        Try
            Dim o As Object = coll.Item(key)
            Return True
        Catch
            Return False
        End Try
    End Function
End Class
#End Region
