''' <summary>
''' Registers each script part of the build in formatosdelta, as the point-of-sale program keeps
''' its scripts: formato, codigo (the part's files as one unit that the engine compiles),
''' referencias, csharp, tipo ('Programa .NET', as the program lists its .NET scripts) and a date
''' older than the built DLL in out/SourceScript, so the engine runs that DLL, in the scripts'
''' database that the host's .config names. Usage: register REPO_ROOT
''' </summary>
Module Register
    ' The imports that an SDK-style VB project gives every file.
    Private ReadOnly SdkImports As String() = {"Microsoft.VisualBasic", "System", "System.Collections", "System.Collections.Generic", "System.Data", "System.Diagnostics", "System.Linq", "System.Xml.Linq", "System.Threading.Tasks"}

    Function Main(args As String()) As Integer
        Dim root As String = Path.GetFullPath(args(0))
        Dim out As String = Path.Combine(root, "out")
        Dim config = Configuration.ConfigurationManager.OpenExeConfiguration(Path.Combine(out, "host.exe"))
        Using cn As New SqlConnection(config.AppSettings.Settings("scriptsConnectionString").Value)
            cn.Open()
            For Each proj In Directory.GetDirectories(root).Where(Function(d) Directory.Exists(Path.Combine(d, "src"))).SelectMany(Function(d) Directory.GetFiles(Path.Combine(d, "src"), "App.*proj"))
                Dim x = XDocument.Load(proj)
                Dim formato As String = If(x...<AssemblyName>.Select(Function(e) e.Value).FirstOrDefault, Path.GetFileName(Path.GetDirectoryName(Path.GetDirectoryName(proj))))
                Dim dll As String = Path.Combine(out, "SourceScript", formato & ".dll")
                If Not File.Exists(dll) Then Continue For
                Dim csharp As Boolean = proj.EndsWith(".csproj")
                Dim removed = x...<Compile>.Select(Function(e) e.@Remove).Where(Function(r) r IsNot Nothing).Select(Function(r) Path.GetFullPath(Path.Combine(Path.GetDirectoryName(proj), r))).ToList
                Dim files As IEnumerable(Of String) = Directory.GetFiles(Path.GetDirectoryName(proj), If(csharp, "*.cs", "*.vb"), SearchOption.AllDirectories).Where(Function(f) Not Regex.IsMatch(f, "[\\/](obj|bin)[\\/]") AndAlso Not removed.Contains(f))
                ' Files that the project takes from another folder (<Compile Include="..\X\*.vb" />) are its code too.
                files = files.Concat(x...<Compile>.Select(Function(e) e.@Include).Where(Function(i) i IsNot Nothing).Select(Function(i) Path.Combine(Path.GetDirectoryName(proj), i.Replace("\"c, "/"c))).SelectMany(Function(i) Directory.GetFiles(Path.GetDirectoryName(i), Path.GetFileName(i)))).OrderBy(Function(f) f).ToList
                Dim projectImports = If(csharp, New String() {}, SdkImports.Concat(x...<Import>.Select(Function(e) e.@Include)))
                Dim used = Reflection.Assembly.ReflectionOnlyLoadFrom(dll).GetReferencedAssemblies
                Dim refs = used.Where(Function(a) File.Exists(Path.Combine(out, a.Name & ".dll"))).Select(Function(a) "{app}\" & a.Name & ".dll")
                ' The C# compiler adds no framework library but System on its own: a C# script names the ones it uses.
                If csharp Then refs = refs.Concat(used.Where(Function(a) a.Name <> "mscorlib" AndAlso Not File.Exists(Path.Combine(out, a.Name & ".dll"))).Select(Function(a) a.Name & ".dll"))
                Using cmd As New SqlCommand("DELETE FROM formatosdelta WHERE formato = @formato; INSERT INTO formatosdelta (formato, codigo, referencias, csharp, usufecha, usuhora, descrip, tipo) VALUES (@formato, @codigo, @referencias, @csharp, @usufecha, '00:00:00', @formato, 'Programa .NET')", cn)
                    cmd.Parameters.AddWithValue("@formato", formato)
                    cmd.Parameters.AddWithValue("@codigo", OneUnit(files, projectImports, csharp))
                    cmd.Parameters.AddWithValue("@referencias", String.Join(";", refs))
                    cmd.Parameters.AddWithValue("@csharp", If(csharp, "1", "0"))
                    cmd.Parameters.AddWithValue("@usufecha", New Date(2000, 1, 1))
                    cmd.ExecuteNonQuery()
                End Using
                Console.WriteLine("formatosdelta: " & formato)
            Next
        End Using
        Return 0
    End Function

    ''' <summary>The files as one compile unit: their Option and Imports (or using) lines first, once each.</summary>
    Function OneUnit(files As List(Of String), projectImports As IEnumerable(Of String), csharp As Boolean) As String
        Dim head As New List(Of String), body As New Text.StringBuilder
        Dim pattern As String = If(csharp, "^\s*using\s+[\w.=\s]+;\s*$", "^\s*(Option|Imports)\s")
        For Each f In files
            Dim lines = File.ReadAllLines(f)
            Dim n As Integer = 0
            While n < lines.Length AndAlso (lines(n).Trim = "" OrElse lines(n).TrimStart.StartsWith(If(csharp, "//", "'")) OrElse Regex.IsMatch(lines(n), pattern, RegexOptions.IgnoreCase))
                Dim linea As String = Regex.Replace(lines(n), If(csharp, "//.*$", "'.*$"), "").Trim
                If linea <> "" AndAlso Not head.Any(Function(h) String.Equals(h, linea, StringComparison.OrdinalIgnoreCase)) Then head.Add(linea)
                n += 1
            End While
            body.AppendLine(String.Join(vbLf, lines.Skip(n)))
        Next
        If Not csharp Then
            For Each i In projectImports
                If Not head.Any(Function(h) String.Equals(h, "Imports " & i, StringComparison.OrdinalIgnoreCase)) Then head.Add("Imports " & i)
            Next
            head = head.Where(Function(h) h.StartsWith("Option", StringComparison.OrdinalIgnoreCase)).GroupBy(Function(h) h.Split(" "c)(1).ToLower).Select(Function(g) g.First).Concat(head.Where(Function(h) Not h.StartsWith("Option", StringComparison.OrdinalIgnoreCase))).ToList
        End If
        Return String.Join(vbLf, head) & vbLf & body.ToString
    End Function
End Module
