' Maintains which report formats one user has assigned, in a modal form with a grid. The report
' catalog is read from formatosdelta through scriptsConnectionString, and the user's assignments
' live in usurep through ConnectionString. On load, the user is read from the "?Key=Value"
' parameter string. Push then builds one grid row per catalog entry and colors it by
' ReporteAsignado. Toggling a row's "Activa" cell, or the all-rows checkbox, deletes and
' re-inserts usurep rows for cUid. Confirmation and message dialogs run as stored scripts through
' EjecutaNetScript, and the resize handlers scale child controls in proportion to each size
' change.
Imports SQLCloudV24
Imports System.IO

Public Class MainClass
    ''' <summary>
    ''' Used by sql.SetConnection and by ReporteAsignado, so it addresses the database holding
    ''' usurep.
    ''' </summary>
    Public ConnectionString As String = ""
    ''' <summary>
    ''' Addresses the database holding formatosdelta, which supplies both the report catalog and the
    ''' script code run by EjecutaNetScript.
    ''' </summary>
    Public scriptsConnectionString As String = ""
    Public AppPath As String = ""
    ''' <summary>
    ''' Raw "?Key=Value?Key=Value" string that ObtieneParametro parses; Load reads "Usuario" and
    ''' "Nombre" from it.
    ''' </summary>
    Public MyParameters As String = ""
    Public sql As New SQLServerTools
    Public tools As New SQLCloudTools
    ''' <summary>
    ''' User code that every usurep query and insert filters on. It is kept apart from Uid, which is
    ''' only passed through to scripts.
    ''' </summary>
    Private cUid As String = ""
    Public Uid As String = ""
    Public Estacion As String = ""
    Private gf As New GlobalFunctions

    ''' <summary>
    ''' InitializeComponent must build the controls before ShowDialog raises Load, which fills them;
    ''' the call blocks until the form closes.
    ''' </summary>
    Sub Main()

        InitializeComponent()
        ShowDialog()

    End Sub

    Private Sub frmMantUsuarios_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        picLogo.Image = Image.FromFile(AppPath & "/imagenes/logodark.jpg")
        btnOut.Image = Image.FromFile(AppPath & "/imagenes/cancelsmall2.png")
        ' The connection and user must be set before Push, because ReporteAsignado filters by cUid.
        sql.SetConnection(ConnectionString)
        cUid = cNull(ObtieneParametro("Usuario"))
        txtUsuario.Text = cUid & " - " & cNull(ObtieneParametro("Nombre"))
        Push()
    End Sub

    Private Sub Panel1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Panel1.Resize
        ' Static locals keep the last panel size between Resize events; a zero means no event has
        ' been seen yet.
        Static prevHeight As Single
        Static prevWidth As Single
        Static minHeight As Single
        Static minWidth As Single
        If prevWidth = 0 Then
            prevWidth = Panel1.Width
            ' The minimum is 80% of the first size seen, so shrinking stops there.
            minWidth = Panel1.Width * 0.8
        End If
        If prevHeight = 0 Then
            ' The height is stored as it is, so the first adjustment sees no growth.
            prevHeight = Panel1.Height
            minHeight = Panel1.Height * 0.8
        End If

        If Panel1.Height < minHeight Then Panel1.Height = CInt(minHeight)
        If Panel1.Width < minWidth Then Panel1.Width = CInt(minWidth)

        ' Passes the size from before this event so children scale by the relative change only.
        AjustaControlesPanel(Panel1, prevHeight, prevWidth)
        prevHeight = Panel1.Height
        prevWidth = Panel1.Width
    End Sub
    Public Sub AjustaControlesPanel(ByVal Panel1 As Panel, ByVal AntHeight As Single, ByVal AntWidth As Single)
        If Panel1.Height = AntHeight And Panel1.Width = AntWidth Then Exit Sub
        ' Percent change per axis. Example: height 500 to 600 gives Bydimen = 20, so a child at
        ' Top 50 with Height 100 moves to 60 and grows to 120.
        Dim Bydimen As Double = ((Panel1.Height - AntHeight) * 100) / AntHeight
        Dim Bxdimen As Double = ((Panel1.Width - AntWidth) * 100) / AntWidth
        ' Only direct children are scaled; nested controls follow only if their own containers
        ' handle Resize.
        For Each ctl As Control In Panel1.Controls
            ctl.Top = CInt(ctl.Top + ((Bydimen * ctl.Top) / 100))
            ctl.Left = CInt(ctl.Left + ((Bxdimen * ctl.Left) / 100))
            ctl.Width = CInt(ctl.Width + ((Bxdimen * ctl.Width) / 100))
            ctl.Height = CInt(ctl.Height + ((Bydimen * ctl.Height) / 100))
        Next
    End Sub

    Private Sub Form_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Same static-size scheme as Panel1_Resize, but applied to the whole form.
        Static prevHeight As Single
        Static prevWidth As Single
        Static minHeight As Single
        Static minWidth As Single
        ' Capture the starting Dimensions
        If prevWidth = 0 Then
            prevWidth = Me.Width
            minWidth = Me.Width * 0.8
        End If
        If prevHeight = 0 Then
            prevHeight = Me.Height
            minHeight = Me.Height * 0.8
        End If

        ' To prevent control distortion, specifies the minimum size for Form.
        If Me.Height < minHeight Then Me.Height = CInt(minHeight)
        If Me.Width < minWidth Then Me.Width = CInt(minWidth)
        ' Reduce de distortion, specifies the minimum size for Form when the state = normal
        If Me.WindowState <> FormWindowState.Maximized Then
            If Me.Height < minHeight Then Me.Height = CInt(minHeight - 100)
            If Me.Width < minWidth Then Me.Width = CInt(minWidth - 100)
        End If

        ' prevHeight and prevWidth still hold the old size at this point; they are refreshed only
        ' after scaling so the next event measures from the new size.
        Me.AjustaControlesForm(Me, prevHeight, prevWidth)

        prevHeight = Me.Height
        prevWidth = Me.Width

    End Sub
    Public Sub AjustaControlesForm(ByVal Formulario As Form, ByVal AntHeight As Single, ByVal AntWidth As Single)
        Dim Bydimen As Double
        Dim Bxdimen As Double

        ' Returning when the size is unchanged keeps repeated events from compounding rounding
        ' drift.
        If Formulario.Height = AntHeight And Formulario.Width = AntWidth Then Exit Sub
        Bydimen = ((Formulario.Height - AntHeight) * 100) / AntHeight
        Bxdimen = ((Formulario.Width - AntWidth) * 100) / AntWidth
        For Each ctl As Control In Formulario.Controls
            ctl.Top = CInt(ctl.Top + ((Bydimen * ctl.Top) / 100))
            ctl.Left = CInt(ctl.Left + ((Bxdimen * ctl.Left) / 100))
            ctl.Width = CInt(ctl.Width + ((Bxdimen * ctl.Width) / 100))
            ctl.Height = CInt(ctl.Height + ((Bydimen * ctl.Height) / 100))
            '**********************************************************************
            ' Check the list of CONTROL supported for CELL-SIZE adjustment below .
            ' in order to support more controls you must include the control in the
            ' following if Test and then insert an calle to the procedure ADJUST
            '**********************************************************************
            If TypeOf (ctl) Is DataGridView Then
                ' Grid column widths follow only the horizontal percentage, because a grid column
                ' has no height of its own to scale.
                AdjustDataGridViewCellFontAndWidth(ctl, Bxdimen)
            End If
        Next
    End Sub
    '**************************************************************
    ' This Procedure takes care of adjusting DataGridView controls
    ' CELL-SIZE
    '**************************************************************
    Public Sub AdjustDataGridViewCellFontAndWidth(ByVal dataGridView As DataGridView, ByVal WidthPercentage As Double)
        For Each col As DataGridViewColumn In dataGridView.Columns
            ' Bellow section adjust the width of DataGrid-Columns
            col.Width = CInt(col.Width + ((WidthPercentage * col.Width) / 100))
        Next
    End Sub

    ''' <summary>
    ''' Turns any value into trimmed text. An exception, such as calling ToString on Nothing, yields
    ''' "".
    ''' </summary>
    Private Function cNull(dato As Object) As String
        Try
            Return dato.ToString.Trim
        Catch x As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Doubles single quotes so the value can sit inside a quoted SQL literal built by
    ''' concatenation; Nothing and DBNull become "".
    ''' </summary>
    Private Function SqlTexto(dato As Object) As String
        If dato Is Nothing OrElse IsDBNull(dato) Then Return ""
        Return dato.ToString.Replace("'", "''")
    End Function

    Private Sub chkST_CheckedChanged(sender As Object, e As EventArgs) Handles chkST.CheckedChanged
        Try
            Dim texto As String = "Activar"
            If chkST.Checked = False Then
                texto = "desactivar"
            End If
            ' The save goes ahead unless the PREGUNTA script returns exactly "No".
            If Pregunta("Está seguro de " & texto & " la casilla para todas las sucursales") = "No" Then
                Exit Sub
            End If
            ' Column 0 is the "Activa" check column, matching the order of the array built in
            ' Push. DoEvents lets the grid repaint during long loops.
            For i As Integer = 0 To dgv.Rows.Count - 1
                dgv.Item(0, i).Value = chkST.Checked
                If chkST.Checked Then
                    dgv.Rows(i).DefaultCellStyle.BackColor = Color.LightGreen
                Else
                    dgv.Rows(i).DefaultCellStyle.BackColor = Color.Yellow
                End If
                Application.DoEvents()
            Next

            ' Every assignment for the user is cleared first, so unchecking leaves none and
            ' checking rebuilds the full set without duplicates.
            Console.WriteLine(sql.SQLExec("DELETE FROM usurep WHERE usuario = '" & SqlTexto(cUid) & "'"))
            If chkST.Checked Then
                ' The catalog is queried again instead of read from the grid. Its type filter also
                ' takes 'Reporte MRT', which Push does not list.
                Dim dt As DataTable = gf.SQLTable("SELECT f.formato, f.descrip FROM formatosdelta f WHERE (f.tipo = 'Reporte' Or f.tipo = 'Graficos' Or f.tipo = 'Reporte MRT') AND f.grupo <> '' GROUP BY " _
                          & "  f.formato, f.descrip ORDER BY  f.formato", scriptsConnectionString)
                For Each dr As DataRow In dt.Rows
                    sql.Reset()
                    sql.CreateInsert("usurep")
                    sql.AddField("formato", cNull(dr("formato")))
                    sql.AddField("usuario", cUid)
                    sql.AddField("descrip", cNull(dr("descrip")))
                    ' The builder's Exec reports success with the exact string "Ok."; anything
                    ' else is treated as an error message.
                    Dim rt As String = sql.Exec
                    If rt <> "Ok." Then
                        logErrorFile("Error al insertar: " & rt)
                        ' The loop stops at the first failed insert. Rows already inserted stay,
                        ' and the grid is reloaded from the stored assignments.
                        dgv.Rows.Clear()
                        Push()
                        Exit Sub
                    End If
                Next
                dt.Clear()
                dt.Dispose()
            End If
            MyMessage("Asignación de reportes actualizada")
        Catch Ex1 As Exception
            logErrorFile("Error al activar todas las sucursales: " & Ex1.ToString)
        End Try
    End Sub

    Private Sub Push()
        Try
            ' Each row carries grupo, formato and descrip, grouped so each combination appears
            ' once. The 'Existe' column is not read below.
            Dim dt As DataTable = gf.SQLTable("SELECT f.grupo, f.formato, f.descrip, 'NO' As 'Existe' FROM formatosdelta f WHERE f.tipo IN( 'Reporte' ,'Graficos') AND f.grupo <> '' GROUP BY " _
                          & " f.grupo, f.formato, f.descrip ORDER BY f.grupo, f.formato", scriptsConnectionString)
            If dt.Rows.Count = 0 Then
                dt.Clear()
            End If
            ' ct follows the index of the row just added. This assumes the grid starts empty,
            ' which is why callers clear it before calling Push.
            Dim ct As Integer = 0
            Dim fila As String()
            For Each dr As DataRow In dt.Rows
                ' One usurep query per catalog row decides the initial check state and color.
                Dim isExistente As Boolean = ReporteAsignado(cNull(dr("formato")))
                ' The boolean becomes "True" or "False" text in the string array. Array order is
                ' Activa, grupo, formato, descrip, which dgv_CellContentClick relies on through
                ' Cells(2) and Cells(3).
                fila = New String() {isExistente, cNull(dr("grupo")), cNull(dr("formato")), cNull(dr("descrip"))}
                dgv.Rows.Add(fila)
                If isExistente Then
                    dgv.Rows(ct).DefaultCellStyle.BackColor = Color.LightGreen
                Else
                    dgv.Rows(ct).DefaultCellStyle.BackColor = Color.Yellow
                End If
                ct += 1
                Application.DoEvents()
            Next
            dt.Clear()
            dt.Dispose()
        Catch ex1 As Exception
            logErrorFile("Error al llenar los datos: " & ex1.ToString)
        End Try
    End Sub

    Private Function ReporteAsignado(dato As Object) As Boolean
        Try
            ' A blank format returns False without querying.
            If cNull(dato) = "" Then
                Return False
            End If
            ' Any row found for this user and format counts as assigned; query errors are logged
            ' and also give False.
            Dim dt As DataTable = gf.SQLTable("SELECT formato FROM usurep WHERE usuario = '" & SqlTexto(cUid) & "' AND formato = '" & SqlTexto(dato) & "'", ConnectionString)
            If dt.Rows.Count = 0 Then
                dt.Dispose()
                Return False
            End If
            dt.Clear()
            dt.Dispose()
            Return True
        Catch ex As Exception
            logErrorFile("Error al saber si existe: " & ex.ToString)
            Return False
        End Try
    End Function

    Private Sub btn_MouseEnter(sender As Object, e As EventArgs) Handles btnConfirm.MouseEnter, _
        btnOut.MouseEnter
        Dim btn As Button = CType(sender, Button)
        btn.BackColor = Color.Beige
    End Sub

    Private Sub btn_MouseLeave(sender As Object, e As EventArgs) Handles btnConfirm.MouseLeave, _
        btnOut.MouseLeave
        Dim btn As Button = CType(sender, Button)
        btn.BackColor = Color.FromArgb(192, 192, 0)
    End Sub

    Private Function Pregunta(mensaje As String) As String
        ' Runs the stored script named PREGUNTA, passing the message and options in the same
        ' "?Key=Value" form ObtieneParametro reads. The script's return value is the answer.
        Return EjecutaNetScript("PREGUNTA", "", Uid, Estacion, True, "?Mensaje=" & mensaje & "?Boton=2?Titulo=FenriBex POS")
    End Function
    Private Sub MyMessage(mensaje As String)
        EjecutaNetScript("MENSAJE", "", Uid, Estacion, True, "?Mensaje=" & mensaje & "?Imagen=1?Titulo=FenriBex POS")
    End Sub
    Private Sub dgv_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgv.CellContentClick
        Try
            ' Only the "Activa" column reacts, and the header row (index -1) is ignored. The value
            ' is flipped here by code.
            If e.RowIndex >= 0 And e.ColumnIndex = dgv.Columns.Item("Activa").Index Then
                dgv.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = Not CBool(dgv.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
                Dim valor As Boolean = CBool(dgv.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
                ' Deleting before inserting keeps this path from adding a second usurep row for
                ' the same user and format.
                Console.WriteLine(sql.SQLExec("DELETE FROM usurep WHERE usuario = '" & SqlTexto(cUid) & "' AND formato = '" & SqlTexto(dgv.Rows(e.RowIndex).Cells(2).Value) & "'"))
                If valor Then
                    sql.Reset()
                    sql.CreateInsert("usurep")
                    sql.AddField("formato", dgv.Rows(e.RowIndex).Cells(2).Value)
                    sql.AddField("usuario", cUid)
                    sql.AddField("descrip", dgv.Rows(e.RowIndex).Cells(3).Value)
                    Dim rt As String = sql.Exec
                    If rt <> "Ok." Then
                        logErrorFile("Error al insertar: " & rt)
                        ' A failed insert puts the cell back to unchecked and yellow, so the grid
                        ' matches the table again.
                        dgv.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = False
                        dgv.Rows(e.RowIndex).DefaultCellStyle.BackColor = Color.Yellow
                    Else
                        dgv.Rows(e.RowIndex).DefaultCellStyle.BackColor = Color.LightGreen
                    End If
                Else
                    dgv.Rows(e.RowIndex).DefaultCellStyle.BackColor = Color.Yellow
                End If
            End If
        Catch ex1 As Exception
            logErrorFile("Error al validar: " & ex1.ToString)
        End Try
    End Sub

    Public Sub logErrorFile(ByVal sData As String)
        sData &= vbNewLine
        Dim prefix As String = "LogMantReportes"
        ' Only the file dated exactly ten days back is deleted, so an older log stays unless some
        ' log is written on its matching day.
        Dim filename1 As Object = String.Format("{0}\Temp\{1}{2:yyyyMMdd}.txt", AppPath, prefix, Now.AddDays(-10))
        If IO.File.Exists(filename1) Then
            IO.File.Delete(filename1)
        End If
        Dim filename As Object = String.Format("{0}\Temp\{1}{2:yyyyMMdd}.txt", AppPath, prefix, Now)
        Try
            ' An append failure is swallowed so logging never throws; the text still goes to the
            ' console.
            System.IO.File.AppendAllText(filename, Now.ToString & " --- " & sData)
        Catch
        End Try
        Console.Write(sData)
    End Sub

#Region "Runscript"
    Public Function EjecutaNetScript(ByVal Procedimiento As String, ByVal Referencias As String, ByVal Uid As String, ByVal Estacion As String, ByVal CompileOnMemory As Boolean, ByVal MyParameters As String, Optional ByVal NetObject As Object = Nothing) As String
        Dim codigo As DataTable
        Try
            Dim tools As New SQLCloudTools
            ' Script code, its date and its extra references are looked up by name in
            ' formatosdelta. No match returns "".
            codigo = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & SqlTexto(Procedimiento) & "'", scriptsConnectionString)
            If codigo Is Nothing Or codigo.Rows.Count = 0 Then Return ""
            If Not Referencias = "" Then
                ' Caller references and stored references are joined with ";", and any {app} token
                ' is replaced with AppPath.
                Referencias &= ";" & Replace(codigo.Rows(0)("referencias").ToString, "{app}", AppPath)
            Else
                Referencias = "" & Replace(codigo.Rows(0)("referencias").ToString, "{app}", AppPath)
            End If
            'La version de hoy corre scripts desde SQLCad, asi que se envia el  sql a null
            Console.WriteLine(tools.RunAssembly(codigo.Rows(0)("codigo").ToString, Procedimiento, CDate(codigo.Rows(0)("usufecha").ToString), Referencias,
                    Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, Nothing, "", scriptsConnectionString))
            ' The script's result comes from getReturnValue, not from RunAssembly's printed
            ' output. Exceptions are returned as "Error: ..." text instead of thrown.
            Return tools.getReturnValue
        Catch ex As Exception
            Return "Error: " & ex.Message & vbNewLine & vbNewLine & "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try
    End Function
#End Region

#Region "Parametros"
    Public Function ObtieneParametro(ByVal strParametro As String) As String
        Dim strCadenaParametros As String = MyParameters
        Dim I As Integer
        Dim j As Integer
        Dim k As String
        Dim Entrar As Boolean = True
        ' Returns "" when there is no parameter string or the key is absent; keys match without
        ' regard to case.
        If MyParameters = "" Then Return ""
        Do While Entrar = True
            j = strCadenaParametros.IndexOf("?")
            I = strCadenaParametros.IndexOf("=")
            If j >= 0 And I >= 0 Then
                ' Mid is 1-based, so j + 2 skips the "?" and length I - 1 reads the key when "?"
                ' is at index 0. Example: "?Usuario=abc?Nombre=X" gives j = 0, I = 8, k =
                ' "Usuario".
                k = Mid(strCadenaParametros, j + 2, I - 1)
                If UCase(k) = UCase(strParametro) Then
                    Entrar = False
                    j = I + 2
                    ' Cuts just past "="; the value runs to the next "?" or to the end. For
                    ' "Usuario" this leaves "abc".
                    strCadenaParametros = Mid(strCadenaParametros, j)
                    I = strCadenaParametros.IndexOf("?")
                    If I >= 0 Then
                        strCadenaParametros = Mid(strCadenaParametros, 1, I)
                    End If
                Else
                    ' On a mismatch, the text drops through "=" and is cut back to the next "?".
                    ' Example: "?Usuario=abc?Nombre=X" becomes "?Nombre=X", so the next pass again
                    ' finds "?" at index 0.
                    strCadenaParametros = Mid(strCadenaParametros, I + 2)
                    j = strCadenaParametros.IndexOf("?")
                    I = strCadenaParametros.IndexOf("=")
                    If j >= 0 And I >= 0 Then
                        strCadenaParametros = Mid(strCadenaParametros, j + 1)
                    Else
                        Entrar = False
                        strCadenaParametros = ""
                    End If
                End If
            Else
                Entrar = False
                strCadenaParametros = ""
            End If
        Loop
        Return strCadenaParametros
    End Function
#End Region

End Class
