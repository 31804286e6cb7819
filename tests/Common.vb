Imports System.Configuration
Imports System.Windows.Forms

''' <summary>What the tests share: the program's folder (AppPath), its database and a way to reach it.</summary>
Public Module Common
    Public ReadOnly AppPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory.Substring(0, AppDomain.CurrentDomain.BaseDirectory.LastIndexOf(Path.DirectorySeparatorChar & "tests" & Path.DirectorySeparatorChar)), "out")
    Public ReadOnly ConnectionString As String = ConfigurationManager.AppSettings("ConnectionString")

    ''' <summary>The program's settings (SQLCloudV24.My.MySettings) as the tests' .config gives them. Inside xunit's
    ''' AppDomain Mono's settings provider does not read that file, so they are handed on to My.Settings too.</summary>
    Public ReadOnly Ajustes As Dictionary(Of String, String) = LeeAjustes()

    Private Function LeeAjustes() As Dictionary(Of String, String)
        Dim d = XDocument.Load(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile).Descendants("SQLCloudV24.My.MySettings").Elements("setting").ToDictionary(Function(e) e.@name, Function(e) e.<value>.Value)
        Dim s = CType(GetType(SQLCloud).Assembly.GetType("SQLCloudV24.My.MySettings").GetProperty("Default").GetValue(Nothing), ApplicationSettingsBase)
        For Each a In d
            s(a.Key) = a.Value
        Next
        Return d
    End Function


    ''' <summary>Runs SQL with its values as parameters (@p0, @p1, ...) and returns what it reads.</summary>
    Public Function Db(sql As String, ParamArray values As Object()) As DataTable
        Dim t As New DataTable
        Using cn As New SqlConnection(ConnectionString), da As New SqlDataAdapter(sql, cn)
            For i = 0 To values.Length - 1
                da.SelectCommand.Parameters.AddWithValue("@p" & i, values(i))
            Next
            da.Fill(t)
        End Using
        Return t
    End Function

    ''' <summary>The forms open now. Mono lists a form in Application.OpenForms on each activation and takes it off
    ''' once when it is disposed, so a form that another test ended may still be listed: disposed forms are left out.</summary>
    Public Function FormasAbiertas() As IEnumerable(Of Form)
        Return Application.OpenForms.Cast(Of Form).Where(Function(w) Not w.IsDisposed).Distinct
    End Function

    ''' <summary>Runs a script by name as the host does.</summary>
    Public Function RunScript(name As String, Optional parameters As String = "", Optional estacion As String = "CAJA1") As String
        Return New SQLCloudTools().RunFromDatabase(name, ConnectionString, parameters, "SUP", estacion, AppPath, Nothing, ConnectionString)
    End Function

    ''' <summary>The touch screen (091) as the engine makes it: its class from out/SourceScript with the engine's fields set.</summary>
    Public Function Touch091(uid As String, estacion As String, Optional parametros As String = "") As Object
        Reflection.Assembly.LoadFrom(Path.Combine(AppPath, "SolbeRix.dll"))
        Dim f As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "091_part.dll")).GetType("MainClass"))
        f.ConnectionString = ConnectionString
        f.AppPath = AppPath
        f.Uid = uid
        f.Estacion = estacion
        f.MyParameters = parametros
        Return f
    End Function

    ''' <summary>A link of 091's menu pages (Web1 the left, Web2 the right), as the page's WebBrowser hands it to the form.</summary>
    Public Sub Enlace(f As Object, pagina As String, accion As String)
        f.GetType.GetMethod(pagina & "_Navigating", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {Nothing, New WebBrowserNavigatingEventArgs(New Uri(AppPath & "\interface\" & accion, UriKind.RelativeOrAbsolute), "")})
    End Sub

    ''' <summary>Runs a script as the host does while a timer stands in for the user: once the script's form
    ''' (named formName) is up, fill drives it, from the form's own message loop, so that a message window it
    ''' opens is driven too; any other form (the message window of MENSAJE, a dialog) is closed as a user
    ''' would, and the text of each message window lands in mensajes.</summary>
    Public Function RunDriving(script As String, parameters As String, formName As String, fill As Action(Of Form), Optional mensajes As List(Of String) = Nothing) As String
        Dim hecho As Boolean
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each w In FormasAbiertas().ToList
                                       If w.Name <> formName Then
                                           If w.Name = "MENSAJE" AndAlso mensajes IsNot Nothing Then mensajes.Add(Mensaje(w))
                                           w.Close()
                                       ElseIf Not hecho Then
                                           hecho = True
                                           w.BeginInvoke(New MethodInvoker(Sub() fill(w)))
                                       End If
                                   Next
                               End Sub
            t.Start()
            Return RunScript(script, parameters)
        End Using
    End Function

    ''' <summary>Stands in for the user before the message windows of MENSAJE while it is not disposed: each
    ''' one is read into mensajes ("Titulo: Mensaje") and closed with its Aceptar.</summary>
    Public Function CierraMensajes(Optional mensajes As List(Of String) = Nothing) As IDisposable
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each w In FormasAbiertas().Where(Function(x) x.Name = "MENSAJE").ToList
                                   If mensajes IsNot Nothing Then mensajes.Add(Mensaje(w))
                                   w.Close()
                               Next
                           End Sub
        t.Start()
        Return t
    End Function

    ''' <summary>What a message window of MENSAJE shows: "Titulo: Mensaje".</summary>
    Private Function Mensaje(w As Form) As String
        Return w.Text & ": " & w.Controls("lblMensaje").Text
    End Function

    ''' <summary>Runs act with the desktop's opener, xdg-open, standing in as a script that notes what it is asked
    ''' to open; returns that ("" when nothing was opened within five seconds).</summary>
    Public Function Abierto(act As Action) As String
        Dim escritorio = Path.Combine(Path.GetTempPath, "escritorio"), nota = Path.Combine(Path.GetTempPath, "escritorio", "abierto")
        Directory.CreateDirectory(escritorio)
        File.Delete(nota)
        File.WriteAllText(Path.Combine(escritorio, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" > '" & nota & "'" & vbLf)
        Process.Start("chmod", "+x " & Path.Combine(escritorio, "xdg-open")).WaitForExit()
        Dim ruta = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", escritorio & ":" & ruta)
        Try
            act()
            For i = 1 To 50
                If File.Exists(nota) Then Return File.ReadAllText(nota).Trim
                Threading.Thread.Sleep(100)
            Next
            Return ""
        Finally
            Environment.SetEnvironmentVariable("PATH", ruta)
        End Try
    End Function

    ''' <summary>Whether a grid's cell shows a value as Mono draws the grid: its inside holds more than one colour.</summary>
    Public Function Muestra(g As DataGridView, fila As Integer, columna As Integer) As Boolean
        Dim r = g.GetCellDisplayRectangle(columna, fila, False)
        Using b As New Drawing.Bitmap(g.Width, g.Height)
            g.DrawToBitmap(b, New Drawing.Rectangle(Drawing.Point.Empty, g.Size))
            Return Enumerable.Range(r.X + 2, r.Width - 4).SelectMany(Function(x) Enumerable.Range(r.Y + 2, r.Height - 4).Select(Function(y) b.GetPixel(x, y))).Distinct.Count > 1
        End Using
    End Function
End Module
