' Reprints sales tickets for a chosen date range and branch. Main builds the form, loads the
' branch list and shows it modally. The button handler then walks the range one day at a time. For
' each day it may run an external script engine once or twice with a JSON message, then loads that
' day's sales and sends each sale number to ImprimeTiket. Progress lines go to the multiline text
' box through ConsoleWrite.
Imports SQLCloudV24
Imports Newtonsoft.Json

Partial Public Class MainClass
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Filled only by designer-created components; Dispose releases it when the form is disposed.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    Public gf As New GlobalFunctions
    ''' <summary>
    ''' Must be assigned before Main runs: Main passes it to SetConnection, and each script message
    ''' carries it inside its JSON.
    ''' </summary>
    Public ConnectionString As String
    Public MyParameters As String = ""
    Public AppPath As String = ""

    ''' <summary>
    ''' These fields are reassigned by ImprimeTiket on every sale before GeneraTicket is called.
    ''' </summary>
    Public sEmpresa As String
    Public sPorPantalla As String
    Public sImpresora As String
    Public sVenta As String
    Public sDesglosarImpuesto As String
    Public sTotalConLetra As String
    Public sDiseniandoMe As String = ""
    Public ReturnValue As String = ""
    Public cEncab As String = ""

    Public sql As New SQLServerTools
    Public scriptsConnectionString As String
    Public r As New ReportesCLOUD

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Sits in Finally so the base form is still disposed if releasing the components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.dtpFechaInicial = New System.Windows.Forms.DateTimePicker()
        Me.dtpFechaFinal = New System.Windows.Forms.DateTimePicker()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.buttonIniciar = New System.Windows.Forms.Button()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(45, 33)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(112, 26)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Fecha Inicial"
        '
        'dtpFechaInicial
        '
        Me.dtpFechaInicial.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFechaInicial.Location = New System.Drawing.Point(198, 32)
        Me.dtpFechaInicial.Name = "dtpFechaInicial"
        Me.dtpFechaInicial.Size = New System.Drawing.Size(200, 33)
        Me.dtpFechaInicial.TabIndex = 0
        '
        'dtpFechaFinal
        '
        Me.dtpFechaFinal.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFechaFinal.Location = New System.Drawing.Point(620, 38)
        Me.dtpFechaFinal.Name = "dtpFechaFinal"
        Me.dtpFechaFinal.Size = New System.Drawing.Size(200, 33)
        Me.dtpFechaFinal.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(467, 39)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(106, 26)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Fecha Final"
        '
        'buttonIniciar
        '
        Me.buttonIniciar.Font = New System.Drawing.Font("Arial Black", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.buttonIniciar.Location = New System.Drawing.Point(864, 22)
        Me.buttonIniciar.Name = "buttonIniciar"
        Me.buttonIniciar.Size = New System.Drawing.Size(410, 122)
        Me.buttonIniciar.TabIndex = 2
        Me.buttonIniciar.Text = "Iniciar Proceso"
        Me.buttonIniciar.UseVisualStyleBackColor = True
        '
        'TextBox1
        '
        Me.TextBox1.BackColor = System.Drawing.Color.Black
        Me.TextBox1.Font = New System.Drawing.Font("Arial Narrow", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox1.ForeColor = System.Drawing.Color.Lime
        Me.TextBox1.Location = New System.Drawing.Point(51, 172)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TextBox1.Size = New System.Drawing.Size(1224, 538)
        Me.TextBox1.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(46, 99)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(82, 26)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Sucursal"
        '
        'ComboBox1
        '
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Items.AddRange(New Object() {"(Todas las sucursales)"})
        Me.ComboBox1.Location = New System.Drawing.Point(198, 99)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(622, 34)
        Me.ComboBox1.TabIndex = 3
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(10.0!, 26.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1320, 736)
        Me.Controls.Add(Me.ComboBox1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.buttonIniciar)
        Me.Controls.Add(Me.dtpFechaFinal)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.dtpFechaInicial)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Arial Narrow", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "Form1"
        Me.Text = "Re impresión de Tikets"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents dtpFechaInicial As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpFechaFinal As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents buttonIniciar As System.Windows.Forms.Button
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox

    ''' <summary>
    ''' Callers set ConnectionString and then call this; ShowDialog blocks until the form closes.
    ''' </summary>
    Sub Main()
        InitializeComponent()
        sql.SetConnection(ConnectionString)
        dtpFechaFinal.Value = DateTime.Now
        ' Both pickers start on the current date, so the default range is a single day.
        dtpFechaInicial.Value = dtpFechaFinal.Value

        Dim dt As DataTable = sql.SQLTable("SELECT * FROM sucursal ORDER BY sucursal")
        For Each r As DataRow In dt.Rows
            ' Items are stored as "code,description"; IniciaImpresionDeTickets splits on the first
            ' comma to get the code back.
            ComboBox1.Items.Add(r("sucursal") & "," & r("descrip"))
        Next
        Me.ShowDialog()
    End Sub
    Private Sub buttonIniciar_Click(sender As Object, e As EventArgs) Handles buttonIniciar.Click
        ConsoleWrite("Proceso Iniciado")
        IniciaImpresionDeTickets()
    End Sub
    Private Sub ConsoleWrite(result As String)

        TextBox1.AppendText(result & vbNewLine)

    End Sub
    Public Sub IniciaImpresionDeTickets()
        Dim dta As Date = dtpFechaInicial.Value


        Dim dt As DataTable

        Dim sql2 As String = ""
        Dim vNombreR As String = reportDesign()
        Dim reportString As String = r.LoadReportByString(vNombreR)

        Dim sCondSuc As String = ""
        ' Only the date parts are compared and the end date is included, so a start three days
        ' before the end gives four passes; a start after the end skips the loop.
        While dta.Date <= dtpFechaFinal.Value.Date
            Dim ff As String = dta.ToString("yyyy-MM-dd")
            Dim sCS As Object = ""
            Dim sCS2 As Object = ""
            ConsoleWrite("Recuparando ventas de fecha: " & ff)
            ' An exact text match on the designer item selects every branch and leaves both script
            ' filters empty.
            If ComboBox1.Text = "(Todas las sucursales)" Then
                sql2 = "SELECT * FROM ventas WHERE f_emision = '" & dta.ToString("yyyyMMdd") & "'"
            Else
                Dim cond As String = ""
                ' Takes the text before the first comma and doubles single quotes before it goes
                ' into SQL literals.
                Dim suc As String = ComboBox1.Text.Split(",")(0).Replace("'", "''")
                Dim dtSuc As DataTable = sql.SQLTable("SELECT * FROM ClaveSucursales WHERE SucursalNueva = '" & suc & "'")
                ' When the code maps to another branch code, both codes are queried with OR and a
                ' second script filter is built.
                If dtSuc.Rows.Count > 0 Then
                    sCS = "AND areadenegocio = '" + suc + "'"
                    sCS2 = "AND areadenegocio = '" & dtSuc.Rows(0)("sucursal") & "'"
                    suc = "(sucursal = '" & suc & "' OR sucursal = '" & dtSuc.Rows(0)("sucursal") & "')"
                Else
                    sCS = " AND areadenegocio = '" & suc & "'"
                    suc = "sucursal = '" & suc & "'"
                End If
                sql2 = "SELECT * FROM ventas WHERE f_emision = '" & dta.ToString("yyyyMMdd") & "' AND " & suc
            End If
            ConsoleWrite(sCS)

            ConsoleWrite(sCS2)
            ''EJECUTITO SQL PARA EL ELEMENTO

            Const engineSQL As String = "C:\AngelSQLNet\AngelSQL\DB.exe"

            ' Both filters are declared as Object and start as empty strings, so each script run
            ' happens only when its filter was set.
            If Not String.IsNullOrEmpty(sCS) Then


                Dim v As Object = New With {.fechaInicial = ff, .fechaFinal = ff, .ConnectionString = ConnectionString, .Sucursal = sCS}
                Dim reqJson As String = Newtonsoft.Json.JsonConvert.SerializeObject(v)
                ' Turns each double quote into \" so the JSON survives as one command-line
                ' argument.
                Dim msgEscaped As String = reqJson.Replace("""", "\""")
                Dim msgCmd As String = "SCRIPT FILE C:\AzureToGlobo\AzureToGlobo.csx MESSAGE " & msgEscaped


                ExecuteExternalProgram(engineSQL, msgCmd)


                ConsoleWrite("Sucursal 1 " & sCS)
            End If
            If Not String.IsNullOrEmpty(sCS2) Then

                Dim v As Object = New With {.fechaInicial = ff, .fechaFinal = ff, .ConnectionString = ConnectionString, .Sucursal = sCS2}
                Dim reqJson As String = Newtonsoft.Json.JsonConvert.SerializeObject(v)
                Dim msgEscaped As String = reqJson.Replace("""", "\""")
                Dim msgCmd As String = "SCRIPT FILE C:\AzureToGlobo\AzureToGlobo.csx MESSAGE " & msgEscaped

                ExecuteExternalProgram(engineSQL, msgCmd)

                ConsoleWrite("Sucursal 2 " & sCS2)

            End If
            ' The day's sales are queried only after the script runs for that day.
            dt = sql.SQLTable(sql2)
            ConsoleWrite("Iniciando impresión de pdfs: " & dt.Rows.Count)
            Dim corrCount As Integer = 0
            For Each rw As DataRow In dt.Rows
                corrCount = corrCount + 1
                ConsoleWrite("Registro: " & corrCount)
                ' The sale value is converted to Integer when passed to ImprimeTiket.
                ImprimeTiket(rw("venta"))
            Next
            ' Adds one day; the loop test then compares the new date against the end date.
            dta = dta.AddDays(1)
        End While
        ConsoleWrite("Proceso terminado")

    End Sub
    ''' <summary>
    ''' Every call assigns the same fixed settings, so sVenta is the only field that changes from
    ''' one sale to the next.
    ''' </summary>
    Public Sub ImprimeTiket(nVenta As Integer)
        sEmpresa = "EMPRESA, S.A. DE C.V."
        sPorPantalla = "1"
        sImpresora = "Microsoft Print to PDF"
        sDesglosarImpuesto = "SI"
        sTotalConLetra = ""
        sDiseniandoMe = "SI"
        cEncab = "REI"
        sVenta = nVenta.ToString()
        If sDesglosarImpuesto = "" Then
            sDesglosarImpuesto = "NO"
        End If

        Dim enc As String = ""

        If cEncab = "REI" Then
            enc = "  * * * * * *   COMERCIO    * * * * * * "
        End If
        ' The banner is set because cEncab was just assigned "REI".
        GeneraTicket(enc)


    End Sub

End Class
