' Stand-in for the commercial report engine (Stimulsoft-style .mrt layouts) that SQLCloudV24.ReportesCLOUD
' drives; no registry serves it. It renders nothing graphic: a report is a plain text listing, under the
' layout's name, of the variables and data sets it was given. A layout here is a small XML file
' <Report Name="..."><DataSource Name="..."/><Variable Name="..."/></Report>; when it lists data sources or
' variables only those are shown, in its order. Any other layout text (e.g. an encoded one held in a
' string) is kept as it is, and then everything given is shown.
Imports System.Configuration

Namespace Stimulsoft.Report

    Public Class PlainReport
        Public Property Name As String = ""
        Public Property LayoutText As String = ""
        ' False hides the viewer's save button.
        Public Property AllowSave As Boolean = True

        Private ReadOnly data As New List(Of DataTable)
        Private ReadOnly vars As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Private listedSources As List(Of String)
        Private listedVariables As List(Of String)

        ' Throws when the file cannot be read.
        Public Sub LoadFile(path As String)
            Dim text As String = File.ReadAllText(path)
            Dim n As String = path.Substring(Math.Max(path.LastIndexOf("\"c), path.LastIndexOf("/"c)) + 1)
            If n.Contains(".") Then n = n.Substring(0, n.LastIndexOf("."c))
            LoadText(text, n)
        End Sub

        Public Sub LoadString(text As String)
            LoadText(text, "")
        End Sub

        Private Sub LoadText(text As String, fallbackName As String)
            LayoutText = If(text, "")
            Name = fallbackName
            listedSources = Nothing
            listedVariables = Nothing
            Try
                Dim doc As New Xml.XmlDocument()
                doc.LoadXml(LayoutText)
                Dim root = doc.DocumentElement
                If root.Name <> "Report" Then Return
                If root.GetAttribute("Name") <> "" Then Name = root.GetAttribute("Name")
                For Each e As Xml.XmlElement In root.SelectNodes("DataSource")
                    If listedSources Is Nothing Then listedSources = New List(Of String)
                    listedSources.Add(e.GetAttribute("Name"))
                Next
                For Each e As Xml.XmlElement In root.SelectNodes("Variable")
                    If listedVariables Is Nothing Then listedVariables = New List(Of String)
                    listedVariables.Add(e.GetAttribute("Name"))
                Next
            Catch ex As Xml.XmlException
                ' Not a plain layout: kept as given.
            End Try
        End Sub

        Public Sub ClearData()
            data.Clear()
        End Sub

        Public Sub RegData(name As String, table As DataTable)
            data.RemoveAll(Function(t) String.Equals(t.TableName, name, StringComparison.OrdinalIgnoreCase))
            table.TableName = name
            data.Add(table)
        End Sub

        Public Sub ClearVariables()
            vars.Clear()
        End Sub

        Public Sub SetVariable(name As String, value As Object)
            vars(name) = value
        End Sub

        Private Shared Function Texto(v As Object) As String
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return ""
            Return Convert.ToString(v)
        End Function

        Public Function Render() As String
            Dim sb As New StringBuilder()
            Dim line = Sub(s As String) sb.Append(s).Append(vbCrLf)
            Dim title As String = If(Name = "", "Reporte", Name)
            line(title)
            line(New String("="c, title.Length))
            Dim varNames = If(listedVariables, New List(Of String)(vars.Keys))
            If varNames.Count > 0 Then
                line("")
                line("Variables")
                For Each n In varNames
                    Dim v As Object = Nothing
                    vars.TryGetValue(n, v)
                    line("  " & n & ": " & Texto(v))
                Next
            End If
            Dim srcNames = If(listedSources, data.Select(Function(t) t.TableName).ToList())
            For Each n In srcNames
                Dim t = data.Find(Function(x) String.Equals(x.TableName, n, StringComparison.OrdinalIgnoreCase))
                line("")
                If t Is Nothing Then
                    line(n & " (sin datos)")
                    Continue For
                End If
                line(n & " (" & t.Rows.Count & " filas)")
                line("  " & String.Join(" | ", t.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName)))
                For Each r As DataRow In t.Rows
                    line("  " & String.Join(" | ", r.ItemArray.Select(Function(x) Texto(x))))
                Next
            Next
            Return sb.ToString()
        End Function

        Public Sub Show()
            ' The viewer shows the plain text listing rather than rendered report pages, and its
            ' save button writes that same listing as a PDF.
            Window(If(Name = "", "Reporte", Name), Render())
        End Sub

        Public Sub Design()
            ' No designer opens here, unlike the engine's Design, which lets the layout be edited;
            ' this window is read-only and shows the listing followed by the stored layout text.
            Window("Diseño - " & If(Name = "", "Reporte", Name), Render() & vbCrLf & "Diseño:" & vbCrLf & LayoutText)
        End Sub

        Private Sub Window(title As String, text As String)
            Using f As New Form With {.Name = "ReportViewer", .Text = title, .Width = 800, .Height = 600}
                f.Controls.Add(New TextBox With {.Name = "txtReporte", .Multiline = True, .ReadOnly = True,
                    .ScrollBars = ScrollBars.Both, .WordWrap = False, .Dock = DockStyle.Fill,
                    .Font = New Drawing.Font(Drawing.FontFamily.GenericMonospace, 9), .Text = text})
                If AllowSave Then
                    Dim b As New Button With {.Name = "btnGuardar", .Text = "Guardar PDF", .Dock = DockStyle.Bottom}
                    AddHandler b.Click, Sub()
                                            Using d As New SaveFileDialog With {.Filter = "PDF|*.pdf", .FileName = title & ".pdf"}
                                                If d.ShowDialog(f) = DialogResult.OK Then ExportPdf(d.FileName)
                                            End Using
                                        End Sub
                    f.Controls.Add(b)
                End If
                f.ShowDialog()
            End Using
        End Sub

        ' Appends the report to <folder>\<printer>.txt, the folder being appSettings "PrintFolder", else the
        ' PRINT_FOLDER environment variable, else "print" beside the program. Returns the file's path.
        Public Function Print(printer As String) As String
            ' Nothing reaches a printer here, unlike the engine's Print. The printer name only
            ' picks the text file, with characters not allowed in file names turned into
            ' underscores, and a blank name gives impresora.txt.
            Dim folder As String = ConfigurationManager.AppSettings("PrintFolder")
            If String.IsNullOrEmpty(folder) Then folder = Environment.GetEnvironmentVariable("PRINT_FOLDER")
            If String.IsNullOrEmpty(folder) Then folder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "print")
            Directory.CreateDirectory(folder)
            Dim n As String = If(printer, "").Trim()
            For Each c In Path.GetInvalidFileNameChars().Concat({"\"c, "/"c, ":"c})
                n = n.Replace(c, "_"c)
            Next
            If n = "" Then n = "impresora"
            Dim file As String = Path.Combine(folder, n & ".txt")
            IO.File.AppendAllText(file, Render() & vbFormFeed & vbCrLf, New UTF8Encoding(False))
            Return file
        End Function

        ' Writes the listing as a PDF: Helvetica 10 pt text lines, 60 lines to a Letter page.
        Public Sub ExportPdf(path As String)
            ' Unlike the engine's PDF export of rendered pages, only the text listing is written
            ' here. Lines are cut into pieces of 90 characters, and a character above code 255
            ' becomes a question mark.
            Dim lines As New List(Of String)
            For Each l In Render().Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Split(vbLf(0))
                l = l.Replace(vbTab, "    ").Replace(vbFormFeed, "")
                Do While l.Length > 90
                    lines.Add(l.Substring(0, 90))
                    l = l.Substring(90)
                Loop
                lines.Add(l)
            Next
            Const perPage As Integer = 60
            Dim pages As Integer = Math.Max(1, CInt(Math.Ceiling(lines.Count / perPage)))
            Dim ms As New MemoryStream()
            Dim offsets As New List(Of Long)
            Dim w = Sub(s As String)
                        Dim b = s.Select(Function(ch) CByte(If(AscW(ch) < 256, AscW(ch), AscW("?"c)))).ToArray()
                        ms.Write(b, 0, b.Length)
                    End Sub
            Dim obj = Sub(body As String)
                          offsets.Add(ms.Position)
                          w((offsets.Count) & " 0 obj" & vbLf & body & vbLf & "endobj" & vbLf)
                      End Sub
            w("%PDF-1.4" & vbLf)
            obj("<< /Type /Catalog /Pages 2 0 R >>")
            obj("<< /Type /Pages /Kids [" & String.Join(" ", Enumerable.Range(0, pages).Select(Function(i) (4 + 2 * i) & " 0 R")) &
                "] /Count " & pages & " >>")
            obj("<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>")
            For i = 0 To pages - 1
                obj("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 612 792] /Resources << /Font << /F1 3 0 R >> >> /Contents " &
                    (5 + 2 * i) & " 0 R >>")
                Dim c As New StringBuilder("BT /F1 10 Tf 12 TL 40 752 Td" & vbLf)
                For Each l In lines.Skip(i * perPage).Take(perPage)
                    c.Append("(").Append(l.Replace("\", "\\").Replace("(", "\(").Replace(")", "\)")).Append(") Tj T*").Append(vbLf)
                Next
                c.Append("ET")
                obj("<< /Length " & c.Length & " >>" & vbLf & "stream" & vbLf & c.ToString() & vbLf & "endstream")
            Next
            Dim xref As Long = ms.Position
            w("xref" & vbLf & "0 " & (offsets.Count + 1) & vbLf & "0000000000 65535 f " & vbLf)
            For Each o In offsets
                w(o.ToString("0000000000") & " 00000 n " & vbLf)
            Next
            w("trailer" & vbLf & "<< /Size " & (offsets.Count + 1) & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & xref & vbLf & "%%EOF" & vbLf)
            IO.File.WriteAllBytes(path, ms.ToArray())
        End Sub
    End Class

End Namespace
