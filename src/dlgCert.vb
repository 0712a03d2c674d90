''' <summary>
''' Shows the Connection Server certificate that the callback saw. Its OK button trusts it, Cancel
''' does not; both only set DialogResult.
''' </summary>
Public Class dlgCert
End Class
