''' <summary>
''' A list of values (countries, customer contract types, product families, ...) whose items
''' (InfoListItem rows) a more-info or a criterion offers.
''' </summary>
Public Class GInfoList
    Inherits GDataObject

    Public Code As New GBString
    Public CompanyCode As New GBString
    Public Label As New GBString
    Public ExternalRef As New GBString
    Public Type As GDeclaration.EInfoListType

    Public Sub New()
        MyBase.New("InfoList", "CompanyCode,Code")
    End Sub

    Private ReadOnly mItems As New GCursor

    Public Shared Function FindByExternalRef(ByVal Ref As GBString) As GGenericCollection(Of GInfoList)
        Return ByExternalRef(Of GInfoList)(Ref)
    End Function

    Public Function FindFirstInfoListItem(ByRef Item As GInfoListItem) As Boolean
        If Item Is Nothing Then Item = New GInfoListItem
        Return mItems.First(GDB.Rows("SELECT * FROM InfoListItem WHERE CompanyCode=? AND InfoList_Code=? ORDER BY Code", CompanyCode.Value, Code.Value), Item)
    End Function

    Public Function FindNextInfoListItem(ByRef Item As GInfoListItem) As Boolean
        Return mItems.Next(Item)
    End Function
End Class
