Namespace GDTAPersist

    ''' <summary>
    ''' The medium a ticket item is booked on; ToString gives the key the access control knows it by.
    ''' Stored in the ticket item's row (IdentificationType D or B).
    ''' </summary>
    Public MustInherit Class AbstractIdentification

        ''' <summary>
        ''' Each subclass writes IdentificationType together with only its own columns into the
        ''' ticket item's values, and FromRow reads them back by that type letter.
        ''' </summary>
        Friend MustOverride Sub GetColumns(ByVal values As Dictionary(Of String, Object))

        ''' <summary>
        ''' Any other or empty IdentificationType, as on a ticket item stored without a medium,
        ''' gives Nothing.
        ''' </summary>
        Friend Shared Function FromRow(ByVal row As DataRow) As AbstractIdentification
            Select Case GetString(row, "IdentificationType")
                Case "D" : Return New DataCarrierDescriptor(GetString(row, "ChipId"), GetString(row, "SerialNumber"), GetString(row, "LuhnNumber"))
                Case "B" : Return New BarcodeIdentification(GetString(row, "Barcode"))
                Case Else : Return Nothing
            End Select
        End Function

    End Class

    Public Class DataCarrierDescriptor
        Inherits AbstractIdentification

        Public ChipId As String
        Public SerialNumber As String
        Public LuhnNumber As String

        Public Sub New(ByVal chipId As String, ByVal serialNumber As String, ByVal luhnNumber As String)
            Me.ChipId = chipId
            Me.SerialNumber = serialNumber
            Me.LuhnNumber = luhnNumber
        End Sub

        Friend Overrides Sub GetColumns(ByVal values As Dictionary(Of String, Object))
            values("IdentificationType") = "D"
            values("ChipId") = ChipId
            values("SerialNumber") = SerialNumber
            values("LuhnNumber") = LuhnNumber
        End Sub

        ''' <summary>
        ''' Joins the three parts with hyphens, so chip "A", serial "7" and Luhn "3" give "A-7-3".
        ''' Empty parts keep their hyphens, so all three empty give "--".
        ''' </summary>
        Public Overrides Function ToString() As String
            Return ChipId & "-" & SerialNumber & "-" & LuhnNumber
        End Function
    End Class

    Public Class BarcodeIdentification
        Inherits AbstractIdentification

        Public Identificator As String

        Public Sub New(ByVal identificator As String)
            Me.Identificator = identificator
        End Sub

        ''' <summary>
        ''' Only the Barcode column is added, so the chip columns are not named in the insert.
        ''' </summary>
        Friend Overrides Sub GetColumns(ByVal values As Dictionary(Of String, Object))
            values("IdentificationType") = "B"
            values("Barcode") = Identificator
        End Sub

        Public Overrides Function ToString() As String
            Return Identificator
        End Function
    End Class

End Namespace
