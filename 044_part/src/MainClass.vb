' A modal dialog for picking a discount percentage, plus general helpers for parameters, text,
' stored scripts and logging. On load it sets the SQL connection, sends every button placed
' directly on the form to one click handler, and labels four buttons with their percentages. A
' click turns the leading number of the button text into Descuento, stores the converted value in
' ReturnValue and closes the form, so the caller reads ReturnValue after Main returns.
' ConnectionString, scriptsConnectionString, AppPath and MyParameters must be set before Main,
' because loading and the helpers read them.
Imports System.Windows.Forms
Imports SQLCloudV24

Public Class MainClass
    Inherits Form
    '---------------
    ' Application Generic Routines and Functions
    '---------------
    ' ConnectionString es por omision.
    Public ConnectionString As String = ""
    Public sql As New SQLServerTools
    Public sq As New SQLCloud
    Public gf As New GlobalFunctions
    ''' <summary>
    ''' Database holding the formatosdelta table that EjecutaNetScript reads scripts from.
    ''' </summary>
    Public scriptsConnectionString As String
    Public AppPath As String = ""
    ' Variables de sesion
    Public Uid As String = ""
    Public Estacion As String = ""
    ''' <summary>
    ''' Empty unless a button was clicked; this is the dialog's result.
    ''' </summary>
    Public ReturnValue As String = ""
    ''' <summary>
    ''' Expected as "?name=value?name=value", the format ObtieneParametro parses and MyMessage
    ''' builds.
    ''' </summary>
    Public MyParameters As String = ""

    Public dtVPCobrar As DataTable
    Public bandera As Boolean = False
    Public Descuento As Integer = 0
    Public Comensal As String = ""

    Sub Main()
        InitializeComponent()
        ' Blocks until Boton_Click calls Close.
        Me.ShowDialog()
    End Sub

    Private Sub Boton_Click(sender As Object, e As EventArgs)
        Dim btn As Windows.Forms.Button = DirectCast(sender, Windows.Forms.Button)
        ' The percent is the number before "%": "20% de descuento" gives 20, "100% de descuento" 100.
        Descuento = Mid(btn.Text, 1, InStr(btn.Text, "%") - 1)
        Console.WriteLine(Descuento)
        ReturnValue = Me.gf.Val2(Descuento)
        Me.Close()
    End Sub

    Private Sub SELECDESC_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.sql.SetConnection(Me.ConnectionString)

        ' Only top-level controls are scanned, so buttons inside containers get no handler.
        For Each Ctrl In Me.Controls
            If TypeOf (Ctrl) Is Windows.Forms.Button Then
                Dim btn As Windows.Forms.Button
                btn = DirectCast(Ctrl, Windows.Forms.Button)
                AddHandler btn.Click, AddressOf Boton_Click
            End If
        Next
        ' Boton_Click reads the number before "%" from these texts, so each text must start with
        ' it.
        btnDesc1.Text = "0% (Sin descuento)"
        btnDesc2.Text = "20% de descuento"
        btnDesc3.Text = "50% de descuento"
        btnDesc4.Text = "100% de descuento"
        Descuento = 0
    End Sub

    Function clEmpty(ByVal param As String) As Boolean
        ' In Visual Basic a Nothing string compares equal to "", so both Nothing and "" give True.
        Return (param = Nothing) Or (param = "")
    End Function

    Private Function cNull(dato As String) As String
        Try
            ' A Nothing argument makes Trim throw, and the Catch turns that into "".
            Return dato.Trim
        Catch
            Return ""
        End Try
    End Function

    Public Function ObtieneParametro(ByVal strParametro As String) As String
        Dim str As String
        Dim posicion As Integer
        Dim Pos_Igual As Integer
        Dim band As Boolean
        Dim nombreParam As String

        str = MyParameters
        band = True
        If MyParameters = "" Then
            ObtieneParametro = ""
            Exit Function
        End If
        ' Each pass keeps str starting at a "?", so Mid(str, posicion + 2, Pos_Igual - 1) is
        ' exactly the name. For "?Mensaje=hola?Imagen=1" and "imagen": "Mensaje" fails, str
        ' becomes "?Imagen=1", then "Imagen" matches case-insensitively and "1" is returned.
        Do While band
            posicion = str.IndexOf("?")
            Pos_Igual = str.IndexOf("=")
            If posicion >= 0 And Pos_Igual >= 0 Then
                nombreParam = Mid(str, posicion + 2, Pos_Igual - 1)
                If UCase(nombreParam) = UCase(strParametro) Then
                    band = False
                    posicion = Pos_Igual + 2
                    str = Mid(str, posicion)
                    Pos_Igual = str.IndexOf("?")
                    If Pos_Igual >= 0 Then
                        str = Mid(str, 1, Pos_Igual)
                    End If
                Else
                    str = Mid(str, Pos_Igual + 2)
                    posicion = str.IndexOf("?")
                    Pos_Igual = str.IndexOf("=")
                    If posicion >= 0 And Pos_Igual >= 0 Then
                        ' Drops the unmatched value so the next "?" sits at index 0.
                        str = Mid(str, posicion + 1)
                    Else
                        band = False
                        str = ""
                    End If
                End If
            Else
                ' No name found returns "".
                band = False
                str = ""
            End If
        Loop
        Return str
    End Function

    Public Function clAt(ByVal delimiter As String, ByVal text As String) As Long
        Dim i, j As Long
        j = 0
        ' Overlapping matches count: clAt("aa", "aaa") matches at positions 1 and 2 and returns 2.
        For i = 1 To Len(text)
            If Mid(text, i, Len(delimiter)) = delimiter Then
                j = j + 1
            End If
        Next i
        Return j
    End Function

    Public Function Val3(s As Object) As Integer
        Try
            Return Int32.Parse(Val(s))
        Catch ex As Exception
            ' Any failure shows the exception text and falls through to return 0.
            MsgBox(ex.ToString)
        End Try
        Return 0
    End Function

    Public Function PadR(ByVal cadena As String, ByVal longitud As Integer) As String
        ' Obtiene la longitud de la cadena
        If Len(cadena) >= longitud Then
            ' Si es mayor o igual a la longitud, no hace nada
            Return cadena
        End If
        ' De lo contrario, regresa la cadena con espacios al final
        Return cadena.PadRight(longitud)
    End Function
    Private Sub MyMessage(mensaje As String)
        ' The "MENSAJE" script receives its message, image and title as ?name=value pairs.
        EjecutaNetScript("MENSAJE", "", Uid, Estacion, True, "?Mensaje=" & mensaje & "?Imagen=1?Titulo=FenriBex POS")
    End Sub
    Public Function EjecutaNetScript(ByVal Procedimiento As String, ByVal Referencias As String, ByVal Uid As String, ByVal Estacion As String, ByVal CompileOnMemory As Boolean, ByVal MyParameters As String, Optional ByVal NetObject As Object = Nothing) As String
        Try
            Dim ut As New SQLCloudTools
            ' Single quotes in the name are doubled so the SQL string literal stays intact.
            Dim tb As DataTable = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Replace(Procedimiento, "'", "''") & "'", scriptsConnectionString)
            If tb Is Nothing Or tb.Rows.Count = 0 Then
                Return ""
            End If
            If Referencias <> "" Then
                ' The script's stored references have "{app}" replaced by AppPath and are added
                ' after the caller's, separated by ";".
                Referencias = Referencias & ";" & Replace(tb.Rows(0).Item("referencias").ToString, "{app}", AppPath)
            Else
                Referencias = "" & Replace(tb.Rows(0).Item("referencias").ToString, "{app}", AppPath)
            End If
            Console.WriteLine(ut.RunAssembly(tb.Rows(0).Item("codigo").ToString,
                                 Procedimiento,
                                  tb.Rows(0).Item("usufecha").ToString,
                                  Referencias,
                                   Uid,
                                    Estacion,
                                     AppPath,
                                      ConnectionString,
                                       CompileOnMemory,
                                        MyParameters,
                                        Nothing,
                                        "",
                                        scriptsConnectionString
                                        ))
            ' The script's result comes from getReturnValue; the RunAssembly output only goes to
            ' the console.
            Return ut.getReturnValue
        Catch ex As Exception
            ' Errors come back as text, not as an exception, so callers must inspect the returned
            ' string.
            Return "Error: " & ex.Message & vbCrLf & vbCrLf & "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try
    End Function
    Public Sub logErrorFile(ByVal sData As String)
        sData = sData & vbCrLf
        ' One file per day: the date goes into the name as yyyyMMdd under AppPath.
        Dim sPathName As String = String.Format("{0}\Log SELECDESC{1:yyyyMMdd}.txt", AppPath, Now)
        Try
            ' Write failures are swallowed, but the text still reaches the console.
            System.IO.File.AppendAllText(sPathName, Now.ToString & " --- " & sData)
        Catch
        End Try
        Console.Write(sData)
    End Sub

End Class
