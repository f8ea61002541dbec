Namespace GDTAPersist

    ''' <summary>
    ''' A key/value attached to an order, an order item or a ticket item (table DTAAttribute). The
    ''' kind is stored by its class name; a value as invariant text, or as bytes for images and
    ''' binaries.
    ''' </summary>
    Public MustInherit Class AbstractAttribute
        ''' <summary>
        ''' Stored in column AKey. One owner's keys are written in list order and read back by
        ''' Retrieve in Seq order.
        ''' </summary>
        Public Key As String
        ''' <summary>
        ''' The runtime type of this value decides which column GetColumns fills, TextValue or
        ''' BinaryValue, so each subclass constructor fixes the value's type.
        ''' </summary>
        Public Value As Object

        Protected Sub New(ByVal key As String, ByVal value As Object)
            Me.Key = key
            Me.Value = value
        End Sub

        ''' <summary>
        ''' Only one of the two value columns is put in the dictionary. InsertRow names only the
        ''' keys present, so the column left out takes whatever the table gives it by default.
        ''' </summary>
        Friend Overridable Sub GetColumns(ByVal values As Dictionary(Of String, Object))
            If TypeOf Value Is Byte() Then
                values("BinaryValue") = Value
            ElseIf TypeOf Value Is Date Then
                ' The round-trip "o" format keeps fractions of a second and the Kind. FromRow
                ' parses it back with RoundtripKind and gets the same Date.
                values("TextValue") = CDate(Value).ToString("o", CultureInfo.InvariantCulture)
            Else
                ' Uses the invariant culture, so a Decimal 1.5 is written as "1.5" whatever the
                ' thread's culture is, and FromRow parses it back with the same culture. A String
                ' passes through unchanged.
                values("TextValue") = Convert.ToString(Value, CultureInfo.InvariantCulture)
            End If
        End Sub

        ''' <summary>
        ''' Stores the attributes of one owner (an order, an order item or a ticket item).
        ''' </summary>
        Friend Shared Function AddNew(ByVal partnerKey As Object(), ByVal orderId As String, ByVal ownerId As String, ByVal attributes As List(Of AbstractAttribute), ByVal mdb As GMDB) As Boolean
            ' An empty list inserts nothing and returns True. The loop stops at the first insert
            ' that fails; rows already written stay unless the caller's transaction undoes them.
            For Each a As AbstractAttribute In attributes
                ' AType is the runtime class name, for example "DecimalAttribute". That is the
                ' exact text FromRow switches on, so a renamed subclass would read back as
                ' Nothing. OrderId lets Order.AddNew delete all of an order's attributes at once.
                Dim values As New Dictionary(Of String, Object) From {{"Partner_CompanyCode", partnerKey(0)}, {"Partner_Code", partnerKey(1)}, {"OrderId", orderId}, {"OwnerId", ownerId}, {"AKey", a.Key}, {"AType", a.GetType.Name}}
                a.GetColumns(values)
                If Not InsertRow("DTAAttribute", values, mdb) Then Return False
            Next
            Return True
        End Function

        ''' <summary>
        ''' Matches on OwnerId within the partner. Order.AddNew stores an order's own attributes
        ''' with the order id as owner id, so this same lookup serves orders, order items and ticket
        ''' items.
        ''' </summary>
        Friend Shared Function Retrieve(ByVal partnerKey As Object(), ByVal ownerId As String, ByVal mdb As GMDB) As List(Of AbstractAttribute)
            Dim attributes As New List(Of AbstractAttribute)
            ' A failed query gives an empty list, because SelectRows returns no rows in that case.
            For Each row As DataRow In SelectRows(mdb, "DTAAttribute", partnerKey, "OwnerId = ?", ownerId)
                attributes.Add(FromRow(row))
            Next
            Return attributes
        End Function

        Private Shared Function FromRow(ByVal row As DataRow) As AbstractAttribute
            Dim key As String = GetString(row, "AKey")
            Dim text As String = GetString(row, "TextValue")
            Dim ic As CultureInfo = CultureInfo.InvariantCulture
            ' An AType not listed below yields Nothing, and Retrieve adds that Nothing to its list
            ' as is.
            Select Case GetString(row, "AType")
                Case "StringAttribute" : Return New StringAttribute(key, text)
                ' Image and binary values come from BinaryValue, and a NULL there becomes Nothing
                ' through GetBytes.
                Case "ImageAttribute" : Return New ImageAttribute(key, GetBytes(row, "BinaryValue"))
                ' Numbers are parsed with the same invariant culture used for writing. An empty
                ' text, as a NULL TextValue reads, makes Parse throw.
                Case "IntAttribute" : Return New IntAttribute(key, Integer.Parse(text, ic))
                Case "LongAttribute" : Return New LongAttribute(key, Long.Parse(text, ic))
                Case "ULongAttribute" : Return New ULongAttribute(key, ULong.Parse(text, ic))
                ' Date and DateTime attributes are written and parsed the same way; only the
                ' stored class name tells them apart.
                Case "DateAttribute" : Return New DateAttribute(key, Date.Parse(text, ic, DateTimeStyles.RoundtripKind))
                Case "DateTimeAttribute" : Return New DateTimeAttribute(key, Date.Parse(text, ic, DateTimeStyles.RoundtripKind))
                ' Boolean.Parse accepts the "True" or "False" that Convert.ToString wrote for a
                ' Boolean.
                Case "BooleanAttribute" : Return New BooleanAttribute(key, Boolean.Parse(text))
                Case "BinaryAttribute" : Return New BinaryAttribute(key, GetBytes(row, "BinaryValue"), GetString(row, "AttributeTypeId"), GetString(row, "Mimetype"))
                Case "DecimalAttribute" : Return New DecimalAttribute(key, Decimal.Parse(text, ic))
                Case Else : Return Nothing
            End Select
        End Function
    End Class

    Public Class StringAttribute
        Inherits AbstractAttribute
        Public Sub New(ByVal key As String, ByVal value As String)
            MyBase.New(key, value)
        End Sub
    End Class

    Public Class ImageAttribute
        Inherits AbstractAttribute
        Public Sub New(ByVal key As String, ByVal value As Byte())
            MyBase.New(key, value)
        End Sub
    End Class

    Public Class IntAttribute
        Inherits AbstractAttribute
        Public Sub New(ByVal key As String, ByVal value As Integer)
            MyBase.New(key, value)
        End Sub
    End Class

    Public Class LongAttribute
        Inherits AbstractAttribute
        Public Sub New(ByVal key As String, ByVal value As Long)
            MyBase.New(key, value)
        End Sub
    End Class

    Public Class ULongAttribute
        Inherits AbstractAttribute
        Public Sub New(ByVal key As String, ByVal value As ULong)
            MyBase.New(key, value)
        End Sub
    End Class

    Public Class DateAttribute
        Inherits AbstractAttribute
        Public Sub New(ByVal key As String, ByVal value As Date)
            MyBase.New(key, value)
        End Sub
    End Class

    Public Class DateTimeAttribute
        Inherits AbstractAttribute
        Public Sub New(ByVal key As String, ByVal value As Date)
            MyBase.New(key, value)
        End Sub
    End Class

    Public Class BooleanAttribute
        Inherits AbstractAttribute
        Public Sub New(ByVal key As String, ByVal value As Boolean)
            MyBase.New(key, value)
        End Sub
    End Class

    Public Class BinaryAttribute
        Inherits AbstractAttribute
        Public AttributeTypeId As String
        Public Mimetype As String

        Public Sub New(ByVal key As String, ByVal value As Byte(), ByVal attributeTypeId As String, ByVal mimetype As String)
            MyBase.New(key, value)
            Me.AttributeTypeId = attributeTypeId
            Me.Mimetype = mimetype
        End Sub

        ''' <summary>
        ''' The base call comes first so the byte value lands in BinaryValue, then the two extra
        ''' columns are added to the same row.
        ''' </summary>
        Friend Overrides Sub GetColumns(ByVal values As Dictionary(Of String, Object))
            MyBase.GetColumns(values)
            values("AttributeTypeId") = AttributeTypeId
            values("Mimetype") = Mimetype
        End Sub
    End Class

    Public Class DecimalAttribute
        Inherits AbstractAttribute
        Public Sub New(ByVal key As String, ByVal value As Decimal)
            MyBase.New(key, value)
        End Sub
    End Class

End Namespace
