''' <summary>
''' Sets up its components in Main, then shows itself as a dialog.
''' </summary>
Public Class MainClass

    Public ConnectionString As String
    Public AppPath As String = ""

    Public Sub Main()
        InitializeComponent()
        Me.ShowDialog()
    End Sub

End Class
