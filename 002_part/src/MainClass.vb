' A Windows Forms dialog that moves data both ways between a local database and archived XML logs.
' On import, the chosen archive is extracted into the temp folder, each product row in its XML is
' inserted into or updated in prods through the late-bound GlobalFunctions and SQLBuilder objects,
' and then each zone row is shown in turn on the status label. On export, up to 100 pending sales
' are each written as an XML file, packed into a new archive that is copied under
' AppPath\Bitacoras, and only then flagged as sent. Both paths need GlobalFunctions, SQLBuilder,
' ConnectionString and AppPath to be set before Main shows the form.
Imports System.IO

Public Class MainClass
    Inherits Form

    ''' <summary>
    ''' GlobalFunctions, ConnectionString and SQLBuilder are never assigned in this class, so the
    ''' caller must set them before any button is used; otherwise the late-bound calls on them fail
    ''' at run time.
    ''' </summary>
    Public GlobalFunctions As Object
    Public ConnectionString As String
    Public SQLBuilder As Object
    ''' <summary>
    ''' Root folder for exported archives; the export copies into its Bitacoras subfolder, so that
    ''' folder must already exist.
    ''' </summary>
    Public AppPath As String = ""
    Friend WithEvents Label1 As Windows.Forms.Label
    Friend WithEvents Label2 As Windows.Forms.Label
    Friend WithEvents OpenFileDialog1 As Windows.Forms.OpenFileDialog
    Friend WithEvents txtBitacora As Windows.Forms.TextBox
    Friend WithEvents btnBuscar As Windows.Forms.Button
    Friend WithEvents btnIniciar As Windows.Forms.Button
    Friend WithEvents btnBajarBitacora As Windows.Forms.Button

    ''' <summary>
    ''' Builds the controls in code rather than through a designer, then blocks in a modal
    ''' ShowDialog until the user closes the form.
    ''' </summary>
    Public Sub Main()
        inicializaComponentes()
        ShowDialog()
    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtBitacora.Text = OpenFileDialog1.FileName
        Else
            txtBitacora.Text = ""
        End If
    End Sub

    Private Sub btnIniciar_Click(sender As Object, e As EventArgs) Handles btnIniciar.Click
        If String.IsNullOrEmpty(txtBitacora.Text) Then
            MessageBox.Show("Debe de indicar el archivo de bitacora a Importar", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        If Not IO.File.Exists(txtBitacora.Text) Then
            MessageBox.Show("No existe el archivo indicado", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        ' The object returned for the archive is enumerated late-bound; each entry must expose
        ' FileName and Extract.
        Dim FileList As Object = GlobalFunctions.ZipManager(txtBitacora.Text)
        Dim File As Object

        For Each File In FileList
            ' An entry that throws while extracting is skipped silently, so the loop still reaches
            ' the remaining entries; a missing result is only caught by the existence checks
            ' below.
            Try
                ' Entries whose name would resolve outside the temp folder are never extracted.
                If EntradaDentroDe(Path.GetTempPath(), CStr(File.FileName)) Then
                    File.Extract(Path.GetTempPath())
                End If
            Catch ex As Exception

            End Try

        Next

        ' Expected file names come from the archive name with "bitacora" swapped per file kind.
        ' For example, bitacora-01.zip gives bitacoraskus-01.xml, bitacoraskusschema-01.xml,
        ' bitacorazonas-01.xml and bitacorazonasschema-01.xml, all in the temp folder. Replace is
        ' case-sensitive and acts on every match, so an archive named Bitacora-01.zip would yield
        ' names that do not match.
        Dim xmlFile As String = Path.GetTempPath() & Path.GetFileName(txtBitacora.Text).Replace("bitacora", "bitacoraskus").Replace(".zip", ".xml")
        Dim xmlFileSchema As String = Path.GetTempPath() & Path.GetFileName(txtBitacora.Text).Replace("bitacora", "bitacoraskusschema").Replace(".zip", ".xml")
        Dim xmlFileZonas As String = Path.GetTempPath() & Path.GetFileName(txtBitacora.Text).Replace("bitacora", "bitacorazonas").Replace(".zip", ".xml")
        Dim xmlFileZonasSchema As String = Path.GetTempPath() & Path.GetFileName(txtBitacora.Text).Replace("bitacora", "bitacorazonasschema").Replace(".zip", ".xml")

        If Not IO.File.Exists(xmlFile) Then
            MessageBox.Show("El archivo de bitacora no fue extraido correctamente", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        If Not IO.File.Exists(xmlFileZonas) Then
            MessageBox.Show("El archivo de bitacora no fue extraido correctamente", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        Dim col As New DataTable()

        ' The schema is loaded first so that ReadXml fills typed columns; the column names used by
        ' ImportaSku come from this data.
        col.ReadXmlSchema(xmlFileSchema)
        col.ReadXml(xmlFile)

        Dim r As DataRow
        For Each r In col.Rows
            ImportaSku(r)
            ' DoEvents lets the status label repaint between rows, because the whole import runs
            ' on the UI thread.
            Application.DoEvents()
        Next

        Dim zonas As New DataTable()

        zonas.ReadXmlSchema(xmlFileZonasSchema)
        zonas.ReadXml(xmlFileZonas)

        Dim p As DataRow
        For Each p In zonas.Rows
            ' The zone rows are only shown on the label here; nothing is written to the database
            ' for them.
            Label2.Text = p("zona")
            Application.DoEvents()
        Next


        MessageBox.Show("Importación de bitacora terminado")
    End Sub

    ''' <summary>
    ''' Builds the absolute path an archive entry would take under the base folder and accepts it
    ''' only if it still begins with that base. With base /tmp/, an entry named x.xml resolves to
    ''' /tmp/x.xml and is accepted, while ../x.xml resolves to /x.xml and is rejected. An empty or
    ''' null name is rejected.
    ''' </summary>
    Private Function EntradaDentroDe(ByVal carpetaBase As String, ByVal nombreEntrada As String) As Boolean
        If String.IsNullOrEmpty(nombreEntrada) Then
            Return False
        End If

        Dim baseCompleta As String = Path.GetFullPath(carpetaBase)
        ' The trailing separator keeps a sibling folder such as /tmpother from passing the prefix
        ' test for /tmp.
        If Not baseCompleta.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            baseCompleta &= Path.DirectorySeparatorChar
        End If

        Dim destino As String = Path.GetFullPath(Path.Combine(baseCompleta, nombreEntrada))
        Return destino.StartsWith(baseCompleta, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Upserts one product row keyed by its sku. It looks the sku up in prods, starts an insert
    ''' with fixed defaults when the sku is absent or an update filtered on it when present, then
    ''' adds the fields both cases share. It always returns "Ok.", and the caller ignores the
    ''' result.
    ''' </summary>
    Function ImportaSku(ByVal r As DataRow) As String
        ' Single quotes in the sku are doubled, so O'X is queried as 'O''X'; the update filter
        ' below does the same.
        Dim Data As Object = GlobalFunctions.SQLTable("SELECT * FROM prods WHERE articulo = '" & r("sku").ToString().Replace("'", "''") & "'", ConnectionString)
        ' Called once per row before any field is added for that row.
        SQLBuilder.Reset()

        If Data.Rows.Count = 0 Then
            SQLBuilder.AddField("articulo", r("sku"))
            SQLBuilder.CreateInsert("prods")
            SQLBuilder.AddField("linea", "SYS")
            SQLBuilder.AddField("costo_u", GlobalFunctions.Val2(r("costoultimo")))
            SQLBuilder.AddField("marca", "SYS")
            SQLBuilder.AddField("paraventa", 1)
            SQLBuilder.AddField("invent", 1)
            SQLBuilder.AddField("ubicacion", "SYS")
            SQLBuilder.AddField("fabricante", "SYS")
        Else
            SQLBuilder.CreateUpdate("prods", "articulo = '" & r("sku").ToString().Replace("'", "''") & "'")
        End If

        SQLBuilder.AddField("descrip", r("descripcion"))
        SQLBuilder.AddField("unidad", r("unidad"))
        SQLBuilder.AddField("impuesto", "SYS")

        ' With imp at zero, each price is divided by 1 and stored unchanged; for example, a
        ' precio1 of 116 stays 116.
        Dim imp As Decimal = 0

        Dim p1 As Decimal = GlobalFunctions.Val2(r("precio1")) / (1 + imp)
        Dim p2 As Decimal = GlobalFunctions.Val2(r("precio2")) / (1 + imp)
        Dim p3 As Decimal = GlobalFunctions.Val2(r("precio3")) / (1 + imp)

        SQLBuilder.AddField("precio1", p1)
        SQLBuilder.AddField("precio2", p2)
        SQLBuilder.AddField("precio3", p3)
        SQLBuilder.AddField("SSTime", r("timestamp"))

        ' All AddField calls must come before CreateQuery, whose SQL text is then run once against
        ' ConnectionString.
        SQLBuilder.CreateQuery()

        Dim Data2 As Object = GlobalFunctions.ExecSQL(SQLBuilder.SQL, ConnectionString)

        Label2.Text = r("descripcion")

        Return "Ok."
    End Function

    Private Sub btnBajarBitacora_Click(sender As Object, e As EventArgs) Handles btnBajarBitacora.Click
        creaBitacoraVentas()
    End Sub

    ''' <summary>
    ''' Exports sales in batches: at most 100 completed REM sales that have a GUID and no
    ''' statusazure yet. The device and location values come from the first cfd_datos row, and the
    ''' method returns without output when that table is empty.
    ''' </summary>
    Sub creaBitacoraVentas()
        Dim ventas As Data.DataTable = GlobalFunctions.SQLTable("SELECT TOP 100 * FROM ventas WHERE statusazure IS NULL AND GUID IS NOT NULL AND tipo_doc = 'REM' AND estado = 'CO'", ConnectionString)
        Dim vendatos As Data.DataTable = GlobalFunctions.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
        Dim vd As Data.DataRow
        Dim xmlFile As String
        Dim rfc As String
        Dim vta As Data.DataRow
        Dim xml As String
        Dim partidas As Data.DataTable
        Dim partida As Data.DataRow

        If vendatos.Rows.Count = 0 Then
            Return
        End If

        ' The archive name is the lowercased, trimmed rfcAzure followed by bitacoraSubida- and a
        ' yyyy-MM-dd-HHmmss timestamp, so each export gets its own name. For example, an rfcAzure
        ' of ABC gives abcbitacoraSubida-<timestamp>.zip.
        Dim zipFile As String = Path.GetTempPath & vendatos.rows(0)("rfcAzure").ToString().ToLower().Trim() & "bitacoraSubida-" & Now.ToString("yyyy-MM-dd-HHmmss") & ".zip"
        Dim bitacoraFile As Object = GlobalFunctions.ZipManager(zipFile)

        For Each vta In ventas.Rows
            xml = ""

            rfc = vendatos.Rows(0)("rfcazure").ToString().Trim()

            ' The XML is assembled by string concatenation, with every attribute value wrapped in
            ' single quotes; xmlCodes is applied only to the line fields that pass through it.
            xml = "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbCrLf
            xml &= "<venta" & vbCrLf
            xml &= " RFC='" & rfc & "'" & vbCrLf
            xml &= " GUID='" & vta("GUID") & "'" & vbCrLf
            xml &= " dispositivo='" & vendatos.Rows(0)("iddispositivo") & "'" & vbCrLf
            xml &= " venta='" & vta("venta") & "'" & vbCrLf
            xml &= " cliente='" & vta("cliente") & "'" & vbCrLf
            xml &= " email='" & vta("cliente") & "'" & vbCrLf
            xml &= " vendedor='" & vta("vend") & "'" & vbCrLf
            xml &= " dominios='MODELO'" & vbCrLf

            Dim fechaEmision As Date = vta("f_Emision")
            Dim vencimiento As Date = vta("f_venc")

            xml &= " fechaEmision='" & fechaEmision.ToString("yyyy-MM-dd") & "'" & vbCrLf
            xml &= " vencimiento='" & vencimiento.ToString("yyyy-MM-dd") & "'" & vbCrLf
            xml &= " horaEmision='" & vta("usuhora") & "'" & vbCrLf

            xml &= " moneda='MXN'" & vbCrLf
            xml &= " tipodecambio='1'" & vbCrLf
            xml &= " serieDocumento='" & vta("serieDocumento") & "'" & vbCrLf
            xml &= " folio='" & vta("no_referen") & "'" & vbCrLf
            xml &= " estacion='" & vta("estacion") & "'" & vbCrLf
            xml &= " usuario='" & vta("sucursal") & "'" & vbCrLf
            ' A null usufecha becomes an empty attribute. The other dates are converted directly,
            ' so the row must supply them.
            xml &= " usufecha='" & If(IsDBNull(vta("usufecha")), "", CDate(vta("usufecha")).ToString("yyyy-MM-dd")) & "'" & vbCrLf
            xml &= " usuhora='" & vta("usuhora") & "'" & vbCrLf
            ' The total is the sum of the sale's importe and impuesto columns.
            xml &= " total='" & vta("importe") + vta("impuesto") & "'" & vbCrLf
            xml &= " formadepago='" & vta("concepto1") & "'" & vbCrLf

            xml &= " latitud='" & vendatos.Rows(0)("latitud") & "'" & vbCrLf
            xml &= " longitud='" & vendatos.Rows(0)("longitud") & "'" & vbCrLf
            xml &= ">" & vbCrLf

            ' The inner join keeps only lines whose articulo exists in prods; lines with no
            ' matching product are left out of the file.
            partidas = GlobalFunctions.SQLTable("SELECT partvta.*, prods.costo as costopromedio, prods.costo_u as costoUltimo, prods.impuesto as cimpuesto, prods.unidad as unidad FROM partvta INNER JOIN prods ON partvta.articulo = prods.articulo WHERE partvta.venta = " & vta("venta"), ConnectionString)

            xml &= "<partidas>" & vbCrLf

            For Each partida In partidas.Rows
                xml &= "<partida " & vbCrLf
                xml &= " id='" & partida("id_salida") & "'" & vbCrLf

                xml &= " sku='" & Me.xmlCodes(partida("articulo").ToString().Trim().ToUpper()) & "'" & vbCrLf
                xml &= " idpartida='" & partida("puid").ToString().Trim().ToUpper() & "'" & vbCrLf
                xml &= " descripcion='" & Me.xmlCodes(partida("observ").ToString().Trim()) & "'" & vbCrLf
                xml &= " precio='" & GlobalFunctions.FormatoDecimal(partida("precio")) & "'" & vbCrLf
                xml &= " cantidad='" & GlobalFunctions.FormatoDecimal(partida("cantidad")) & "'" & vbCrLf

                Dim fecha As Date = partida("usufecha")

                xml &= " fecha='" & fecha.ToString("yyyy-MM-dd") & "'" & vbCrLf

                xml &= " hora='" & partida("usuhora") & "'" & vbCrLf

                ' Concatenating with an empty string turns an empty unit into text that can be
                ' tested, and an empty unit is written as NA.
                If String.IsNullOrEmpty("" & partida("unidad")) Then
                    xml &= " unidad='NA'" & vbCrLf
                Else
                    xml &= " unidad='" & Me.xmlCodes(partida("unidad")) & "'" & vbCrLf
                End If

                xml &= " descuento='" & GlobalFunctions.FormatoDecimal(partida("descuento")) & "'" & vbCrLf

                xml &= " costoPromedio='" & GlobalFunctions.FormatoDecimal(partida("costopromedio")) & "'" & vbCrLf
                xml &= " costoUltimo='" & GlobalFunctions.FormatoDecimal(partida("costoUltimo")) & "'" & vbCrLf

                xml &= " sku2='" & Me.xmlCodes(partida("clave").ToString().Trim().ToUpper()) & "'" & vbCrLf
                xml &= " descripcion2='" & Me.xmlCodes(partida("prdescrip").ToString().Trim().ToUpper()) & "'" & vbCrLf

                xml &= " cantidad2='" & GlobalFunctions.FormatoDecimal(partida("prcantidad")) & "'" & vbCrLf
                xml &= " cuentaPredial=''" & vbCrLf

                xml &= ">" & vbCrLf

                xml &= "<impuestos>"
                xml &= " <impuesto "

                xml &= " nombreImpuesto='" & Me.xmlCodes(partida("cimpuesto")) & "'" & vbCrLf
                xml &= " porcentajeImpuesto='" & Me.xmlCodes(partida("impuesto")) & "'" & vbCrLf
                xml &= " tipoImpuesto='traslado'" & vbCrLf
                xml &= " ambito='federal'" & vbCrLf
                xml &= " >"
                xml &= " </impuesto>"
                xml &= "</impuestos>"

                xml &= "</partida>" & vbCrLf
            Next

            xml &= "</partidas>" & vbCrLf
            xml &= "</venta>" & vbCrLf

            ' Each sale becomes a temp file named after its trimmed GUID.
            xmlFile = Path.GetTempPath & vta("GUID").ToString().Trim() & ".xml"

            IO.File.WriteAllText(xmlFile, xml)

            Dim zipEntry As Object = bitacoraFile.AddFile(xmlFile)
            ' The entry name is set to the bare file name so the archive does not store the temp
            ' folder path.
            zipEntry.FileName = Path.GetFileName(xmlFile)

            Me.Label2.Text = "Generando: " & Path.GetFileName(xmlFile)
            Application.DoEvents()
        Next

        ' The archive is saved and copied before any sale is flagged, so if either step throws,
        ' the sales keep a null statusazure and are picked up again on the next run.
        bitacoraFile.Save(zipFile)

        File.Copy(zipFile, AppPath & "\Bitacoras\" & Path.GetFileName(zipFile))

        ' Every sale loaded in this batch is flagged, including one that had no line items.
        For Each vd In ventas.Rows
            GlobalFunctions.ExecSQL("UPDATE ventas SET statusazure = 'Ok.' WHERE venta = " & vd("venta"), ConnectionString)
        Next

        ' Mono's shell execute opens no folder (it throws); there the desktop's opener shows it.
        If Path.DirectorySeparatorChar = "/"c Then
            Process.Start("xdg-open", AppPath & "/Bitacoras/")
        Else
            Process.Start(AppPath & "\Bitacoras\")
        End If
    End Sub

    ''' <summary>
    ''' Prepares a value for a single-quoted XML attribute. It trims the value, strips Unicode
    ''' control and other C-category characters, and removes apostrophes so they cannot close the
    ''' quote. It then keeps only characters from 32 to 55295 and from 57344 to 65533, so characters
    ''' such as U+FFFE are dropped. An input that ends up empty returns an empty string.
    ''' </summary>
    Function xmlCodes(ByVal Content As String) As String
        Dim test As Char

        Content = Content.Trim()
        Content = System.Text.RegularExpressions.Regex.Replace(Content, "\p{C}+", "")
        Content = Content.Replace("'", "")

        Dim sb As New System.Text.StringBuilder()

        If (Content Is Nothing) OrElse (Content = String.Empty) Then
            Return String.Empty
        Else
            For i = 0 To Content.Length - 1 Step 1
                test = Content(i)

                If (test = ControlChars.Tab) OrElse (test = ControlChars.Lf) OrElse (test = ControlChars.Cr) OrElse (AscW(test) >= 32 AndAlso AscW(test) <= 55295) OrElse
                    (AscW(test) >= 57344 AndAlso AscW(test) <= 65533) OrElse (AscW(test) >= 65536 AndAlso AscW(test) <= 1114111) Then
                    sb.Append(test)

                End If
            Next i

            Return sb.ToString()
        End If
    End Function


    Public Sub inicializaComponentes()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(26, 19)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(94, 22)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Archivo de bitacora: "
        Me.Controls.Add(Me.Label1)

        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label2.AutoSize = True
        ' Label2 doubles as the progress line for both the import and the export.
        Me.Label2.Location = New System.Drawing.Point(210, 210)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(94, 22)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "..."
        Me.Controls.Add(Me.Label2)

        Me.OpenFileDialog1 = New Windows.Forms.OpenFileDialog()
        Me.OpenFileDialog1.Filter = "Archivos de bitacora|*.zip"
        Me.OpenFileDialog1.Title = "Abrir archivo de bitacora"

        Me.txtBitacora = New Windows.Forms.TextBox()
        Me.txtBitacora.Location = New System.Drawing.Point(216, 18)
        Me.txtBitacora.Name = "txtBitacora"
        Me.txtBitacora.Size = New System.Drawing.Size(429, 28)
        Me.txtBitacora.TabIndex = 0
        Me.Controls.Add(Me.txtBitacora)

        Me.btnBuscar = New System.Windows.Forms.Button()
        Me.btnBuscar.Location = New System.Drawing.Point(670, 15)
        Me.btnBuscar.Name = "btnBuscar"
        Me.btnBuscar.Size = New System.Drawing.Size(227, 36)
        Me.btnBuscar.TabIndex = 7
        Me.btnBuscar.Text = "Buscar"
        Me.btnBuscar.UseVisualStyleBackColor = True
        Me.Controls.Add(Me.btnBuscar)

        Me.btnIniciar = New System.Windows.Forms.Button()
        Me.btnIniciar.Location = New System.Drawing.Point(210, 65)
        Me.btnIniciar.Name = "btnIniciar"
        Me.btnIniciar.Size = New System.Drawing.Size(435, 46)
        Me.btnIniciar.TabIndex = 7
        Me.btnIniciar.Text = "Iniciar importación"
        Me.btnIniciar.UseVisualStyleBackColor = True
        Me.Controls.Add(Me.btnIniciar)

        Me.btnBajarBitacora = New System.Windows.Forms.Button()
        Me.btnBajarBitacora.Location = New System.Drawing.Point(210, 120)
        ' This button's Name repeats "btnIniciar", but events are bound through the field, not
        ' through Name.
        Me.btnBajarBitacora.Name = "btnIniciar"
        Me.btnBajarBitacora.Size = New System.Drawing.Size(435, 46)
        Me.btnBajarBitacora.TabIndex = 7
        Me.btnBajarBitacora.Text = "Descargar información"
        Me.btnBajarBitacora.UseVisualStyleBackColor = True
        Me.Controls.Add(Me.btnBajarBitacora)

        With Me
            .AutoScaleDimensions = New SizeF(11.0!, 21.0!)
            .AutoScaleMode = AutoScaleMode.Font
            .BackColor = Color.White
            .ClientSize = New Drawing.Size(920, 250)
            .Font = New Drawing.Font("Arial", 10.8!, Drawing.FontStyle.Bold, Drawing.GraphicsUnit.Point, CType(0, Byte))
            .FormBorderStyle = FormBorderStyle.FixedDialog
            .Margin = New Padding(4)
            .MaximizeBox = False
            .MinimizeBox = False
            ' The form's Name and Text are independent of the class name; Text is what the title
            ' bar shows.
            .Name = "frmLogin"
            .ShowIcon = False
            .StartPosition = FormStartPosition.CenterScreen
            .Text = "Importar Bitacora"
        End With
    End Sub
End Class
