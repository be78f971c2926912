''' <summary>
''' Reports a caught exception by opening a modal winError dialog for it.
''' </summary>
Public Class clsError
    Public Shared Sub ShowError(ByVal ex As Exception)
        Dim win As New winError(ex)
        win.ShowDialog()
    End Sub
End Class
