''' <summary>
''' A period of a validity calendar worked out from a catalogue's time periods, with the day
''' bounds (ValidFrom, ValidTo) it was cut from; AddNew stores it as a period of its calendar.
''' </summary>
Friend Class TmpPeriod
    Inherits GData.GPeriod
    Public ValidFrom As Date
    Public ValidTo As Date
End Class
