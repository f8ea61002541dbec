''' <summary>
''' The transmission library (data transfers between the cash desks and the central site).
''' </summary>
Public Class GGTransmission
    Public Function Init() As Boolean
        Return GBasic.GBGlobal.GB.GPath <> ""
    End Function
End Class

''' <summary>
''' Entry point of the transmission library: its one shared GGTransmission.
''' </summary>
Public Class GTGlobal
    Private Shared ReadOnly mGT As New GGTransmission

    Public ReadOnly Property GT As GGTransmission
        Get
            Return mGT
        End Get
    End Property
End Class
