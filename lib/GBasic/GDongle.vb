''' <summary>
''' The licence check: a company that works with a dongle may go on only while the dongle is
''' plugged in. The dongle is read through its device (stubs/Dongle).
''' </summary>
Public Class GDongle
    Private ReadOnly mReader As New Dongle.DongleReader

    ''' <summary>
    ''' True when the dongle is there. Otherwise False, after a message unless NoMessage; a
    ''' message closes by itself after TimeOut seconds (0: it waits for the user).
    ''' </summary>
    Public Function CheckDongleMsgBox(ByVal CompanyCode As String, ByVal NoMessage As Boolean, ByVal TimeOut As Integer) As Boolean
        Dim licence As String = mReader.Read()
        If Not String.IsNullOrEmpty(licence) Then Return True
        Dim text As String = "No licence dongle was found for company " & CompanyCode & "."
        GBGlobal.GB.Error.InitWithString(text, GDeclaration.EErrorLevel.ELError, "GDongle", "CheckDongleMsgBox", CompanyCode, "", 0, "")
        If Not NoMessage AndAlso Not GBGlobal.GB.NoMsgBoxForError Then
            Using f As New Form, l As New Label, ok As New Button, t As New Timer
                f.Text = "Licence"
                f.FormBorderStyle = FormBorderStyle.FixedDialog
                f.StartPosition = FormStartPosition.CenterScreen
                f.ClientSize = New Drawing.Size(360, 100)
                l.Dock = DockStyle.Fill
                l.TextAlign = Drawing.ContentAlignment.MiddleCenter
                l.Text = text
                ok.Text = "OK"
                ok.Dock = DockStyle.Bottom
                ok.DialogResult = DialogResult.OK
                f.Controls.Add(l)
                f.Controls.Add(ok)
                f.AcceptButton = ok
                If TimeOut > 0 Then
                    t.Interval = TimeOut * 1000
                    AddHandler t.Tick, Sub() f.Close()
                    t.Start()
                End If
                f.ShowDialog()
            End Using
        End If
        Return False
    End Function
End Class
