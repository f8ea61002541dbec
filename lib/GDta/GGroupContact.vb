''' <summary>
''' A group travelling together.
''' </summary>
Public Class GGroupContact
    Inherits GContact

    Public Name As New GBString
    Public Description As New GBString

    Protected Overrides ReadOnly Property ContactType() As Integer
        Get
            Return 3
        End Get
    End Property

    ''' <summary>
    ''' Appends Name and Description after the base columns. Each column name and its value must be
    ''' added at the same position in the two lists.
    ''' </summary>
    Protected Overrides Sub GetColumns(ByVal columns As List(Of String), ByVal values As List(Of Object))
        MyBase.GetColumns(columns, values)
        columns.AddRange(New String() {"Name", "Description"})
        values.AddRange(New Object() {Name.Value, Description.Value})
    End Sub

    ''' <summary>
    ''' Reads the base columns first, then this subclass's two.
    ''' </summary>
    Protected Overrides Sub SetColumns(ByVal row As DataRow)
        MyBase.SetColumns(row)
        Name.Value = GetString(row, "Name")
        Description.Value = GetString(row, "Description")
    End Sub
End Class
