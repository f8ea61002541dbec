''' <summary>
''' The fiscal device of the set-up (a fiscal printer keeping the receipt journal) and the driver
''' that talks to it.
''' </summary>
Public Class GFiscalDevice
    Public ReadOnly Property Journal As String
    Private mAdapter As SkiData.FiscalDevices.IFiscalDevice

    Friend Sub New(ByVal journal As String)
        Me.Journal = journal
    End Sub

    Public ReadOnly Property Adapter As SkiData.FiscalDevices.IFiscalDevice
        Get
            If mAdapter Is Nothing Then mAdapter = New SkiData.FiscalDevices.JournalFiscalDevice(GBasicCS.GG7.LocalPath(Journal))
            Return mAdapter
        End Get
    End Property
End Class
