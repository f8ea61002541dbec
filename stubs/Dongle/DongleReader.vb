''' <summary>
''' Stand-in for the licence dongle (a USB key read through its vendor's driver, a device that
''' is not on this machine). No dongle is ever present: Read finds none, so every licence
''' check that rests on it refuses.
''' </summary>
Public Class DongleReader
    ''' <summary>
    ''' The licence text stored in the dongle, or Nothing when no dongle is plugged in.
    ''' </summary>
    Public Function Read() As String
        Return Nothing
    End Function
End Class
