''' <summary>
''' Fixed catalogue of reference criteria, keyed by the criterion code as text.
''' </summary>
Friend Class GMRefCriteria
    Private RefCriterias As New GBasic.GGenericCollection(Of GRefCriteria)

    Public Sub InitRefCriteria()
        ' Each code must appear only once, because it is the lookup key. DataType must fit a Byte
        ' (0 to 255) and Flag a Short.
        AddNewRefCriteria(0, 0, &H1216, 3) '// Min., Max., Quantiles, Trimmed mean.
        AddNewRefCriteria(1, 0, &H2043, 3)
        AddNewRefCriteria(2, 0, &H2043, 3)
        AddNewRefCriteria(3, 0, &H2043, 3)
        AddNewRefCriteria(4, 0, &H315F, 3)
        AddNewRefCriteria(5, 0, &H205F, 3) ' // Actions
        AddNewRefCriteria(6, 0, &H2141, 3) ' // RoundCode
        AddNewRefCriteria(7, 0, &H2145, 3) ' // Trackings
        AddNewRefCriteria(8, 1, &H8, 3) ' // Delete
        AddNewRefCriteria(9, 1, &H2041, 3) ' // Complementary table.
        AddNewRefCriteria(10, 5, &H205F, 3) ' // Copy
        AddNewRefCriteria(11, 0, &H2145, 3)  '// events...
        AddNewRefCriteria(12, 0, &H4, 3) ' // .LotCode
        AddNewRefCriteria(13, 0, &H4580, 3) ' // .SectorCode
        AddNewRefCriteria(14, 0, &H2141, 3)
        AddNewRefCriteria(15, 1, &H10, 3) ' // No criteria
        AddNewRefCriteria(16, 4, &H2041, 127)

        AddNewRefCriteria(17, 2, &H2041, 127)
        AddNewRefCriteria(18, 0, &H10, 3) ' // Use in function : Calc....
        AddNewRefCriteria(19, 0, &H101, 3) ' // Use only in for function....
        AddNewRefCriteria(20, 0, &H101, 3) ' // Use only in for function....
        AddNewRefCriteria(21, 1, &H4400, 3) ' // Use only in ServiceTD Function
        AddNewRefCriteria(22, 5, &H4400, 3) ' // Use only in ServiceTD Function
        AddNewRefCriteria(23, 0, &H4, 3) ' // Use for command Set actor
        AddNewRefCriteria(24, 5, &H2001, 3) ' // Use for commnd Set Variable and for function need Article....
        AddNewRefCriteria(25, 0, &H4780, 3) ' // use Only with Function FQuantity
        AddNewRefCriteria(26, 0, &H4400, 3) ' // use Only with Function FServiceTD
        AddNewRefCriteria(27, 0, &H4580, 3) ' // use Only with function FSectorXX

        AddNewRefCriteria(28, 2, &H2041, 127) ' // LoopWithRef
        AddNewRefCriteria(29, 0, &H4000, 3) ' // LoopWithOper
        AddNewRefCriteria(30, 0, &H2143, 3) ' // No criteria
        AddNewRefCriteria(31, 0, &H4, 3) ' // day20220718 - copy article
        AddNewRefCriteria(32, 0, &H4, 3) ' // day20220718 - JCB copy
    End Sub
    Private Sub AddNewRefCriteria(ByVal Code As Short, ByVal DataType As Byte, ByVal Flag As Short, ByVal ComparisonFlag As Short)
        RefCriterias.Add(New GRefCriteria(Code, CType(DataType, EDataType), Flag, ComparisonFlag), CInt(Code))
    End Sub
    Public Function Find(ByVal Code As ERefCriteria, ByRef RefCriteria As GRefCriteria) As Boolean
        ' Fields are copied into the caller's object rather than handing out the shared entry, so
        ' later edits by the caller leave the catalogue unchanged. RefCriteria must not be
        ' Nothing. An unknown code returns False and leaves it as passed.
        If RefCriterias.ExistItem(CInt(Code)) Then
            'copy of referted RefCriteria to output RefCriteria...
            Dim Source As GRefCriteria = RefCriterias.Item(CStr(CInt(Code)))
            With RefCriteria
                .Code = Source.Code
                .DataType = Source.DataType
                .Flag = Source.Flag
                .ComparisonFlag = Source.ComparisonFlag
            End With
            Return True
        Else
            Return False
        End If
    End Function
End Class
