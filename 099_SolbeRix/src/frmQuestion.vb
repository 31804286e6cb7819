' Modal yes/no prompt: ShowQuestion fixes the window style, writes the question into txtMensajes
' in yellow, which also logs it to the daily file, and blocks in ShowDialog until a button closes
' the form. btnConfirm sets result True, btnOut sets it False, and closing the form any other way
' leaves the default False. Both buttons turn beige on hover and go back to their resting color on
' leave.
Partial Friend Class frmQuestion

    Public Sub New(ByVal message As String, ByVal user As String, ByVal AppPathTemp As String)
        MyBase.New()

        Me.message = message
        Me.user = user
        Me.AppPathTemp = AppPathTemp

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
    End Sub

#Region "Variables"
    Public message As String = ""
    Public user As String = ""
    Public AppPathTemp As String = ""
    Public result As Boolean = False
#End Region

    Sub ShowQuestion()
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        GuiFunctions.sendMessage(Me.txtMensajes, Me.user, Me.message, Me.AppPathTemp, Color.Yellow)
        ' Returns only after Close, so the caller can read result right afterwards.
        ShowDialog()
    End Sub

#Region "Botones"
    Private Sub btnConfirm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfirm.Click
        result = True
        Me.Close()
    End Sub
    Private Sub btnOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOut.Click
        result = False
        Me.Close()
    End Sub
#End Region
#Region "Eventos"
    Private Sub btn_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfirm.MouseEnter, btnOut.MouseEnter
        Dim b As Button = sender
        b.BackColor = System.Drawing.Color.Beige
    End Sub
    Private Sub btn_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfirm.MouseLeave, btnOut.MouseLeave
        Dim b As Button = sender
        b.BackColor = System.Drawing.Color.FromArgb(192, 192, 0)
    End Sub
#End Region

End Class
