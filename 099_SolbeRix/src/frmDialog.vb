' Modal message box: ShowMessage writes the message into txtMensajes in yellow, which also logs
' it, then blocks until the form closes; result becomes True only through the confirm button.
Partial Friend Class frmDialog

    Public Sub New(ByVal message As String, ByVal user As String, ByVal AppPathTemp As String)

        Me.message = message
        Me.user = user
        Me.AppPathTemp = AppPathTemp

        InitializeComponent()

    End Sub

#Region "Variables"
    Public message As String = ""
    Public user As String = ""
    Public AppPathTemp As String = ""
    ''' <summary>
    ''' Stays False when the form closes any way other than the confirm button.
    ''' </summary>
    Public result As Boolean = False
#End Region

    Sub ShowMessage()
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        ' A message of "@@clear" leaves the box empty and writes nothing to the log.
        GuiFunctions.sendMessage(Me.txtMensajes, Me.user, Me.message, Me.AppPathTemp, Color.Yellow)
        ShowDialog()
    End Sub

    Private Sub btnConfirm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfirm.Click
        result = True
        Me.Close()
    End Sub
    Private Sub btn_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfirm.MouseLeave
        Dim b As Button = sender
        ' Restores the button's resting color once the pointer leaves it.
        b.BackColor = System.Drawing.Color.FromArgb(192, 192, 0)
    End Sub

End Class
