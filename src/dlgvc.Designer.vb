<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgvc
    Inherits dlglogin

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        Me.Name = "dlgvc"
        Me.Text = "Connect to Virtual Center"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
