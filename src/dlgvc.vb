''' <summary>
''' Asks for the Virtual Center user and password and logs in through Form1.vimclient.
''' </summary>
Public Class dlgvc

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Try
            Form1.conn = Form1.vimclient.Connect("https://" & Form1.svc & "/sdk")
            Form1.us = Form1.vimclient.Login(txtuser.Text, txtpw.Text)
            Form1.bvc = True
            ShowIcon(Form1.pbvgood, Form1.pbvdis, Form1.pbverror)
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            ShowIcon(Form1.pbverror, Form1.pbvgood, Form1.pbvdis)
            MsgBox("Unable to connect to " & Form1.svc & ": " & ex.Message, MsgBoxStyle.Exclamation, "Login Failed")
        End Try
    End Sub

End Class
