' Lists products from the prods table, filtered by the line and family combos and a stock
' checkbox, and lets the user edit each product's first price in the grid. Main binds the shared
' sql object to ConnectionString and shows the form modally, so ConnectionString must be set
' before Main is called. Clicking btnagregar rebuilds the grid through RefreshGrid, and finishing
' a cell edit calls Guarda, which writes the price back. When chkImpuesto is checked, both sides
' use the tax rate: the grid shows the price with tax and Guarda strips the tax back out. Errors
' go to logFile, and user messages go through EjecutaNetScript, which runs a script stored in the
' formatosdelta table.
Imports SQLCloudV24
Imports System.IO
Imports System.Globalization


Public Class MainClass
    Inherits System.Windows.Forms.Form

#Region "Declaraciones"
    ''' <summary>
    ''' Bound to sql in Main, and also passed to RefreshGrid's query and to every script run by
    ''' EjecutaNetScript.
    ''' </summary>
    Public ConnectionString As String = ""
    ''' <summary>
    ''' Database that holds the formatosdelta scripts read by EjecutaNetScript.
    ''' </summary>
    Public scriptsConnectionString As String
    Public Uid As String = ""
    Public Estacion As String = ""
    Public AppPath As String = ""
    ''' <summary>
    ''' Expected in the form "?name=value?name=value", which is the format ObtieneParametro parses.
    ''' </summary>
    Public MyParameters As String = ""
    Public cModo As String = "Ingreso"
    ''' <summary>
    ''' Cleared to an empty string by the close button before the form closes.
    ''' </summary>
    Public ReturnValue As String = ""
    Public sql As New SQLServerTools
    Public gf As New GlobalFunctions
    Public sDato As String = ""

#End Region

#Region "Principal"
    Public Sub Main()
        InitializeComponent()
        sql.SetConnection(ConnectionString)
        Me.ShowDialog()
    End Sub
#End Region

#Region "Form_resize"
    Private Sub Form_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Static locals keep the previous size between Resize events; zero marks the first event,
        ' which records the size and sets the minimum to 80% of it, e.g. a 1000x600 form gets
        ' minimums of 800x480.
        Static AnchoInicial As Single
        Static MinDefHeight As Single
        Static MinDefWidth As Single
        Static AltoInicial As Single
        If AnchoInicial = 0 Then
            AnchoInicial = Me.Width
            MinDefWidth = CSng(Me.Width * 0.8)
        End If
        If AltoInicial = 0 Then
            ' Starting 20 below the real height makes the first call see a height change, e.g. 600
            ' gives a baseline of 580 and controls scale vertically by 20*100/580, about 3.45%.
            AltoInicial = Me.Height - 20
            MinDefHeight = CSng(Me.Height * 0.8)
        End If
        If Me.Height < MinDefHeight Then
            Me.Height = CInt(MinDefHeight)
        End If
        If Me.Width < MinDefWidth Then
            Me.Width = CInt(MinDefWidth)
        End If
        ' Reached with a size still under the minimum only if the assignments above did not take
        ' effect.
        If Me.WindowState <> FormWindowState.Maximized Then
            If Me.Height < MinDefHeight Then
                Me.Height = CInt(MinDefHeight - 100)
            End If
            If Me.Width < MinDefWidth Then
                Me.Width = CInt(MinDefWidth - 100)
            End If
        End If
        ' se hace el llamado a la función que se encargará de ajustar el tamaño de controles en el formulario
        AjustaControlesForm(Me, AltoInicial, AnchoInicial)
        ' Saving the new size as the baseline makes the next event scale from this size rather
        ' than compounding from the first one.
        AltoInicial = Me.Height
        AnchoInicial = Me.Width
    End Sub

    Public Sub AjustaControlesForm(ByVal Formulario As Form, ByVal AntHeight As Single, ByVal AntWidth As Single)
        ' esta función le pasamos el objeto formulario en el que está, y el alto y ancho anteriores del formulario
        ' no es posible utilizar las variables Height y Width del formulario como globales, porque ya contienen el alto
        ' y ancho actuales, así que se pasan, una guarda el alto ANTERIOR y la otra el ANCHO anterior
        ' ¿qué son esos valores? los del alto y ancho del formulario en su estado ACTUAL, ya que el ajuste se hace
        ' DESPUÉS de ajustado el formulario a las nuevas dimensiones; por tanto, los valores anteriores son los del 
        ' momento ANTERIOR a realizar el ajuste
        Dim PorcientoAlto As Double
        Dim PorcientoAncho As Double
        Dim Ctl As Control
        Dim nFaktor As Single
        ' Only direct children of Formulario.Controls are moved; controls inside containers are
        ' not visited. Example: width 800 to 1000 gives PorcientoAncho 25, so a control at Left 40
        ' and Width 200 moves to 50 and widens to 250.
        If Formulario.Height <> AntHeight Or Formulario.Width <> AntWidth Then
            ' se obtienen relaciones entre tamaños anteriores y actual
            PorcientoAlto = ((Formulario.Height - AntHeight) * 100) / AntHeight
            PorcientoAncho = ((Formulario.Width - AntWidth) * 100) / AntWidth
            ' ahora con un ciclo vamos por cada uno de los controles del formulario para ajustar su tamaño
            For Each Ctl In Formulario.Controls
                ' en las siguientes instrucciones se multiplica el valor del cambio de tamaño por el 
                ' valor actual de la propiedad que lo determina para decidir cuanto aumentar o disminuir
                ' no editar estas instrucciones
                Ctl.Top = CInt(Ctl.Top + ((PorcientoAlto * Ctl.Top) / 100))
                Ctl.Left = CInt(Ctl.Left + ((PorcientoAncho * Ctl.Left) / 100))
                Ctl.Width = CInt(Ctl.Width + ((PorcientoAncho * Ctl.Width) / 100))
                Ctl.Height = CInt(Ctl.Height + ((PorcientoAlto * Ctl.Height) / 100))
                ' ahora ajustamos el tamaño de fuente de los controles
                ' usamos un factor de 0.8 para evitar que la fuente
                ' sea ajustada al mismo ritmo que los otros controles
                ' esto se hace para evitar que un texto grande aumente
                ' de tamaño más que su control como tal
                nFaktor = CSng(Ctl.Font.Size + ((PorcientoAncho * 0.8) * Ctl.Font.Size) / 100)
                Ctl.Font = New System.Drawing.Font(Ctl.Font.FontFamily, nFaktor, Ctl.Font.Style)
            Next
        End If
    End Sub

#End Region

#Region "Llenardatesparamovs"

    Private Sub DBFamilia_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles DBFamilia.DropDown
        Try
            ' Reloaded each time the list opens; GROUP BY yields each family once, and rows whose
            ' article is 'SYS' are left out. On error the previous list stays.
            Dim dt As DataTable = sql.SQLTable("SELECT familia FROM prods WHERE articulo <> 'SYS' GROUP BY familia")
            DBFamilia.DataSource = dt
            DBFamilia.DisplayMember = "familia"
            DBFamilia.ValueMember = "familia"
        Catch ex As Exception
            logFile("Error al llenar familias: " & ex.ToString())
        End Try
    End Sub

    Private Sub DBLinea_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles DBLinea.DropDown
        Try
            ' Shows the linea code but uses descrip as the value; RefreshGrid filters on the
            ' displayed text, which is the linea code.
            Dim dt As DataTable = sql.SQLTable("SELECT linea, descrip FROM lineas ORDER BY descrip")
            DBLinea.DataSource = dt
            DBLinea.DisplayMember = "linea"
            DBLinea.ValueMember = "descrip"
        Catch ex As Exception
            logFile("Error al llenar lineas: " & ex.ToString())
        End Try
    End Sub

#End Region

#Region "Grid"
    Private Sub RefreshGrid()
        Try
            Dim dtGrid As DataTable
            Dim strWhere = ""
            Dim sSQL As String
            ' Each filter fragment starts with AND so it can follow the fixed condition on 'SYS'
            ' in any combination. Quotes are doubled to keep the text a valid literal, and LIKE
            ' adds no wildcards, so it matches the exact code unless the user types % or _.
            If Not String.IsNullOrEmpty(DBLinea.Text) Then
                strWhere = strWhere & " AND prods.linea LIKE " & "'" & DBLinea.Text.Replace("'", "''") & "'"
            End If
            If Not String.IsNullOrEmpty(DBFamilia.Text) Then
                strWhere = strWhere & " AND prods.familia = " & "'" & DBFamilia.Text.Replace("'", "''") & "'"
            End If
            If chkexistencias.Checked Then
                ' The 0.001 threshold leaves out zero stock and tiny rounding remainders.
                strWhere += " AND prods.existencia > 0.001"
            End If

            sSQL = "SELECT "
            sSQL = sSQL & "prods.articulo, "
            sSQL = sSQL & "prods.descrip, "
            If chkImpuesto.Checked Then
                ' Shown price includes tax, e.g. precio1 100 with valor 16 gives 116.00; Guarda
                ' divides by the same factor when saving.
                sSQL = sSQL & "ROUND(prods.precio1 * (1 + (impuestos.valor/100)), 2) AS 'Precio 1' "
            Else
                sSQL = sSQL & "Round(prods.precio1, 2) AS 'Precio 1' "
            End If

            ' The inner join means a product whose impuesto has no row in impuestos is not listed.
            sSQL = sSQL & "FROM prods INNER JOIN impuestos on prods.impuesto = impuestos.impuesto "
            sSQL = sSQL & "WHERE "
            sSQL = sSQL & "prods.articulo <> 'SYS' " & strWhere & " ORDER BY prods.descrip"

            Console.WriteLine(sSQL)

            dtGrid = sql.SQLTable(sSQL, ConnectionString)
            ' The grid must already have columns named articulo, descripcion and precio; rows are
            ' cleared and refilled, not bound.
            DataGridView1.Rows.Clear()

            For Each dr As DataRow In dtGrid.Rows
                With DataGridView1

                    Dim nfila = .Rows.Add()
                    .Rows(nfila).Cells("articulo").Value = dr("articulo")
                    .Rows(nfila).Cells("descripcion").Value = dr("descrip")
                    .Rows(nfila).Cells("precio").Value = gf.Val2(dr("Precio 1")).ToString("#####0.00")

                End With
            Next
        Catch ex As Exception
            logFile("error al llenar el grid: " & ex.ToString)
        End Try

    End Sub

#End Region


#Region "Navegación"

    Private Sub btnagregar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnagregar.Click
        Try
            RefreshGrid()
        Catch ex As Exception
            logFile("error en el filtro basado en DBLinea: " & ex.ToString())
        End Try

    End Sub


    Private Sub DataGridView1_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellEndEdit
        ' Runs after an edit in any column, and each time saves the current row's price.
        Guarda()
    End Sub


    Private Sub Guarda()
        Console.WriteLine("entra a guarda")
        Dim sCtaID As String
        Dim sResult As String
        Try
            Dim rowCte As DataGridViewRow
            ' At CellEndEdit, CurrentRow is the row just edited, which supplies both the price and
            ' the article key.
            rowCte = DataGridView1.CurrentRow

            sCtaID = sql.SQLExec_id(sql.SQL)

            sql.Reset()

            Dim nPrecio As Double
            ' Parsed with the current culture, then written with the invariant culture so the SQL
            ' always gets a dot decimal, e.g. "116,00" under a comma culture becomes 116.
            If Not Double.TryParse(Convert.ToString(rowCte.Cells("precio").Value), nPrecio) Then
                MyMessage("Error, no se pudo completar el update de pedidos: precio no válido")
                Exit Sub
            End If
            Dim sPrecio As String = nPrecio.ToString(CultureInfo.InvariantCulture)
            Dim sArticulo As String = Convert.ToString(rowCte.Cells("articulo").Value).Replace("'", "''")

            If chkImpuesto.Checked Then

                ' The typed price is treated as gross and divided by 1 + valor/100 in SQL, so 116
                ' with valor 16 stores 100, matching what RefreshGrid displays.
                sResult = sql.SQLExec("UPDATE prods SET prods.PRECIO1 = " & sPrecio & " / (1+(impuestos.Valor/100)) FROM prods INNER JOIN impuestos ON prods.IMPUESTO = impuestos.Impuesto WHERE prods.articulo = '" & sArticulo & "'")
            Else
                sResult = sql.SQLExec("UPDATE prods SET precio1 = " & sPrecio & " WHERE articulo = '" & sArticulo & "'")
            End If

            ' Any text other than "Ok." is taken as the failure reason and shown through
            ' MyMessage.
            If sResult <> "Ok." Then
                MyMessage("Error, no se pudo completar el update de pedidos: " & sResult)
                Exit Sub
            End If

        Catch ex As Exception
            logFile("Error al guardar: " & ex.ToString())
        End Try

    End Sub


    Private Sub btncerrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btncerrar.Click

        ReturnValue = ""
        Me.Close()


    End Sub




    ''' <summary>
    ''' Returns the trimmed text, or "" when dato is Nothing and ToString throws.
    ''' </summary>
    Private Function cNull(ByVal dato As Object) As String
        Try
            Return dato.ToString.Trim
        Catch
            Return ""
        End Try

    End Function


#End Region

#Region "Funciones"

    '************************************************************************************
    ' Obtiene parametros generales de los movimientos enviados por FenriBex POS
    '************************************************************************************
    Public Function ObtieneParametro(ByVal strParametro As String) As String
        Dim nPosIgual As Integer
        Dim nPosInt As Integer
        Dim cNextVar As String
        Dim bSigue As Boolean
        Dim sParameters As String
        sParameters = MyParameters
        bSigue = True
        ' Example with "?Mensaje=hola?Titulo=x": asking for Titulo first reads "Mensaje", skips
        ' past its '=', cuts to the next '?', then matches "Titulo" and returns "x". Asking for
        ' Mensaje returns "hola". Names match without regard to case, and an unknown name returns
        ' "".
        If MyParameters = "" Then Return ""
        Do While bSigue
            nPosInt = sParameters.IndexOf("?")
            nPosIgual = sParameters.IndexOf("=")
            If nPosInt >= 0 And nPosIgual >= 0 Then
                ' The length nPosIgual-1 gives the name only when the text starts with '?', which
                ' the skip branch restores by cutting back to the next '?'.
                cNextVar = Mid(sParameters, nPosInt + 2, nPosIgual - 1)
                If UCase(cNextVar) = UCase(strParametro) Then
                    bSigue = False
                    nPosInt = nPosIgual + 2
                    ' The value starts just after '=' and runs up to the next '?', or to the end
                    ' of the string.
                    sParameters = Mid(sParameters, nPosInt)
                    nPosIgual = sParameters.IndexOf("?")
                    If nPosIgual >= 0 Then
                        sParameters = Mid(sParameters, 1, nPosIgual)
                    End If
                Else
                    sParameters = Mid(sParameters, nPosIgual + 2)
                    nPosInt = sParameters.IndexOf("?")
                    nPosIgual = sParameters.IndexOf("=")
                    If nPosInt >= 0 And nPosIgual >= 0 Then
                        sParameters = Mid(sParameters, nPosInt + 1)
                    Else
                        bSigue = False
                        sParameters = ""
                    End If
                End If
            Else
                bSigue = False
                sParameters = ""
            End If
        Loop
        Return sParameters
    End Function

    '************************************************************************************
    ' Sugerir un mensaje al POS
    'Parametros:
    '    Mensaje: Mensaje	
    '************************************************************************************
    Sub MyMessage(ByVal mensaje As String)
        ' Runs the stored "Mensaje" script for the current user and station in the same
        ' ?name=value format; the script's return value is discarded.
        EjecutaNetScript("Mensaje", "", Uid, Estacion, True, "?Mensaje=" & mensaje & "?Titulo=FenriBex POS?Imagen=1")
    End Sub

    Function Pregunta(ByVal mensaje As String) As String
        ' Returns the "PREGUNTA" script's return value as is, so the caller interprets the answer.
        Return EjecutaNetScript("PREGUNTA", "", Uid, Estacion, True, "?Mensaje=" & mensaje & "?Titulo=FenriBex POS?Boton=2")
    End Function


    '************************************************************************************
    ' Ejecuta procesos en sql
    'Parametros:
    '    Procedimiento: Nombre del proceso	
    '    Referencias: Bases de datos involucradas en el proceso	
    '************************************************************************************
    Public Function EjecutaNetScript(ByVal Procedimiento As String, ByVal Referencias As String, ByVal Uid As String, ByVal Estacion As String, ByVal CompileOnMemory As Boolean, ByVal MyParameters As String, Optional ByVal NetObject As Object = Nothing) As String
        Try
            Dim cd As New SQLCloudTools
            Dim dt As DataTable
            ' The script is looked up by name through scriptsConnectionString; if no row matches,
            ' the result is "".
            dt = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Replace(Procedimiento, "'", "''") & "'", scriptsConnectionString)
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return ""
            ' The row's references, with {app} replaced by AppPath, go after the caller's
            ' references, joined by ';'.
            If Referencias <> "" Then
                Referencias = Referencias & ";" & Replace(dt.Rows(0)("referencias").ToString, "{app}", AppPath)
            Else
                Referencias = "" & Replace(dt.Rows(0)("referencias").ToString, "{app}", AppPath)
            End If

            ' RunAssembly's direct result only goes to the console; the value handed back comes
            ' from getReturnValue afterwards.
            Console.WriteLine(cd.RunAssembly(dt.Rows(0)("codigo").ToString, Procedimiento, CDate(dt.Rows(0)("usufecha").ToString), Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, Nothing, "", scriptsConnectionString))
            Return cd.getReturnValue
        Catch ex As Exception
            ' Exceptions become text starting with "Error: ", so callers must check the returned
            ' string rather than catch.
            Return "Error: " & ex.Message & vbCrLf & vbCrLf & "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try
    End Function

    '************************************************************************************
    ' guarda archivo log
    'Parametros:
    '   sData: cadena a guardar
    '************************************************************************************
    Public Sub logFile(ByVal sData As String)
        Dim listatxt As String
        Dim txtfile
        sData = sData & vbCrLf

        ' One log file per day, named by date; each write deletes the file from exactly ten days
        ' earlier, so files from days skipped in that check are kept.
        listatxt = String.Format("{0}\Temp\logpedidoaventa{1:yyyyMMdd}.txt", AppPath, Now.AddDays(-10))
        If File.Exists(listatxt) Then
            File.Delete(listatxt)
        End If
        txtfile = String.Format("{0}\Temp\logpedidoaventa{1:yyyyMMdd}.txt", AppPath, Now)
        ' If the Temp folder under AppPath is missing or the write fails, the error is ignored and
        ' the line still reaches the console.
        Try
            File.AppendAllText(CStr(txtfile), Now.ToString() & " --- " & sData)
        Catch
        End Try

        Console.Write(Now.ToString() & " --- " & sData)
    End Sub

#End Region

End Class
