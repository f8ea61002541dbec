' Stand-in for the key card stack of an encoder (a ticket printer that encodes key cards), which
' can't be had here: each card taken from it is a new blank chip whose card file is kept in the
' device folder, Stack<stack>/<serial number>.card (see RFDataCarrier), once encoded.

''' <summary>
''' The blank key cards of one encoder's stack.
''' </summary>
Public Class CardStack
    Private ReadOnly mFolder As String

    Public Sub New(ByVal stack As String)
        mFolder = Path.Combine(BLLKDLib.DeviceFolder, "Stack" & stack)
    End Sub

    ''' <summary>
    ''' The next blank card of the stack (a new chip serial number).
    ''' </summary>
    Public Function TakeCard() As RFDataCarrier
        Dim card As New RFDataCarrier
        card.Descriptor.SerialNumber = Guid.NewGuid().ToString("N").Substring(0, 8).ToUpperInvariant()
        card.Descriptor.ChipId = 7
        Return card
    End Function

    ''' <summary>
    ''' Issues the encoded card out of the encoder: its card file.
    ''' </summary>
    Public Sub Issue(ByVal card As RFDataCarrier)
        card.Save(Path.Combine(mFolder, card.Descriptor.SerialNumber & ".card"))
    End Sub
End Class
