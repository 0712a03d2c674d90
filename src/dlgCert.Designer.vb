<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgCert
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblIssuedBy = New System.Windows.Forms.Label()
        Me.lblIssuedto = New System.Windows.Forms.Label()
        Me.lblsn = New System.Windows.Forms.Label()
        Me.lblvalidfrom = New System.Windows.Forms.Label()
        Me.lbl256fp = New System.Windows.Forms.Label()
        Me.lblCertError = New System.Windows.Forms.Label()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblIssuedBy
        '
        Me.lblIssuedBy.AutoSize = True
        Me.lblIssuedBy.Location = New System.Drawing.Point(12, 12)
        Me.lblIssuedBy.Name = "lblIssuedBy"
        '
        'lblIssuedto
        '
        Me.lblIssuedto.AutoSize = True
        Me.lblIssuedto.Location = New System.Drawing.Point(12, 36)
        Me.lblIssuedto.Name = "lblIssuedto"
        '
        'lblsn
        '
        Me.lblsn.AutoSize = True
        Me.lblsn.Location = New System.Drawing.Point(12, 60)
        Me.lblsn.Name = "lblsn"
        '
        'lblvalidfrom
        '
        Me.lblvalidfrom.AutoSize = True
        Me.lblvalidfrom.Location = New System.Drawing.Point(12, 84)
        Me.lblvalidfrom.Name = "lblvalidfrom"
        '
        'lbl256fp
        '
        Me.lbl256fp.AutoSize = True
        Me.lbl256fp.Location = New System.Drawing.Point(12, 108)
        Me.lbl256fp.Name = "lbl256fp"
        '
        'lblCertError
        '
        Me.lblCertError.AutoSize = True
        Me.lblCertError.Location = New System.Drawing.Point(12, 132)
        Me.lblCertError.Name = "lblCertError"
        '
        'OK_Button
        '
        Me.OK_Button.Location = New System.Drawing.Point(372, 164)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(75, 23)
        Me.OK_Button.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OK_Button.Text = "Trust"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Location = New System.Drawing.Point(453, 164)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(75, 23)
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Text = "Cancel"
        '
        'dlgCert
        '
        Me.AcceptButton = Me.OK_Button
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(540, 199)
        Me.Controls.Add(Me.lblIssuedBy)
        Me.Controls.Add(Me.lblIssuedto)
        Me.Controls.Add(Me.lblsn)
        Me.Controls.Add(Me.lblvalidfrom)
        Me.Controls.Add(Me.lbl256fp)
        Me.Controls.Add(Me.lblCertError)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgCert"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Trust this Certificate?"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend lblIssuedBy As Label
    Friend lblIssuedto As Label
    Friend lblsn As Label
    Friend lblvalidfrom As Label
    Friend lbl256fp As Label
    Friend lblCertError As Label
    Friend OK_Button As Button
    Friend Cancel_Button As Button
End Class
