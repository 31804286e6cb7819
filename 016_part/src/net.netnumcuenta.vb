' A modal form that asks for an account, a folio and a reference and hands them back through
' ReturnValue as one pipe-separated string. Main points the SQL helper at ConnectionString, builds
' the controls and blocks in ShowDialog, so the caller sets the public fields first and reads
' ReturnValue after Main returns. While the form is open, Form_Resize rescales its controls in
' proportion to the size change. Other members read ?Key=Value options from MyParameters, run
' scripts stored in the formatosdelta table, and append to a daily log file.
Imports SQLCloudV24

Public Class MainClass
    Public ConnectionString As String
    Public AppPath As String = ""
    Public Uid As String = ""
    Public Estacion As String = ""
    Public sValue As String = ""
    Public MyParameters As String = ""
    Public ReturnValue As String = ""
    Public sql As New SQLServerTools
    Public gf As New GlobalFunctions

    ''' <summary>
    ''' ConnectionString must be set before this call, because SetConnection uses it here and
    ''' EjecutaNetScript reads it later.
    ''' </summary>
    Public Sub Main()
        sql.SetConnection(ConnectionString)
        InitializeComponent()
        ShowDialog()
    End Sub
    ' Atributos para el cambio de tamaño
    Dim antAlto As Single
    Dim antAncho As Single
    ''' <summary>
    ''' The form's size at the last resize, used to compute the next scale factor; zero means it has
    ''' not been captured yet.
    ''' </summary>
    Dim AltoForm As Single
    Dim AnchoForm As Single
    ''' <summary>
    ''' Al redimensionar el formulario redibuja
    ''' </summary>
    Private Sub Form_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Establecer valores iniciaes
        If AnchoForm = 0 Then
            ' The first resize stores the size and sets the minimum to 80% of it. The height is
            ' stored 20 short, so the first pass scales controls slightly: a 500-high form stores
            ' 480 and gets a 400 minimum.
            AnchoForm = MyBase.Width
            antAncho = CSng(MyBase.Width * 0.8)
        End If
        If AltoForm = 0 Then
            AltoForm = MyBase.Height - 20
            antAlto = CSng(MyBase.Height * 0.8)
        End If
        ' Ajustar mínimos
        If MyBase.Height < antAlto Then MyBase.Height = CInt(antAlto)
        If MyBase.Width < antAncho Then MyBase.Width = CInt(antAncho)
        If Me.WindowState <> FormWindowState.Maximized Then
            ' Ajustar mínimos si no está maximizado
            If MyBase.Height < antAlto Then MyBase.Height = CInt(antAlto - 100) ' Ajustamos a -100 porque si no no redibuja bien
            If MyBase.Width < antAncho Then MyBase.Width = CInt(antAncho - 100)
        End If
        ' Ajustar los controles
        AjustaControlesForm(Me, AltoForm, AnchoForm)

        ' Establecemos los valores del Alto y Ancho del formulario
        ' en las variables globales para detectar cambios y realizar los cambios
        AltoForm = MyBase.Height
        AnchoForm = MyBase.Width
    End Sub
    ''' <summary>
    ''' Ajusta los controles de un formulario en función del cambio de medida
    ''' </summary>
    ''' <param name="Formulario">Formulario completo</param>
    ''' <param name="AntHeight">Alto anterior</param>
    ''' <param name="AntWidth">Ancho anterior</param>
    Public Sub AjustaControlesForm(ByVal Formulario As Form, ByVal AntHeight As Single, ByVal AntWidth As Single)
        Dim FactorAjusteH As Double
        Dim FactorAjusteW As Double
        Dim Control As Control
        Dim ControlFontSize As Single
        ' Factors are percent changes. From 480 to 600 high gives 25, so a control at Top 100 and
        ' 40 high moves to 125 and becomes 50 high.
        If Formulario.Height <> AntHeight Or Formulario.Width <> AntWidth Then
            FactorAjusteH = (Formulario.Height - AntHeight) * 100 / AntHeight
            FactorAjusteW = (Formulario.Width - AntWidth) * 100 / AntWidth
            ' Obtenemos las proporciones de ajuste
            For Each Control In Formulario.Controls
                '----------------------------------------------------
                '               Reposicionamos controles
                '----------------------------------------------------
                Control.Top = CInt(Control.Top + (FactorAjusteH * Control.Top) / 100)
                Control.Left = CInt(Control.Left + (FactorAjusteW * Control.Left) / 100)
                '----------------------------------------------------
                '               Redimensionamos controles
                '----------------------------------------------------
                Control.Width = CInt(Control.Width + (FactorAjusteW * Control.Width) / 100)
                Control.Height = CInt(Control.Height + (FactorAjusteH * Control.Height) / 100)
                '----------------------------------------------------
                '               Ajustamos las fuentes
                '----------------------------------------------------
                ControlFontSize = CSng(Control.Font.Size + FactorAjusteW * 0.8 * Control.Font.Size / 100)
                Control.Font = New Font(Control.Font.FontFamily, ControlFontSize, Control.Font.Style)
            Next
        End If
    End Sub

    Private Function cNull(ByVal dato As Object) As String
        Try
            ' A Nothing argument makes ToString throw, so the Catch turns it into an empty string.
            cNull = dato.ToString.Trim()
        Catch
            cNull = ""
        End Try
    End Function

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        ' Produces "Ok.|account|folio|reference". Cancel leaves ReturnValue empty, so callers can
        ' tell the two apart by the "Ok." prefix.
        ReturnValue = "Ok.|" & cNull(txtCuenta.Text) & "|" & cNull(txtFolio.Text) & "|" & cNull(txtReferencia.Text)
        Me.Close()
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ReturnValue = ""
        Me.Close()
    End Sub

    Private Sub MyMessage(ByVal mensaje As String)
        ' Shows a message by running the MENSAJE script, passing options in the same ?Key=Value
        ' format that ObtieneParametro parses.
        EjecutaNetScript("MENSAJE", "", Uid, Estacion, True, "?Mensaje=" & mensaje & "?Imagen=1?Titulo=FenriBex POS")
    End Sub

    ''' <summary>
    ''' Returns the value for a key in MyParameters, compared case-insensitively, or "" if the key
    ''' is absent. The key is read as the text between a leading ? and the next =, so the string
    ''' must start with ?. For "?A=1?B=2" and key "B", the first pass reads "A", skips to "?B=2",
    ''' matches "B" and returns "2".
    ''' </summary>
    Public Function ObtieneParametro(ByVal strParametro As String) As String
        Dim vCursor As Integer
        Dim vPosterior As Integer
        Dim vIteraciones As Boolean
        Dim vLlave As String
        Dim fuente As String
        fuente = MyParameters
        vIteraciones = True

        If MyParameters = "" Then
            ObtieneParametro = ""
            Exit Function
        End If

        While vIteraciones = True
            vPosterior = fuente.IndexOf("?")
            vCursor = fuente.IndexOf("=")

            If vPosterior >= 0 And vCursor >= 0 Then
                ' The key length is vCursor-1 only because fuente always begins with ? at this
                ' point.
                vLlave = Mid(fuente, vPosterior + 2, vCursor - 1)

                If UCase(vLlave) = UCase(strParametro) Then
                    vIteraciones = False
                    vPosterior = vCursor + 2


                    fuente = Mid(fuente, vPosterior)
                    vCursor = fuente.IndexOf("?")

                    If vCursor >= 0 Then
                        ' The value is cut at the next ?, so the last pair's value runs to the end
                        ' of the string.
                        fuente = Mid(fuente, 1, vCursor)
                    End If
                Else

                    fuente = Mid(fuente, vCursor + 2)

                    vPosterior = fuente.IndexOf("?")
                    vCursor = fuente.IndexOf("=")

                    If vPosterior >= 0 And vCursor >= 0 Then
                        ' Moves fuente to the next pair so that it starts with ? again.
                        fuente = Mid(fuente, vPosterior + 1)
                    Else
                        vIteraciones = False
                        fuente = ""
                    End If
                End If
            Else
                vIteraciones = False
                fuente = ""
            End If
        End While
        ObtieneParametro = fuente
    End Function

    ''' <summary>
    ''' Loads the script row for Procedimiento, replaces {app} in its references with AppPath and
    ''' runs it through SQLCloudTools, returning the script's return value. The Uid, Estacion and
    ''' MyParameters arguments hide the form fields of the same names.
    ''' </summary>
    Public Function EjecutaNetScript(ByVal Procedimiento As String, ByVal Referencias As String, ByVal Uid As String, ByVal Estacion As String, ByVal CompileOnMemory As Boolean, ByVal MyParameters As String, Optional ByVal NetObject As Object = Nothing) As String
        Try
            Dim dt As DataTable
            Dim csn As New SQLCloudTools
            dt = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Replace(Procedimiento, "'", "''") & "'", ConnectionString)
            ' A missing script returns "", the same as a script that returns nothing.
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return ""
            csn.RunAssembly(dt.Rows(0)("codigo").ToString(),
                            Procedimiento,
                            CDate(dt.Rows(0)("usufecha").ToString()),
                            dt.Rows(0)("referencias").ToString().Replace("{app}", AppPath),
                            Uid,
                            Estacion,
                            AppPath,
                            ConnectionString,
                            CompileOnMemory,
                            MyParameters,
                            Nothing,
                            "",
                            "")
            Return csn.getReturnValue()
        Catch ex As Exception
            ' Failures come back as text beginning "Error: " instead of an exception, so callers
            ' have to check the returned string.
            Return "Error: " & ex.Message & vbCrLf & vbCrLf & "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try
    End Function

    Public Sub logErrorFile(ByVal sData As String)
        sData = sData & vbCrLf
        Dim sKeyName As String = "LogNETCuenta"
        ' Only the file from exactly ten days earlier is deleted, so older files stay unless a log
        ' call happened on the day each one turned ten days old.
        Dim PrevFile = String.Format("{0}\Temp\{1}{2:yyyyMMdd}.txt", AppPath, sKeyName, Now().AddDays(-10))
        If System.IO.File.Exists(PrevFile) Then
            System.IO.File.Delete(PrevFile)
        End If
        Dim FileName = String.Format("{0}\Temp\{1}{2:yyyyMMdd}.txt", AppPath, sKeyName, Now())
        Try
            ' Write failures are ignored, but the text is still echoed to the console below.
            System.IO.File.AppendAllText(FileName, Now.ToString & " --- " & sData)
        Catch
        End Try
        Console.Write(sData)
    End Sub

End Class
