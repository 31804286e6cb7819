''' <summary>
''' A message under a title, shown in the library's dialog until the user closes it; the dialog logs it
''' beside the program, in Temp.
''' </summary>
Public Class mensajes

    Public Sub showMessage(ByVal message As String, ByVal title As String)
        Dim frm As New frmDialog(message, title, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Temp"))
        frm.Text = title
        frm.ShowMessage()
        frm.Dispose()
    End Sub

End Class
