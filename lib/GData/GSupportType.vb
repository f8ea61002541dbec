''' <summary>
''' A support type: the kind of medium (paper, keycard, barcode, chip, ...) supports of this type are.
''' </summary>
Public Class GSupportType
    Inherits GDataObject

    Public Code As String
    Public CompanyCode As String
    Public Label As String
    Public Kind As GDevice.MediaKind

    Public Sub New()
        MyBase.New("SupportType", "CompanyCode,Code")
    End Sub

    ''' <summary>The company's support types of a kind; Nothing when the query fails.</summary>
    Public Shared Function Find(ByVal CompanyCode As String, ByVal Kind As GDevice.MediaKind) As GGenericCollection(Of GSupportType)
        Dim Found As List(Of GSupportType) = ListOf(Of GSupportType)("CompanyCode=? AND Kind=?", "Code", CompanyCode, CInt(Kind.Value))
        If Found Is Nothing Then Return Nothing
        Dim Result As New GGenericCollection(Of GSupportType)
        For Each Item As GSupportType In Found
            Result.Add(Item)
        Next
        Return Result
    End Function

    ''' <summary>The support type of a company with the given code, Nothing when there is none.</summary>
    Public Shared Function Find(ByVal CompanyCode As String, ByVal Code As String) As GSupportType
        Dim Item As New GSupportType
        If Item.LoadKey(CompanyCode, Code) Then Return Item
        Return Nothing
    End Function
End Class
