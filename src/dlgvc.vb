''' <summary>
''' Asks for the Virtual Center user and password and logs in through Form1.c.
''' </summary>
Public Class dlgvc

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Try
            Form1.conn = Form1.c.Connect("https://" & Form1.svc & "/sdk")
            Form1.us = Form1.c.Login(txtuser.Text, txtpw.Text)
            Form1.bvc = True
            Form1.pbvgood.Visible = True
            Form1.pbvdis.Visible = False
            Form1.pbverror.Visible = False
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            Form1.pbverror.Visible = True
            Form1.pbvgood.Visible = False
            Form1.pbvdis.Visible = False
            MsgBox("Unable to connect to " & Form1.svc & ": " & ex.Message, MsgBoxStyle.Exclamation, "Login Failed")
        End Try
    End Sub

End Class
