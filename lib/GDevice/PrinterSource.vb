''' <summary>
''' A source a printer takes its medium from: a paper stack or tray, or a key card stack or
''' antenna (contactless).
''' </summary>
Public Class PrinterSource
    Public ReadOnly Property Value As EPaperSource

    Public Shared ReadOnly Property Paper As New PrinterSource(EPaperSource.Paper)
    Public Shared ReadOnly Property PaperBack As New PrinterSource(EPaperSource.PaperBack)
    Public Shared ReadOnly Property PaperStack1 As New PrinterSource(EPaperSource.PaperStack1)
    Public Shared ReadOnly Property KeyCardStack As New PrinterSource(EPaperSource.KeyCardStack)
    Public Shared ReadOnly Property KeyCardStack1 As New PrinterSource(EPaperSource.KeyCardStack1)
    Public Shared ReadOnly Property OnitContactLess As New PrinterSource(EPaperSource.OnitContactLess)

    Private Sub New(ByVal value As EPaperSource)
        Me.Value = value
    End Sub

    Public Shared Function GetKnownPrinterSource(ByVal Value As EPaperSource) As PrinterSource
        Return New PrinterSource(Value)
    End Function

    Public ReadOnly Property IsContactless As Boolean
        Get
            Select Case Value
                Case EPaperSource.OnitContactLess, EPaperSource.KeyCardStack, EPaperSource.KeyCardStack1, _
                     EPaperSource.KeyCardStack2, EPaperSource.KeyCardStack1And2
                    Return True
                Case Else
                    Return False
            End Select
        End Get
    End Property

    Public ReadOnly Property IsPaper As Boolean
        Get
            Return Value <> EPaperSource.None AndAlso Not IsContactless
        End Get
    End Property

    ''' <summary>
    ''' The antenna of a key detector, where wearable media (gloves, watches) are written.
    ''' </summary>
    Public ReadOnly Property IsSwatchGloves As Boolean
        Get
            Return Value = EPaperSource.OnitContactLess
        End Get
    End Property
End Class
