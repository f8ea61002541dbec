' STAND-IN for GuiSale, the outside cash program (not part of this project) that the accounting
' program launches from its own folder to adjust or consult one shift ("adjpos:" and the
' encoded shift: the length of the password on two digits, the password, then the cashier and
' "-"-separated accounting date yyyyMMdd, company, user, cash desk model, cash desk, position).
' The cash program itself is not rebuilt: this plain window names the shift it was asked for
' and ends when it is closed, which is what the caller waits for.

Module GuiSale

    <STAThread()> Sub Main(ByVal Args As String())
        Dim Text As String = String.Join(" ", Args)
        If Text.StartsWith("adjpos:") Then
            Dim Encoded As String = Text.Substring(7)
            Dim Size As Integer = CInt(Val(Left(Encoded, 2)))
            Dim Fields() As String = Mid(Encoded, 3 + Size).Split("-"c)
            Text = "Cashier " & Fields(0)
            If Fields.Length >= 7 Then
                Text &= vbNewLine & "Shift of " & Fields(1) & ", company " & Fields(2) & ", user " & Fields(3) &
                    ", cash desk " & Fields(4) & "/" & Fields(5) & ", position " & Fields(6)
            End If
        End If

        Application.EnableVisualStyles()
        Using f As New Form, l As New Label, ok As New Button
            f.Text = "GuiSale"
            f.StartPosition = FormStartPosition.CenterScreen
            f.ClientSize = New Drawing.Size(420, 110)
            l.Dock = DockStyle.Fill
            l.TextAlign = Drawing.ContentAlignment.MiddleCenter
            l.Text = Text
            ok.Text = "OK"
            ok.Dock = DockStyle.Bottom
            ok.DialogResult = DialogResult.OK
            f.Controls.Add(l)
            f.Controls.Add(ok)
            f.AcceptButton = ok
            f.ShowDialog()
        End Using
    End Sub

End Module
