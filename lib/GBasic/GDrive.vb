''' <summary>
''' A drive of the machine.
''' </summary>
Public Class GDrive
End Class
