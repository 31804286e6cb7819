' Shows a modal picker of up to nine seating sections read from the secciones table and reports
' the chosen one through ReturnValue. On load, every button on the form gets one click handler.
' Desing then colours and hides the nine section buttons. Each section row, in name order, then
' fills, decorates and reveals the next button. A click re-checks the section in the database and,
' if it exists, stores its name and button colour and closes the form. Helpers parse ?Name=value
' parameter strings, run stored scripts through SQLCloudTools and append errors to a daily log
' file.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports SQLCloudV24

Public Class MainClass
    Public scriptsConnectionString As String = ""
    Public ConnectionString As String = ""
    ''' <summary>
    ''' sql serves the section queries once SECCIONES_Load gives it ConnectionString; gf is used for
    ''' script lookups against scriptsConnectionString.
    ''' </summary>
    Public sql As New SQLServerTools
    Public sq As New SQLCloud
    Public gf As New GlobalFunctions
    Public AppPath As String = ""
    Public Uid As String = ""
    Public Estacion As String = ""

    ''' <summary>
    ''' Stays empty until a section is chosen and is formatted as name/ARGB; a section "A" on the
    ''' first button gives "A/-3317419", because opaque (205, 97, 85) packs to 0xFFCD6155, a
    ''' negative Int32.
    ''' </summary>
    Public ReturnValue As String = ""
    ''' <summary>
    ''' A ?Name=value?Name2=value2 string that ObtieneParametro searches.
    ''' </summary>
    Public MyParameters As String = ""
    Public dtVPCobrar As DataTable

    Public bandera As Boolean = False
    Public Descuento As Integer = 0
    Public Comensal As String = ""
    'para poder desplegar 9 secciones
    Public nColor1 As Color
    Public nColor2 As Color
    Public nColor3 As Color
    Public nColor4 As Color
    Public nColor5 As Color
    Public nColor6 As Color

    'para poder desplegar 9 secciones
    Public nColor7 As Color
    Public nColor8 As Color
    Public nColor9 As Color

    ''' <summary>
    ''' ShowDialog blocks until colocaMesas closes the form or the user dismisses it, so ReturnValue
    ''' is final when Main returns.
    ''' </summary>
    Sub Main()
        InitializeComponent()
        ShowDialog()
    End Sub

    Private Sub Boton_Click(sender As Object, e As System.EventArgs)
        ' The button's text is the section name and its BackColor the colour Desing gave it, and
        ' both are passed on as the choice.
        Dim BtnA As Button = CType(sender, Button)
        colocaMesas(BtnA.Text, BtnA.BackColor)
    End Sub
    Public Sub colocaMesas(ByVal strSeccion As String, ByVal intColor As Color)
        Dim myDta As DataTable
        Dim g As Integer = 0
        ' Doubling single quotes keeps a name containing an apostrophe inside the SQL literal; an
        ' empty result leaves the form open and ReturnValue unchanged.
        myDta = sql.SQLTable("SELECT * FROM secciones WHERE seccion = '" & Replace(strSeccion, "'", "''") & "'")
        If myDta.Rows.Count = 0 Then
        Else
            ReturnValue = strSeccion.Trim & "/" & intColor.ToArgb()
            Me.Close()
        End If

    End Sub
    Private Sub SECCIONES_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            sql.SetConnection(ConnectionString)
            Dim g As Integer = 0
            ' Every Button among the form's direct children gets the handler, not only the section
            ' buttons.
            For Each ctl In Me.Controls
                If TypeOf ctl Is Button Then
                    Dim btnX As Button = ctl
                    AddHandler btnX.Click, AddressOf Boton_Click
                End If
            Next
            ' Desing runs before the rows are read, so all nine buttons start hidden and only
            ' those matched to a row become visible.
            Desing()


            Dim myDta As DataTable
            myDta = sql.SQLTable("SELECT * FROM secciones ORDER BY seccion")
            Dim i As Integer = 0
            ' Row i goes to btnSeccion{i}, so the first row in seccion order lands on btnSeccion1
            ' and is reported with nColor1.
            For Each row As DataRow In myDta.Rows
                i = i + 1
                Me.Controls("btnSeccion" & i).Text = row("seccion")
                ' fumar picks FumarP.png or noFumarP.png from the images folder under AppPath,
                ' zoomed to fit the button.
                If row("fumar") Then
                    Me.Controls("btnSeccion" & i).BackgroundImage = Image.FromFile(AppPath + "/images/FumarP.png")
                    Me.Controls("btnSeccion" & i).BackgroundImageLayout = ImageLayout.Zoom
                Else
                    Me.Controls("btnSeccion" & i).BackgroundImage = Image.FromFile(AppPath + "/images/noFumarP.png")
                    Me.Controls("btnSeccion" & i).BackgroundImageLayout = ImageLayout.Zoom
                End If
                Me.Controls("btnSeccion" & i).Visible = True

            Next


        Catch ex As Exception
            ' A failure, such as a missing image file, is logged rather than shown, and rows after
            ' it are not placed.
            logErrorFile("Error Load: " & ex.ToString)
        End Try
    End Sub
    Private Sub Desing()

        'prueba para mostrar 9 secciones
        nColor1 = Color.FromArgb(205, 97, 85)
        nColor2 = Color.FromArgb(201, 199, 254)
        nColor3 = Color.FromArgb(253, 193, 247)
        nColor4 = Color.FromArgb(232, 67, 147)
        nColor5 = Color.FromArgb(0, 184, 148)
        nColor6 = Color.FromArgb(108, 92, 231)
        nColor7 = Color.FromArgb(223, 230, 233)
        nColor8 = Color.FromArgb(0, 206, 201)
        nColor9 = Color.FromArgb(45, 52, 54)


        ' Button n always gets nColor n, which is the colour colocaMesas reports for that section.
        btnSeccion1.BackColor = nColor1
        btnSeccion2.BackColor = nColor2
        btnSeccion3.BackColor = nColor3
        btnSeccion4.BackColor = nColor4
        btnSeccion5.BackColor = nColor5
        btnSeccion6.BackColor = nColor6
        btnSeccion7.BackColor = nColor7
        btnSeccion8.BackColor = nColor8
        btnSeccion9.BackColor = nColor9

        btnSeccion1.ForeColor = Color.FromArgb(251, 251, 251)
        btnSeccion2.ForeColor = Color.FromArgb(251, 251, 251)
        btnSeccion3.ForeColor = Color.FromArgb(251, 251, 251)
        btnSeccion4.ForeColor = Color.FromArgb(251, 251, 251)
        btnSeccion5.ForeColor = Color.FromArgb(251, 251, 251)
        btnSeccion6.ForeColor = Color.FromArgb(251, 251, 251)
        btnSeccion7.ForeColor = Color.FromArgb(251, 251, 251)
        btnSeccion8.ForeColor = Color.FromArgb(251, 251, 251)
        btnSeccion9.ForeColor = Color.FromArgb(251, 251, 251)

        btnSeccion1.TextAlign = ContentAlignment.TopLeft
        btnSeccion2.TextAlign = ContentAlignment.TopLeft
        btnSeccion3.TextAlign = ContentAlignment.TopLeft
        btnSeccion4.TextAlign = ContentAlignment.TopLeft
        btnSeccion5.TextAlign = ContentAlignment.TopLeft
        btnSeccion6.TextAlign = ContentAlignment.TopLeft
        btnSeccion7.TextAlign = ContentAlignment.TopLeft
        btnSeccion8.TextAlign = ContentAlignment.TopLeft
        btnSeccion9.TextAlign = ContentAlignment.TopLeft
        btnSeccion1.Visible = False
        btnSeccion2.Visible = False
        btnSeccion3.Visible = False
        btnSeccion4.Visible = False
        btnSeccion5.Visible = False
        btnSeccion6.Visible = False
        btnSeccion7.Visible = False
        btnSeccion8.Visible = False
        btnSeccion9.Visible = False
        BackColor = Color.FromArgb(255, 255, 255)

    End Sub


    'Funciones 
    Public Function clEmpty(ByVal param As String) As Boolean
        ' VB string equality treats Nothing as "", so this is True for Nothing or an empty string;
        ' whitespace-only input gives False.
        Return ((param = Nothing) Or (param = ""))
    End Function
    Private Function cNull(ByVal dato As String) As String
        Try
            ' A Nothing argument throws on Trim and yields "".
            Return dato.Trim
        Catch
            Return ""
        End Try
    End Function

    Public Function ObtieneParametro(ByVal strParametro As String) As String
        Dim PosIni As Integer
        Dim PosFin As Integer
        Dim valorLeido As String
        Dim EnBusquedaO_Final As Boolean
        Dim myText As String = MyParameters
        EnBusquedaO_Final = True
        If MyParameters = "" Then
            Return ""
        End If

        While EnBusquedaO_Final

            PosIni = myText.IndexOf("?")
            PosFin = myText.IndexOf("=")

            If PosIni >= 0 And PosFin >= 0 Then
                ' Mid is 1-based, so PosIni + 2 skips the '?', and the length PosFin - 1 equals
                ' the name length when the text starts with '?': for "?Mensaje=hola?Imagen=1",
                ' PosIni 0 and PosFin 8 give Mid(text, 2, 7) = "Mensaje".
                valorLeido = Mid(myText, PosIni + 2, PosFin - 1)
                If UCase(valorLeido) = UCase(strParametro) Then
                    EnBusquedaO_Final = False
                    ' On a case-insensitive match, PosFin + 2 is the 1-based position just past
                    ' '=', so the text becomes "hola?Imagen=1" and is cut at the next '?' to
                    ' "hola"; a last parameter has no trailing '?' and returns the rest of the
                    ' string.
                    PosIni = PosFin + 2
                    myText = Mid(myText, PosIni)
                    PosFin = myText.IndexOf("?")
                    If PosFin >= 0 Then
                        myText = Mid(myText, 1, PosFin)
                    End If
                Else
                    ' On a mismatch the text is cut past '=' and then from the next '?', so
                    ' "?Mensaje=hola?Imagen=1" becomes "?Imagen=1" for the next pass; with no
                    ' further pair the result is "".
                    myText = Mid(myText, (PosFin + 2))
                    PosIni = myText.IndexOf("?")
                    PosFin = myText.IndexOf("=")
                    If PosIni >= 0 And PosFin >= 0 Then
                        myText = Mid(myText, PosIni + 1)
                    Else
                        EnBusquedaO_Final = False
                        myText = ""
                    End If
                End If
            Else
                EnBusquedaO_Final = False
                myText = ""
            End If


        End While

        Return myText

    End Function

    ''' <summary>
    ''' Tests every 1-based position, so overlapping matches count: "aa" in "aaa" gives 2.
    ''' </summary>
    Public Function clAt(ByVal delimiter As String, ByVal text As String) As Long
        Dim i As Long
        Dim intCount As Long = 0
        For i = 1 To Len(text)
            If Mid(text, i, Len(delimiter)) = delimiter Then
                intCount = intCount + 1
            End If
        Next
        clAt = intCount
    End Function

    'Funcion para regresar solo el valor numerico de un control
    Public Function Val3(ByVal s As Object) As Integer
        Try
            ' Val reads the leading number, so "12abc" gives 12; a fractional result such as 3.5
            ' makes Integer.Parse throw, which shows a message box and returns 0.
            Val3 = Integer.Parse(Val(s))
        Catch ex As Exception
            MsgBox(ex.ToString)
            Val3 = 0
        End Try
    End Function

    ''' <summary>
    ''' Pads with trailing spaces but never truncates: "abc" with 5 gives "abc  ", and a longer
    ''' string comes back unchanged.
    ''' </summary>
    Public Function PadR(ByVal cadena As String, ByVal longitud As Integer) As String
        If Len((cadena)) >= longitud Then
            Return cadena
        Else
            Return cadena.PadRight(longitud)
        End If
    End Function

    Private Sub MyMessage(ByVal mensaje As String)
        ' Builds the parameters in the ?Name=value layout that ObtieneParametro reads and hands
        ' them to the MENSAJE script.
        EjecutaNetScript("MENSAJE", "", Uid, Estacion, True, "?Mensaje=" & mensaje & "?Imagen=1?Titulo=FenriBex POS")
    End Sub

    ''' <summary>
    ''' Uid, Estacion and MyParameters here shadow the fields of the same name; both connection
    ''' strings still come from the fields.
    ''' </summary>
    Public Function EjecutaNetScript(ByVal Procedimiento As String, ByVal Referencias As String, ByVal Uid As String, ByVal Estacion As String, ByVal CompileOnMemory As Boolean, ByVal MyParameters As String, Optional ByVal NetObject As Object = Nothing) As String

        Try

            Dim SQLCloudTools As New SQLCloudV24.SQLCloudTools
            Dim myDta As DataTable
            ' Each script's code, usufecha and references are stored by name in formatosdelta; an
            ' unknown name returns "" without running anything.
            myDta = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Replace(Procedimiento, "'", "''") & "'", scriptsConnectionString)
            If myDta Is Nothing OrElse myDta.Rows.Count = 0 Then
                Return ""
            End If

            ' Caller references come first, then the stored ones with {app} replaced by AppPath,
            ' joined by ';'.
            If Referencias <> "" Then
                Referencias = Referencias & ";" & Replace(myDta.Rows(0).Item("referencias").ToString, "{app}", AppPath)
            Else
                Referencias = "" & Replace(myDta.Rows(0).Item("referencias").ToString, "{app}", AppPath)
            End If

            ' RunAssembly's own result only goes to the console; the method returns
            ' getReturnValue, read afterwards.
            Console.WriteLine(SQLCloudTools.RunAssembly(myDta.Rows(0).Item("codigo").ToString, Procedimiento, myDta.Rows(0).Item("usufecha").ToString, Referencias, Uid, Estacion, AppPath, Me.ConnectionString, CompileOnMemory, MyParameters, Nothing, "", Me.scriptsConnectionString))
            Return SQLCloudTools.getReturnValue
        Catch ex As Exception

            ' Errors come back as a string starting "Error: " instead of an exception, so callers
            ' must inspect the text.
            Return "Error: " & ex.Message & vbCrLf & vbCrLf & "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try


    End Function
    Public Sub logErrorFile(ByVal sData As String)
        sData = sData & vbCrLf

        ' The {1:yyyyMMdd} format puts an eight-digit date in the name, giving one log file per
        ' day under AppPath.
        Dim sFile As Object = String.Format("{0}\Log SECCIONES{1:yyyyMMdd}.txt", AppPath, Now())

        Try
            ' Each entry is the current time, " --- ", then the message; a failed write is
            ' swallowed, but the message still reaches the console below.
            File.AppendAllText(sFile, Now().ToString & " --- " & sData)
        Catch
            ' En caso de que no se pudiera hacer la escritura del error a la bitácora, ignorar la falla
        End Try

        Console.Write(sData)
    End Sub

End Class
