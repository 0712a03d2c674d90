Imports System.Net
Imports System.Web.Script.Serialization

''' <summary>
''' Asks for the Connection Server user (DOMAIN\user) and password and logs in to its REST API.
''' </summary>
Public Class dlgcs

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Dim uri As New Uri("https://" & Form1.horizonserver & "/view-vlsi/rest/v1/login")
        Dim auser = Split(txtuser.Text, "\", 2)
        Try
            Dim request As HttpWebRequest = WebRequest.Create(uri)
            request.Method = "POST"
            request.ContentType = "application/json"
            ' The session cookie lands in Form1.cookies, which every later getdata call sends.
            request.CookieContainer = Form1.cookies
            request.ServerCertificateValidationCallback = AddressOf My.Forms.Form1.ServerCertificateValidationCallback
            Dim login As New Dictionary(Of String, String) From {{"domain", If(auser.Length > 1, auser(0), "")}, {"username", auser(auser.Length - 1)}, {"password", txtpw.Text}}
            Dim body As Byte() = System.Text.Encoding.UTF8.GetBytes(New JavaScriptSerializer().Serialize(login))
            request.ContentLength = body.Length
            Using stream = request.GetRequestStream()
                stream.Write(body, 0, body.Length)
            End Using
            Using response = request.GetResponse()
                Form1.csrftoken = response.Headers("CSRFToken")
            End Using
            Form1.bcs = True
            ShowIcon(Form1.pbvcconn, Form1.pbvcdc, Form1.pbvcerror)
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As WebException When ex.Status = WebExceptionStatus.TrustFailure
            ' getdata shows the certificate and stores it once trusted, so the next try logs in.
            Form1.getdata(uri, "application/json", "GET", "")
        Catch ex As Exception
            ShowIcon(Form1.pbvcerror, Form1.pbvcconn, Form1.pbvcdc)
            MsgBox("Unable to log in to " & Form1.horizonserver & ": " & ex.Message, MsgBoxStyle.Exclamation, "Login Failed")
        End Try
    End Sub

End Class
