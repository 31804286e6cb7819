''' <summary>
''' Shows a modal yes/no question dialog, set up from a query-like parameter string, and reports
''' which button closed it. The caller fills MyParameters before calling Main, which initializes the
''' controls and blocks in ShowDialog. The Load handler reads the message, title and default button
''' through ObtieneParametro. The click handlers set ReturnValue to "Si" or "No" and then close the
''' form, so ReturnValue stays empty if the window is closed any other way. The mouse handlers only
''' recolor the buttons.
''' </summary>
Public Class MainClass
    Public AppPath As String = ""
    Public MyParameters As String = ""
    Public ReturnValue As String = ""

    Public Sub Main()
        InitializeComponent()
        Me.ShowDialog()
    End Sub

    Private Sub frmPregunta_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblMensaje.Text = ObtieneParametro("Mensaje")
        If ObtieneParametro("Titulo") <> "" Then
            Me.Text = ObtieneParametro("Titulo")
        Else
            Me.Text = "Pregunta"
        End If
        ' Val of a missing or non-numeric value gives 0, so any value other than 2 leaves btnSi
        ' focused.
        Select Case Val(ObtieneParametro("Boton"))
            Case 1
                Me.ActiveControl = btnSi
            Case 2
                Me.ActiveControl = btnNo
            Case Else
                Me.ActiveControl = btnSi
        End Select
    End Sub

    Private Sub btnSi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSi.Click
        ReturnValue = "Si"
        Me.Close()
    End Sub

    Private Sub btnNo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNo.Click
        ReturnValue = "No"
        Me.Close()
    End Sub

    Private Sub btnSi_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnSi.MouseDown
        ' Pressed shade. MouseUp puts back the hover shade and MouseLeave puts back white.
        btnSi.BackColor = Color.SkyBlue
    End Sub

    Private Sub btnSi_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSi.MouseEnter
        btnSi.BackColor = Color.LightBlue
    End Sub

    Private Sub btnSi_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSi.MouseLeave
        btnSi.BackColor = Color.White
    End Sub

    Private Sub btnSi_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnSi.MouseUp
        btnSi.BackColor = Color.LightBlue
    End Sub

    Private Sub btnNo_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnNo.MouseDown
        btnNo.BackColor = Color.SkyBlue
    End Sub

    Private Sub btnNo_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNo.MouseEnter
        btnNo.BackColor = Color.LightBlue
    End Sub

    Private Sub btnNo_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNo.MouseLeave
        btnNo.BackColor = Color.White
    End Sub

    Private Sub btnNo_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnNo.MouseUp
        btnNo.BackColor = Color.LightBlue
    End Sub

    ''' <summary>
    ''' Returns the text after "Name=" in a string like "?Mensaje=hola?Titulo=T", comparing names
    ''' without regard to case. It gives "" when the parameter is absent or MyParameters is empty.
    ''' </summary>
    Public Function ObtieneParametro(ByVal strParametro As String) As String
        '  strParametro Serie con el parametro que buscamos.
        Dim booAviso As Boolean
        Dim intPos As Integer
        Dim intPos2 As Integer
        Dim strParam As String
        Dim strDato As String

        strParam = MyParameters
        booAviso = True

        If MyParameters = "" Then
            Return ""
        End If

        While booAviso = True
            intPos2 = strParam.IndexOf("?")
            intPos = strParam.IndexOf("=")
            ' strParam starts at a '?' on each pass, so the name runs from 1-based position 2 to
            ' just before the '='. For example, "?Mensaje=hola" gives intPos 8, and Mid(strParam,
            ' 2, 7) yields "Mensaje".
            If intPos2 >= 0 And intPos >= 0 Then
                strDato = Mid(strParam, intPos2 + 2, intPos - 1)
                If UCase(strDato) = UCase(strParametro) Then
                    booAviso = False
                    ' intPos + 2 is the 1-based position just after the '='. So
                    ' "?Mensaje=hola?Titulo=T" becomes "hola?Titulo=T", which is then cut to
                    ' "hola" at the next '?'. A last value with no '?' after it is returned whole.
                    intPos2 = intPos + 2
                    strParam = Mid(strParam, intPos2)
                    intPos = strParam.IndexOf("?")
                    If intPos >= 0 Then
                        strParam = Mid(strParam, 1, intPos)
                    End If
                Else
                    ' Skips past this '=' and then moves on to the next '?'. For example,
                    ' "hola?Titulo=T" becomes "?Titulo=T", which keeps the leading '?' that the
                    ' next pass relies on.
                    strParam = Mid(strParam, intPos + 2)
                    intPos2 = strParam.IndexOf("?")
                    intPos = strParam.IndexOf("=")
                    If intPos2 >= 0 And intPos >= 0 Then
                        strParam = Mid(strParam, intPos2 + 1)
                    Else
                        booAviso = False
                        strParam = ""
                    End If
                End If
            Else
                booAviso = False
                strParam = ""
            End If
        End While

        Return strParam

    End Function

End Class
