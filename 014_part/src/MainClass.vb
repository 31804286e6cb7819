' Collects a new subclassification name in a dialog and inserts it into r_subclasificacion under
' the classification passed in through MyParameters. The caller fills the connection strings,
' AppPath, Uid, Estacion and MyParameters before the form loads, because Load hands
' ConnectionString to the SQL helper and saving reads the parameters. Saving rejects an empty or
' already existing name, then builds and runs the insert, and closes only when the helper answers
' "Ok.". Messages are shown by running a stored script named MENSAJE through EjecutaNetScript,
' which looks up its code with scriptsConnectionString.
Imports System.IO
Imports System.Data.SqlClient
Imports System.Drawing.Drawing2D
Imports SQLCloudV24

Public Class MainClass
    Public Sub Main()
        InitializeComponent()
        Me.ShowDialog()
    End Sub

    'Cuando se ejecuta desde SQLCloud
    Public scriptsConnectionString As String
    Public ConnectionString As String = ""


    'Tools
    Public sql As New SQLServerTools
    Public gf As New GlobalFunctions
    Public AppPath As String = ""
    Public Uid As String = ""
    Public Estacion As String = ""
    ''' <summary>
    ''' Holds "?key=value" pairs, such as "?clasificacion=5?modo=A", which ObtieneParametro reads.
    ''' </summary>
    Public MyParameters As String = ""
    Public dtPlatillo As DataTable
    Public dtComponentes As DataTable

    Private Sub Form7_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Must run before any save, since the insert built in salvaClasificacion goes through this
        ' helper's connection.
        sql.SetConnection(ConnectionString)
        Desing()
    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        Call salvaClasificacion()
    End Sub

    Sub salvaClasificacion()
        Dim dtExistente As DataTable
        Dim Clasificacion As String = ""
        Dim strTmpResp As String

        'Verifica que se indique la subclasificación
        If txtSubclasificacion.Text = "" Then
            MyMessage("Es necesario indique la clasificación del menú")
            txtSubclasificacion.Focus()
            Exit Sub
        End If

        'Verifica que no exista la subclasificación
        dtExistente = sql.SQLTable("SELECT * FROM r_subclasificacion WHERE subclasificacion = '" & Replace(txtSubclasificacion.Text, "'", "''") & "'", ConnectionString)
        ' Any nonzero row count converts to True, so a single matching row blocks the duplicate.
        If dtExistente.Rows.Count Then
            MyMessage("Ya existe la subclasificación indicada --> " & txtSubclasificacion.Text)
            txtSubclasificacion.Focus()
            Exit Sub
        End If

        ' Comes back empty when MyParameters lacks the key, and the insert still goes ahead with
        ' that empty value.
        Clasificacion = ObtieneParametro("clasificacion")

        'completa la insercción de dato
        sql.Reset()
        sql.CreateInsert("r_subclasificacion")
        sql.AddField("subclasificacion", txtSubclasificacion.Text)
        sql.AddField("clasificacion", Clasificacion)
        ' The description is stored as the same text as the subclassification name.
        sql.AddField("descripcion", txtSubclasificacion.Text)
        strTmpResp = sql.Exec()


        ' Only the exact reply "Ok." counts as success; any other text is shown to the user, and
        ' the form stays open so the name can be corrected.
        If strTmpResp <> "Ok." Then
            MyMessage("Error al guardar subclasificacion:  " & strTmpResp)
            Exit Sub
        Else
            Me.Close()
        End If

    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        Me.Close()
    End Sub

    Private Sub Desing()
        'Cambio de color en botones
        btnAceptar.BackColor = Color.FromArgb(22, 160, 134)
        btnCancelar.BackColor = Color.FromArgb(205, 97, 85)
        btnAceptar.ForeColor = Color.FromArgb(236, 240, 241)
        btnCancelar.ForeColor = Color.FromArgb(236, 240, 241)
    End Sub

    Private Function cNull(ByVal dato As String) As String
        Try
            ' A Nothing argument throws on Trim and falls into the Catch, which gives an empty
            ' string.
            cNull = dato.Trim
        Catch
            cNull = ""
        End Try
    End Function

    'mandamos un mensaje
    Private Sub MyMessage(mensaje As String)
        ' Packs the text, icon and title in the same "?key=value" form that ObtieneParametro
        ' reads.
        Call EjecutaNetScript("MENSAJE", "", Uid, Estacion, True, "?Mensaje=" & mensaje & "?Imagen=1?Titulo=FenriBex POS")
    End Sub


    Public Function EjecutaNetScript(ByVal Procedimiento As String, ByVal Referencias As String, ByVal Uid As String, ByVal Estacion As String, ByVal CompileOnMemory As Boolean, ByVal MyParameters As String, Optional ByVal NetObject As Object = Nothing) As String
        Try

            Dim dtRuta As DataTable, oAssembly As New SQLCloudTools

            'Obtiene datos del assembly
            dtRuta = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Replace(Procedimiento, "'", "''") & "'", scriptsConnectionString)
            ' A missing script yields an empty result instead of an error.
            If dtRuta Is Nothing OrElse dtRuta.Rows.Count = 0 Then
                Return ""
            End If

            'Referencias
            If Referencias <> "" Then
                ' References from the caller come first, and the stored list is appended after a
                ' semicolon with each {app} placeholder replaced by AppPath.
                Referencias &= ";" & Replace(dtRuta.Rows(0).Item("referencias").ToString, "{app}", AppPath)
            Else
                Referencias = "" & Replace(dtRuta.Rows(0).Item("referencias").ToString, "{app}", AppPath)
            End If

            'Run assembly
            Console.WriteLine(oAssembly.RunAssembly(dtRuta.Rows(0).Item("codigo").ToString, Procedimiento, CDate(dtRuta.Rows(0).Item("usufecha").ToString), Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, Nothing, "", scriptsConnectionString))
            Return oAssembly.getReturnValue

        Catch ex As Exception
            ' Any failure, including a stored usufecha that CDate cannot parse, comes back as text
            ' starting with "Error:" instead of an exception.
            Return "Error: " & ex.Message & vbNewLine & vbNewLine & "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try
    End Function

    Public Function ObtieneParametro(ByVal strParametro As String) As String
        Dim strBuscado As String, strTMP As String
        Dim bContinua As Boolean
        Dim i1 As Integer, i2 As Integer
        ObtieneParametro = ""

        strTMP = MyParameters
        bContinua = True
        If MyParameters = "" Then Exit Function

        ' Trace for "?clasificacion=5?modo=A" searching "modo": the first key read is
        ' "clasificacion", which does not match, so the text is cut to "5?modo=A" and then to
        ' "?modo=A". The next pass reads "modo" and keeps "A" after the "="; no "?" follows, so it
        ' returns "A".
        Do While bContinua
            i1 = strTMP.IndexOf("?")
            i2 = strTMP.IndexOf("=")
            If i1 >= 0 And i2 >= 0 Then
                ' Mid is 1-based, so i1 + 2 skips the "?", and with "?" at position zero the
                ' length i2 - 1 spans the key up to the "=".
                strBuscado = Mid(strTMP, i1 + 2, i2 - 1)
                If UCase(strBuscado) = UCase(strParametro) Then
                    bContinua = False
                    i1 = i2 + 2
                    strTMP = Mid(strTMP, i1)
                    i2 = strTMP.IndexOf("?")
                    If i2 >= 0 Then
                        ' Cuts the value at the next "?", so "5?modo=A" becomes "5".
                        strTMP = Mid(strTMP, 1, i2)
                    End If
                Else
                    strTMP = Mid(strTMP, i2 + 2)
                    i1 = strTMP.IndexOf("?")
                    i2 = strTMP.IndexOf("=")
                    If i1 >= 0 And i2 >= 0 Then
                        strTMP = Mid(strTMP, i1 + 1)
                    Else
                        ' No further pair remains, so the key was not found and an empty string is
                        ' returned.
                        bContinua = False
                        strTMP = ""
                    End If
                End If
            Else
                bContinua = False
                strTMP = ""
            End If
        Loop
        Return strTMP
    End Function

    'Bitacora
    Sub logErrorFile(ByVal sData As String)
        'Genera reporte de errores
        sData = sData & vbNewLine

        ' The date, formatted yyyyMMdd, is appended to the name so that each day writes to its own
        ' file under AppPath.
        Dim strPath As String = String.Format("{0}\Log RES_SUBCLASIFICACION{1:yyyyMMdd}.txt", AppPath, Now())
        Try
            ' Write failures are swallowed so logging never interrupts the caller; the line is
            ' still echoed to the console.
            File.AppendAllText(strPath, Now.ToString & " --- " & sData)
        Catch
        End Try
        Console.Write(sData)
    End Sub

End Class
