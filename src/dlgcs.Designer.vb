<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgcs
    Inherits dlglogin

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        Me.lbluser.Text = "User (DOMAIN\user):"
        Me.Name = "dlgcs"
        Me.Text = "Connect to Connection Server"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
