''' <summary>
''' Centers this form over the given Form1, using that form's position and size.
''' </summary>
Public Class FormProgress

    Private mPicStartPoint As Point

    Public Sub setPosition(fm As Form1)
        Me.Left = (fm.Left + fm.Width / 2) - (Me.Width / 2)
        Me.Top = (fm.Top + fm.Height / 2) - (Me.Height / 2)
    End Sub
End Class
