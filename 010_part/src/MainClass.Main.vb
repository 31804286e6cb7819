' Builds the form's controls, then shows it modally so the call returns only after the form
' closes.
Partial Public Class MainClass
    Public Sub Main()
        InitializeComponent()
        ShowDialog()
    End Sub
End Class
