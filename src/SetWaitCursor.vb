''' <summary>
''' Turns the wait cursor on around a long operation, and off again.
''' </summary>
Public Class SetWaitCursor
    Public Shared Sub Show()
        Application.UseWaitCursor = True
        Cursor.Current = Cursors.WaitCursor
    End Sub

    Public Shared Sub Hide()
        Application.UseWaitCursor = False
        Cursor.Current = Cursors.Default
    End Sub
End Class
