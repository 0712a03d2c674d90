''' <summary>
''' The user and password dialog that dlgcs and dlgvc share; each logs in from its own OK handler.
''' </summary>
Public Class dlglogin

    ''' <summary>
    ''' Shows one of a row's status icons on Form1 and hides the others.
    ''' </summary>
    Protected Shared Sub ShowIcon(shown As PictureBox, ParamArray hidden As PictureBox())
        shown.Visible = True
        For Each picture In hidden
            picture.Visible = False
        Next
    End Sub

End Class
