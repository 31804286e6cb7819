Imports System
Imports System.CodeDom
Imports System.CodeDom.Compiler
Imports System.Text
Imports Microsoft.CSharp
Imports Microsoft.VisualBasic
Imports System.Reflection
Imports System.IO
Imports System.Security
Imports System.Net
Imports System.Security.Cryptography
Imports System.Xml
Imports System.Globalization

<ComClass(SQLCloudTools.ClassId, SQLCloudTools.InterfaceId, SQLCloudTools.EventsId)>
Public Class SQLCloudTools
#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "cc34b363-9433-42b6-9696-dd4d1bdb99cf"
    Public Const InterfaceId As String = "2b5100e6-674f-470f-b50a-15008df77ca3"
    Public Const EventsId As String = "64af48df-387a-40f9-96b7-dbe9587040f8"
#End Region

    ''' <summary>
    ''' Provider name handed to CodeDomProvider.CreateProvider by every Compile* method. The
    ''' database runners switch it to "CSharp", but nothing in this class switches it back, so the
    ''' value carries over to later compiles on the same instance.
    ''' </summary>
    Public Lenguage As String = "VisualBasic"

    Public Parent As Object


    ' A creatable COM class must have a Public Sub New() 
    ' with no parameters, otherwise, the class will not be 
    ' registered in the COM registry and cannot be created 
    ' via CreateObject.
    Public Sub New()
        MyBase.New()
        ' Each instance adds its own handler to the process-wide AssemblyResolve event. The
        ' handler reads this instance's AppPath and References, so it only finds script
        ' dependencies after a run method has set those fields.
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf Me.CurrentDomain_AssemblyResolve
    End Sub

    ''' <summary>
    ''' Result of the most recent compile by any Compile* method. RunAssembly2 takes
    ''' CompiledAssembly from it, and the database runners delete its temporary files after a run.
    ''' </summary>
    Public cr As System.CodeDom.Compiler.CompilerResults

    ''' <summary>
    ''' The running script's MainClass object, reached only through late binding. The Compile*
    ''' methods that load an assembly set it; the run methods fill its properties, call Main and
    ''' then set it back to Nothing.
    ''' </summary>
    Private oExecInstance As Object = Nothing
    ''' <summary>
    ''' Copied from the script's ReturnValue after Main, or "" when the script has no such member;
    ''' it is kept until the next run overwrites it.
    ''' </summary>
    Private ReturnValue As String = ""

    ' Define la ubicacion en el sistema donde se encuentra el programa
    Private AppPath As String = ""
    ''' <summary>
    ''' Semicolon-separated list of assembly paths from the last run call, already rewritten from
    ''' sqlcloudv20.dll to sqlcloudv24.dll; CurrentDomain_AssemblyResolve searches it first.
    ''' </summary>
    Private References As String = ""
    ''' <summary>
    ''' Runs when the runtime cannot find an assembly a script needs. It returns the first existing
    ''' match, and otherwise Nothing, which lets the runtime raise its usual load failure. The
    ''' search order is the References list, then AppPath\SourceScript, \SQLCloudV20, \SQLCloud and
    ''' \plugins, and last the runtime directory.
    ''' </summary>
    Private Function CurrentDomain_AssemblyResolve(sender As Object, args As ResolveEventArgs) As System.Reflection.Assembly
        Dim myDomain As AppDomain = CType(sender, AppDomain)
        ' The whole list is lowercased only when the old name is present; the matching below
        ' lowercases both sides anyway, so either form matches.
        If References.ToLower.Contains("sqlcloudv20.dll") Then
            References = References.Trim.ToLower.Replace("sqlcloudv20.dll", "sqlcloudv24.dll")
        End If
        Dim oArr() As String = References.Split(";")
        Dim oArgArr() As String = args.Name.Split(",")
        'Buscar en Referencias 
        Dim sFile As String
        For Each sFile In oArr
            ' IndexOf > 0 needs the name to appear after at least one character, as in a path:
            ' "c:\app\foo.dll" against "foo" gives 7 and matches. Because this is a substring
            ' test, "foo" also matches "c:\app\foobar.dll", and the first entry whose file exists
            ' wins.
            If sFile.ToLower.IndexOf(oArgArr(0).Trim.ToLower) > 0 Then
                If File.Exists(sFile) Then
                    Return Assembly.LoadFile(sFile)
                End If
            End If
        Next


        'Buscar en la carpeta donde residen los SourceScript
        Dim runtimeDir As String = Runtime.InteropServices.RuntimeEnvironment.GetRuntimeDirectory()
        ' The folder names are fixed relative to AppPath. While AppPath is still empty, before any
        ' run method, they become root-relative paths such as "\SourceScript\Foo.dll".
        Dim filePath As String = AppPath & "\SourceScript\" & oArgArr(0) & ".dll"
        If File.Exists(filePath) Then
            Return Assembly.LoadFile(filePath)
        End If
        'Buscar en la carpeta donde residen los COM
        filePath = AppPath & "\SQLCloudV20\" & oArgArr(0) & ".dll"
        If File.Exists(filePath) Then
            Return Assembly.LoadFile(filePath)
        End If
        'BuscarsQLCLOUD
        filePath = AppPath & "\SQLCloud\" & oArgArr(0) & ".dll"
        If File.Exists(filePath) Then
            Return Assembly.LoadFile(filePath)
        End If
        'Buscar en la carpeta donde referenciar plugins
        filePath = AppPath & "\plugins\" & oArgArr(0) & ".dll"
        If File.Exists(filePath) Then
            Return Assembly.LoadFile(filePath)
        End If
        'Si esta en Windows(\Windows)
        If File.Exists(Path.GetDirectoryName(runtimeDir) & "\" & oArgArr(0) & ".dll") Then
            Return Assembly.LoadFile(Path.GetDirectoryName(runtimeDir) & "\" & oArgArr(0) & ".dll")
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the value kept from the last completed script run, or "" before any run has
    ''' completed.
    ''' </summary>
    Public Function getReturnValue() As String
        Try
            Return ReturnValue
        Catch ex As Exception
            Return ex.ToString
        End Try
    End Function

    ''' <summary>
    ''' Runs a script whose code is always read from formatosdelta and compiled in memory on each
    ''' call, without a cached DLL. scriptsConnection is used exactly as given, so it must reach the
    ''' database that holds formatosdelta. The method returns the runner's message when it contains
    ''' "error", and otherwise the script's ReturnValue.
    ''' </summary>
    Public Function RunFromDatabase2(scriptName As String, ConnectionString As String, parameters As String, Uid As String, Estacion As String, AppPath As String, Optional scriptsConnection As String = "") As String
        ' Esta función busca la información  del script indicado en la tabla formatosdelta y tambien la ruta en la que se guarda el script 
        ' de ser nesesario y si el archivo está desactualizado se recupera el codigo de esta tabla
        Dim sqlt As New SQLServerTools
        ' The script name is embedded with single quotes doubled, so the name a'b becomes 'a''b'
        ' inside the SQL literal.
        Dim tbScript As DataTable = sqlt.SQLTable("SELECT * FROM formatosdelta WHERE formato = '" & Replace(scriptName, "'", "''") & "'", scriptsConnection)
        If tbScript.Rows.Count() = 0 Then
            Return "Error script no localizado"
        End If
        ' Only a csharp value whose text is "1" switches to C#. Any other value leaves the current
        ' language as it is, which may still be C# from an earlier call.
        If tbScript.Rows(0)("csharp") & "" = "1" Then
            setLenguage("CSharp")
        End If
        ' "{app}" is replaced after ToLower, so the placeholder matches in any case, and AppPath
        ' is inserted with its own casing. For example, "{APP}\lib.dll" becomes "{app}\lib.dll"
        ' and then "<AppPath>\lib.dll".
        Dim cResult As String = RunAssembly2(CStr(tbScript.Rows(0)("codigo")), scriptName, Now(), tbScript.Rows(0)("referencias").ToString.ToLower.Replace("{app}", AppPath) & "", Uid, Estacion, AppPath, ConnectionString, True, parameters, Nothing, "", Nothing, "", "")
        ' Any message containing "error", in any case, is returned as is; "Ok." falls through, so
        ' the script's ReturnValue is returned instead.
        If Not cResult.ToLower.IndexOf("error") < 0 Then
            Return cResult
        End If
        If Not (cr Is Nothing) Then
            cr.TempFiles.Delete()
        End If
        Return getReturnValue()
    End Function

    ''' <summary>
    ''' Compiles or loads a script, creates MainClass, sets its properties and calls Main, then
    ''' returns "Ok." or an error text. In memory mode, CompileScript2 builds and instantiates the
    ''' class. Otherwise AppPath\AssemblyName.dll is reused when its creation time is not older than
    ''' DateReference, and compiled in memory when it is missing or older.
    ''' </summary>
    Public Function RunAssembly2(Codigo As String, AssemblyName As String, DateReference As Date, references As String, Uid As String, Estacion As String, AppPath As String, ConnectionString As String, CompileOnMemory As Boolean, sParameters As String, Optional NetObject As Object = Nothing, Optional fileSource As String = "", Optional sqlcloud As SQLCloudV24.SQLCloud = Nothing, Optional _IsDeveloper As String = "", Optional scriptsConnectionString As String = "") As String
        Dim sError As String = ""
        Me.AppPath = AppPath
        ' Rewrites the old library name so that scripts built against sqlcloudv20.dll compile and
        ' resolve against this library; References keeps the rewritten list for the resolve
        ' handler.
        If references.ToLower.Contains("sqlcloudv20.dll") Then
            references = references.Trim.ToLower.Replace("sqlcloudv20.dll", "sqlcloudv24.dll")
        End If
        Me.References = references
        If CompileOnMemory Then
            sError = CompileScript2(Codigo, AssemblyName, references, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, fileSource)
            If sError <> "Ok." Then
                Return sError
            End If
        Else
            ' Only the DLL path needs a name; in memory mode an empty AssemblyName is accepted.
            If String.IsNullOrEmpty(AssemblyName) Then
                Return "Error: No se ha declarado el nombre del ensamblado"
            End If
            ' From here on, AssemblyName holds the full path; for example, "c:\app" and "Ventas"
            ' give "c:\app\Ventas.dll".
            AssemblyName = AppPath & "\" & AssemblyName & ".dll"
            If File.Exists(AssemblyName) Then
                Dim dtNow As DateTime = File.GetCreationTime(AssemblyName)
                ' A DLL created at or after DateReference counts as current and is loaded
                ' directly. sError stays "", so the block below is skipped. LoadFile keeps the
                ' file open for the life of the process.
                If dtNow >= DateReference Then
                    Dim oAssembly1 As Assembly = Assembly.LoadFile(AssemblyName)
                    Me.oExecInstance = oAssembly1.CreateInstance("MainClass")
                Else
                    sError = CompileScript(Codigo, AssemblyName, references, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, fileSource)
                End If
            Else
                sError = CompileScript(Codigo, AssemblyName, references, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, fileSource)
            End If
            ' Only the compile branches set sError. On "Ok.", a fresh MainClass instance is
            ' created from cr, replacing the one CompileScript already made.
            If String.IsNullOrEmpty(sError) = False Then
                If sError <> "Ok." Then
                    Return sError
                End If
                Dim oAssembly As Assembly = cr.CompiledAssembly
                Try
                    Me.oExecInstance = oAssembly.CreateInstance("MainClass")
                Catch ex2 As Exception
                    Return ex2.ToString()
                End Try
            End If
        End If

        ' Each property is set through late binding in its own Try. A script class that lacks a
        ' member, or an instance that is Nothing, only skips that one assignment. All of the
        ' assignments run before Main is called.
        Try
            Me.oExecInstance.ParentClass = Me
        Catch ex As Exception
        End Try

        Try
            Me.oExecInstance.SQLCloud = sqlcloud
        Catch ex As Exception
        End Try

        Try
            ' The connection string passes through SQLNetConnection, which strips OLE DB-style
            ' keywords before the script sees it.
            Me.oExecInstance.ConnectionString = SQLNetConnection(ConnectionString)
        Catch ex As Exception
        End Try
        Try
            Me.oExecInstance.Uid = Uid
        Catch ex As Exception
        End Try

        Try
            Me.oExecInstance.Estacion = Estacion
        Catch ex As Exception
        End Try

        Try
            Me.oExecInstance.AppPath = AppPath
        Catch ex As Exception
        End Try

        Try
            Me.oExecInstance.Parent = NetObject
        Catch ex As Exception
        End Try
        Try
            Me.oExecInstance.MyParameters = sParameters
        Catch ex As Exception
        End Try
        Try
            Me.oExecInstance._IsDeveloper = _IsDeveloper
        Catch ex As Exception
        End Try


        Try
            Me.oExecInstance.scriptsConnectionString = scriptsConnectionString
        Catch ex As Exception
        End Try

        ' If CreateInstance found no MainClass, oExecInstance is Nothing and calling Main throws;
        ' the Catch reports this as "Error al ejecutar:" followed by the exception text.
        Try
            Me.oExecInstance.Main()
            Try
                ' A script without a ReturnValue member still succeeds, and ReturnValue becomes
                ' "".
                Me.ReturnValue = Me.oExecInstance.ReturnValue
            Catch ex As Exception
                Me.ReturnValue = ""
            End Try
            Me.oExecInstance = Nothing
        Catch ex As Exception
            Return "Error al ejecutar:" & ex.ToString()
        End Try
        Return "Ok."
    End Function

    ''' <summary>
    ''' Runs a script kept in formatosdelta through a cached DLL at
    ''' AppPath\SourceScript\scriptName.dll. The code column is read only when that DLL is older
    ''' than the row's usufecha/usuhora stamp, and RunAssemblyFromDemand then recompiles and loads
    ''' it. The rules for the returned result are the same as in RunFromDatabase2.
    ''' </summary>
    Public Function RunFromDatabase(scriptName As String, ConnectionString As String, parameters As String, Uid As String, Estacion As String, AppPath As String, Optional MyParent As Object = Nothing, Optional scriptsConnection As String = "") As String
        ' Esta función busca la información  del script indicado en la tabla formatosdelta y tambien la ruta en la que se guarda el script 
        ' de ser nesesario y si el archivo está desactualizado se recupera el codigo de esta tabla
        Dim sqlt As New SQLServerTools
        ' Callers that keep their scripts in the same database pass no scripts connection ("").
        If String.IsNullOrEmpty(scriptsConnection) Then scriptsConnection = ConnectionString
        Dim fileName As String = AppPath & "\SourceScript\" & scriptName & ".dll"
        ' The first query leaves out the code column, and its referencias value is the one used
        ' when the DLL is current.
        Dim tbScript As DataTable = sqlt.SQLTable("SELECT usufecha, usuhora, referencias, csharp FROM formatosdelta WHERE formato = '" & Replace(scriptName, "'", "''") & "'", scriptsConnection)
        If tbScript.Rows.Count() = 0 Then
            Return "Error script no localizado"
        End If
        If tbScript.Rows(0)("csharp") & "" = "1" Then
            setLenguage("CSharp")
        End If

        Dim usufecha As Date = CType(tbScript.Rows(0)("usufecha"), Date)
        Dim sUsuhora As String = tbScript.Rows(0)("usuhora")

        ' usuhora is placed inside the format string, so its digits are copied literally and each
        ' ':' becomes the current culture's time separator. For example, usuhora "14:05:09" gives
        ' the row's date followed by " 14:05:09" under a culture whose separator is ':'.
        Dim sDateTime As String = usufecha.ToString("yyyy-MM-dd " & sUsuhora)

        Dim sFormat As String = "yyyy-MM-dd HH:mm:ss"
        Dim ci As CultureInfo = CultureInfo.InvariantCulture
        ' ParseExact needs exactly the yyyy-MM-dd HH:mm:ss form, so an hour stored as "9:05:00",
        ' or without seconds, throws a FormatException that this method does not catch.
        Dim LocalDateTime As Date = DateTime.ParseExact(sDateTime, sFormat, ci)
        Dim finfo As FileInfo = New FileInfo(fileName)
        Dim Codigo As String = ""
        'Determinar si el archivo existe y está actualizado con respecto al de la BD
        'Seleccionar el codigo puede ser una operación costosa
        If File.GetLastWriteTime(finfo.FullName) < LocalDateTime Then
            ' Because tbScript is replaced, referencias below comes from this second query when
            ' recompiling and from the first query otherwise; both read the same row.
            tbScript = sqlt.SQLTable("SELECT codigo, referencias FROM formatosdelta WHERE formato = '" & Replace(scriptName, "'", "''") & "'", scriptsConnection)
            Codigo = CStr(tbScript.Rows(0)("codigo"))
        End If
        ' Codigo is "" only when the DLL is current. CompileFromDemandScript makes the same
        ' last-write comparison against LocalDateTime, so in that case it skips both compiles.
        Dim cResult As String = RunAssemblyFromDemand(Codigo, scriptName, LocalDateTime, tbScript.Rows(0)("referencias").ToString.ToLower.Replace("{app}", AppPath) & "", Uid, Estacion, AppPath, ConnectionString, True, parameters, MyParent, "", Nothing, scriptsConnection)
        If Not cResult.ToLower.IndexOf("error") < 0 Then
            Return cResult
        End If
        If Not (cr Is Nothing) Then cr.TempFiles.Delete()

        Return getReturnValue()
    End Function

    ''' <summary>
    ''' Compiles a script in memory with CompileScript and runs it with more injected objects than
    ''' RunAssembly2 uses: a new SQLCloud, a POS service proxy, two separate SQLiteBuilder instances
    ''' and two GlobalFunctions instances. scriptsConnection serves both to look up the language
    ''' flag and as the value given to the script unchanged.
    ''' </summary>
    Public Function RunAssembly(Codigo As String, AssemblyName As String, DateReference As Date, references As String, Uid As String, Estacion As String, AppPath As String, ConnectionString As String, CompileOnMemory As Boolean, sParameters As String, Optional NetObject As Object = Nothing, Optional fileSource As String = "", Optional scriptsConnection As String = "") As String
        Dim sError As String = ""
        Me.AppPath = AppPath
        If references.ToLower.Contains("sqlcloudv20.dll") Then
            references = references.Trim.ToLower.Replace("sqlcloudv20.dll", "sqlcloudv24.dll")
        End If
        Me.References = references
        ' A script kept in C# (formatosdelta.csharp = 1) is compiled as C#, as RunFromDatabase does.
        If Not String.IsNullOrEmpty(scriptsConnection) Then
            ' The parameterized query passes AssemblyName as formato. When no row exists,
            ' ExecuteScalar returns Nothing, which concatenates to "" and leaves the language as
            ' it is.
            Using cn As New Data.SqlClient.SqlConnection(scriptsConnection), cmd As New Data.SqlClient.SqlCommand("SELECT csharp FROM formatosdelta WHERE formato = @formato", cn)
                cmd.Parameters.AddWithValue("@formato", AssemblyName)
                cn.Open()
                If cmd.ExecuteScalar() & "" = "1" Then setLenguage("CSharp")
            End Using
        End If
        ' On success, CompileScript always compiles in memory and creates oExecInstance from
        ' MainClass, so no separate instance step is needed here.
        sError = CompileScript(Codigo, AssemblyName, references, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, fileSource)
        If sError <> "Ok." Then
            Return sError
        End If
        Try
            Me.oExecInstance.ParentClass = Me
        Catch ex As Exception
        End Try
        Try
            Dim sqlc As New SQLCloud
            sqlc.AppPath = AppPath
            Me.oExecInstance.SQLCloud = sqlc
        Catch ex As Exception
        End Try

        Try
            Me.oExecInstance.POS = New SQLCloudV24.net.azurewebsites.cydaro.pos
        Catch ex As Exception
        End Try

        Try
            Me.oExecInstance.ConnectionString = SQLNetConnection(ConnectionString)
        Catch ex As Exception
        End Try
        Try
            ' SQLBuilder and sq receive two separate SQLiteBuilder objects, so state set through
            ' one is not seen through the other.
            Me.oExecInstance.SQLBuilder = New SQLiteBuilder()
        Catch ex As Exception
        End Try
        Try
            Me.oExecInstance.sq = New SQLiteBuilder()
        Catch ex As Exception
        End Try
        Try
            Me.oExecInstance.gf = New GlobalFunctions()
        Catch ex As Exception
        End Try

        Try
            Me.oExecInstance.Uid = Uid
        Catch ex As Exception
        End Try

        Try
            Me.oExecInstance.Estacion = Estacion
        Catch ex As Exception
        End Try

        Try
            Me.oExecInstance.AppPath = AppPath
        Catch ex As Exception
        End Try

        Try
            Me.oExecInstance.Parent = NetObject
        Catch ex As Exception
        End Try

        Try
            Me.oExecInstance.GlobalFunctions = New GlobalFunctions
        Catch ex As Exception
        End Try
        Try
            Me.oExecInstance.MyParameters = sParameters
        Catch ex As Exception

        End Try
        Try
            Me.oExecInstance.scriptsConnectionString = scriptsConnection
        Catch ex As Exception

        End Try

        Try
            Me.oExecInstance.Main()
            Try
                Me.ReturnValue = Me.oExecInstance.ReturnValue
            Catch ex As Exception
                Me.ReturnValue = ""
            End Try
            Me.oExecInstance = Nothing
            ' After the script object is dropped, a full collection runs, then a wait for
            ' finalizers, then a second collection, which also reclaims objects that became
            ' unreachable once their finalizers ran.
            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()
        Catch ex As Exception
            Return "Error al ejecutar:" & ex.ToString()
        End Try
        Return "Ok."
    End Function

    ''' <summary>
    ''' Accepts any provider name; an unknown one makes CreateProvider throw at the next compile,
    ''' not here.
    ''' </summary>
    Public Sub setLenguage(lenguage As String)
        Me.Lenguage = lenguage
    End Sub

    Public Function getLenguage() As String
        Return Lenguage
    End Function

    ''' <summary>
    ''' Works like RunAssembly, but the code comes from a DLL under AppPath\SourceScript that
    ''' CompileFromDemandScript rebuilds only when it is missing or older than DateReference. A
    ''' SQLCloud object passed in is used as is; with Nothing, a new one carrying AppPath is
    ''' created. The scripts connection string also goes through SQLNetConnection here.
    ''' </summary>
    Public Function RunAssemblyFromDemand(Codigo As String, AssemblyName As String, DateReference As Date, references As String, Uid As String, Estacion As String, AppPath As String, ConnectionString As String, CompileOnMemory As Boolean, sParameters As String, Optional NetObject As Object = Nothing, Optional fileSource As String = "", Optional sqlcloud As SQLCloudV24.SQLCloud = Nothing, Optional scriptsConnection As String = "") As String
        Dim sError As String = ""
        Me.AppPath = AppPath
        If references.ToLower.Contains("sqlcloudv20.dll") Then
            references = references.Trim.ToLower.Replace("sqlcloudv20.dll", "sqlcloudv24.dll")
        End If
        Me.References = references
        sError = CompileFromDemandScript(Codigo, AssemblyName, references, Uid, Estacion, AppPath, ConnectionString, DateReference)
        If sError <> "Ok." Then
            Return sError
        End If
        Try
            Me.oExecInstance.Parent = NetObject
        Catch ex As Exception
            ' Only this assignment reports a failure, and only to the console; the other
            ' assignments fail silently.
            Console.WriteLine("Error: " & ex.Message)
        End Try
        Try
            Me.oExecInstance.ParentClass = Me
        Catch ex As Exception
        End Try
        Try
            Me.oExecInstance.SQLCloud = If(sqlcloud, New SQLCloud With {.AppPath = AppPath})
        Catch ex As Exception
        End Try

        Try
            Me.oExecInstance.POS = New SQLCloudV24.net.azurewebsites.cydaro.pos
        Catch ex As Exception
        End Try

        Try
            Me.oExecInstance.ConnectionString = SQLNetConnection(ConnectionString)
        Catch ex As Exception
        End Try
        Try
            Me.oExecInstance.SQLBuilder = New SQLiteBuilder()
        Catch ex As Exception
        End Try
        Try
            Me.oExecInstance.sq = New SQLiteBuilder()
        Catch ex As Exception
        End Try
        Try
            Me.oExecInstance.gf = New GlobalFunctions()
        Catch ex As Exception
        End Try

        Try
            Me.oExecInstance.Uid = Uid
        Catch ex As Exception
        End Try

        Try
            Me.oExecInstance.Estacion = Estacion
        Catch ex As Exception
        End Try

        Try
            Me.oExecInstance.AppPath = AppPath
        Catch ex As Exception
        End Try

        Try
            Me.oExecInstance.GlobalFunctions = New GlobalFunctions
        Catch ex As Exception
        End Try

        Try
            Me.oExecInstance.MyParameters = sParameters
        Catch ex As Exception

        End Try
        Try
            Me.oExecInstance.scriptsConnectionString = SQLNetConnection(scriptsConnection)
        Catch ex As Exception

        End Try

        Try
            Me.oExecInstance.Main()
            Try
                Me.ReturnValue = Me.oExecInstance.ReturnValue
            Catch ex As Exception
                Me.ReturnValue = ""
            End Try
            Me.oExecInstance = Nothing
        Catch ex As Exception
            Return "Error al ejecutar:" & ex.ToString()
        End Try
        Return "Ok."
    End Function

    ''' <summary>
    ''' Compiles the source text, or the comma-separated files in fileSource when it is not empty,
    ''' and returns either "Ok." or the compiler messages without an "Error: " prefix. The assembly
    ''' is not loaded and no instance is created.
    ''' </summary>
    Public Function CompileScriptToDll(Codigo As String, AssemblyName As String, references As String, Uid As String, Estacion As String, AppPath As String, ConnectionString As String, CompileOnMemory As Boolean, Optional fileSource As String = "") As String
        Dim csc As CompilerParameters = New CompilerParameters()
        Dim Codigos(1) As String
        Dim ce As CompilerError
        Dim logger As Object = Nothing
        Dim parentObject As Object = Nothing
        Dim sErrores As String = ""

        Codigos(0) = Codigo

        Dim comp As System.CodeDom.Compiler.CodeDomProvider = System.CodeDom.Compiler.CodeDomProvider.CreateProvider(Lenguage)
        csc.GenerateExecutable = False
        csc.TreatWarningsAsErrors = False
        If CompileOnMemory Then
            csc.GenerateInMemory = True
        Else
            csc.GenerateInMemory = False
            ' The DLL name comes from AssemblyName in lowercase, so "Ventas" gives "ventas.dll",
            ' placed in the folder of fileSource.
            csc.OutputAssembly = Path.GetDirectoryName(fileSource) & "\" & AssemblyName.ToLower & ".dll"
        End If

        'Aqui se agrega la referencia a las librerias basicas
        csc.ReferencedAssemblies.Add("System.dll")
        csc.ReferencedAssemblies.Add("System.Windows.Forms.dll")
        csc.ReferencedAssemblies.Add("System.Xml.dll")
        csc.ReferencedAssemblies.Add("System.Drawing.dll")
        csc.ReferencedAssemblies.Add("System.Data.dll")
        csc.ReferencedAssemblies.Add("System.Data.dll")
        csc.ReferencedAssemblies.Add("System.Web.dll")
        If references.ToLower.Contains("sqlcloudv20.dll") Then
            references = references.Trim.ToLower.Replace("sqlcloudv20.dll", "sqlcloudv24.dll")
        End If
        If Not String.IsNullOrEmpty(references) Then
            Dim aRefs() As String = references.Split(";")
            Dim i As Integer
            For i = 0 To aRefs.Count - 1
                If aRefs(i).Trim <> "" Then
                    csc.ReferencedAssemblies.Add(aRefs(i))
                End If
            Next
        End If

        ' GenerateInMemory is set back to False here whatever the branch above chose, so the
        ' compiler writes the assembly to disk.
        csc.GenerateInMemory = False
        ' Temporary files go to the TEMP folder and are not kept, while debug information is still
        ' produced.
        csc.TempFiles = New TempFileCollection(System.Environment.GetEnvironmentVariable("TEMP"), False)
        csc.IncludeDebugInformation = True
        csc.TempFiles.KeepFiles = False
        If String.IsNullOrEmpty(fileSource) Then
            cr = comp.CompileAssemblyFromSource(csc, Codigos)
        Else
            ' Soporte para multiples archivos
            Dim aCodes() As String = fileSource.Split(",")
            cr = comp.CompileAssemblyFromFile(csc, aCodes)
        End If
        ' CompilerResults.Errors also holds warnings, so a single warning makes the method return
        ' messages instead of "Ok.". Each entry is formatted as its line, column and text.
        If cr.Errors.Count Then
            ' Display compilation errors.
            For Each ce In cr.Errors
                sErrores = sErrores & String.Format("Línea:{0} Columna:{1} -->{2}{3}", _
                ce.Line, ce.Column, ce.ErrorText, ControlChars.NewLine)
            Next
            cr.TempFiles.Delete()
            Return sErrores
        Else
            Try
                cr.TempFiles.Delete()
            Catch ex As Exception
            End Try

            Return "Ok."
        End If
    End Function

    ''' <summary>
    ''' Works like CompileScriptToDll, with three differences: it writes
    ''' AppPath\SourceScript\&lt;lowercase name&gt;.dll when CompileOnMemory is False, it prefers
    ''' Codigo over fileSource, and it prefixes errors with "Error: ". That prefix is what lets the
    ''' "error" test in RunFromDatabase pass compile failures back to its caller.
    ''' </summary>
    Public Function CompileScriptToDll2(Codigo As String, AssemblyName As String, references As String, Uid As String, Estacion As String, AppPath As String, ConnectionString As String, CompileOnMemory As Boolean, Optional fileSource As String = "") As String
        Dim csc As CompilerParameters = New CompilerParameters()
        Dim Codigos(1) As String
        Dim ce As CompilerError
        Dim logger As Object = Nothing
        Dim parentObject As Object = Nothing
        Dim sErrores As String = ""

        Codigos(0) = Codigo

        Dim comp As System.CodeDom.Compiler.CodeDomProvider = System.CodeDom.Compiler.CodeDomProvider.CreateProvider(Lenguage)
        csc.GenerateExecutable = False
        csc.TreatWarningsAsErrors = False
        If CompileOnMemory Then
            csc.GenerateInMemory = True
        Else
            csc.GenerateInMemory = False
            ' This is the path CompileFromDemandScript later reads; file names on Windows are
            ' case-insensitive, so the lowercased name still matches there.
            csc.OutputAssembly = AppPath & "\SourceScript\" & AssemblyName.ToLower & ".dll"
        End If

        'Aqui se agrega la referencia a las librerias basicas
        csc.ReferencedAssemblies.Add("System.dll")
        csc.ReferencedAssemblies.Add("System.Windows.Forms.dll")
        csc.ReferencedAssemblies.Add("System.Xml.dll")
        csc.ReferencedAssemblies.Add("System.Drawing.dll")
        csc.ReferencedAssemblies.Add("System.Data.dll")
        csc.ReferencedAssemblies.Add("System.Web.dll")
        If references.ToLower.Contains("sqlcloudv20.dll") Then
            references = references.Trim.ToLower.Replace("sqlcloudv20.dll", "sqlcloudv24.dll")
        End If

        If Not String.IsNullOrEmpty(references) Then
            Dim aRefs() As String = references.Split(";")
            Dim i As Integer
            For i = 0 To aRefs.Count - 1
                If aRefs(i).Trim <> "" Then
                    csc.ReferencedAssemblies.Add(aRefs(i))
                End If
            Next
        End If

        csc.GenerateInMemory = False
        csc.TempFiles = New TempFileCollection(System.Environment.GetEnvironmentVariable("TEMP"), False)
        csc.IncludeDebugInformation = True
        csc.TempFiles.KeepFiles = False
        ' An empty Codigo falls back to fileSource, so a caller that passes no code must name the
        ' source files instead.
        If Not String.IsNullOrEmpty(Codigo) Then
            cr = comp.CompileAssemblyFromSource(csc, Codigos)
        Else
            ' Soporte para multiples archivos
            Dim aCodes() As String = fileSource.Split(",")
            cr = comp.CompileAssemblyFromFile(csc, aCodes)
        End If

        If cr.Errors.Count Then
            ' Display compilation errors.
            For Each ce In cr.Errors
                sErrores = sErrores & String.Format("Línea:{0} Columna:{1} -->{2}{3}", _
                ce.Line, ce.Column, ce.ErrorText, ControlChars.NewLine)
            Next
            cr.TempFiles.Delete()
            Return "Error: " & sErrores
        Else
            Try
                cr.TempFiles.Delete()
            Catch ex As Exception

            End Try
            Return "Ok."
        End If
    End Function

    ''' <summary>
    ''' Used by RunAssembly2 in memory mode. It compiles like CompileScriptToDll2 and, on success,
    ''' creates MainClass from the compiled assembly into oExecInstance, which stays Nothing if that
    ''' type is absent.
    ''' </summary>
    Public Function CompileScript2(Codigo As String, AssemblyName As String, references As String, Uid As String, Estacion As String, AppPath As String, ConnectionString As String, CompileOnMemory As Boolean, Optional fileSource As String = "") As String
        Dim csc As CompilerParameters = New CompilerParameters()
        Dim Codigos(1) As String
        Dim ce As CompilerError
        Dim logger As Object = Nothing
        Dim parentObject As Object = Nothing
        Dim sErrores As String = ""

        Codigos(0) = Codigo

        Dim comp As System.CodeDom.Compiler.CodeDomProvider = System.CodeDom.Compiler.CodeDomProvider.CreateProvider(Lenguage)
        csc.GenerateExecutable = False
        csc.TreatWarningsAsErrors = False
        If CompileOnMemory Then
            csc.GenerateInMemory = True
        Else
            csc.GenerateInMemory = False
            csc.OutputAssembly = Path.GetDirectoryName(fileSource) & "\" & AssemblyName.ToLower & ".dll"
        End If

        'Aqui se agrega la referencia a las librerias basicas
        csc.ReferencedAssemblies.Add("System.dll")
        csc.ReferencedAssemblies.Add("System.Windows.Forms.dll")
        csc.ReferencedAssemblies.Add("System.Xml.dll")
        csc.ReferencedAssemblies.Add("System.Drawing.dll")
        csc.ReferencedAssemblies.Add("System.Data.dll")
        csc.ReferencedAssemblies.Add("System.Web.dll")
        If references.ToLower.Contains("sqlcloudv20.dll") Then
            references = references.Trim.ToLower.Replace("sqlcloudv20.dll", "sqlcloudv24.dll")
        End If

        If Not String.IsNullOrEmpty(references) Then
            Dim aRefs() As String = references.Split(";")
            Dim i As Integer
            For i = 0 To aRefs.Count - 1
                If aRefs(i).Trim <> "" Then
                    csc.ReferencedAssemblies.Add(aRefs(i))
                End If
            Next
        End If

        ' Set back to False whatever CompileOnMemory chose, so the assembly is written to disk
        ' before it is instantiated.
        csc.GenerateInMemory = False
        csc.TempFiles = New TempFileCollection(System.Environment.GetEnvironmentVariable("TEMP"), False)
        csc.IncludeDebugInformation = True
        csc.TempFiles.KeepFiles = False
        If Not String.IsNullOrEmpty(Codigo) Then
            cr = comp.CompileAssemblyFromSource(csc, Codigos)
        Else
            ' Soporte para multiples archivos
            Dim aCodes() As String = fileSource.Split(",")
            cr = comp.CompileAssemblyFromFile(csc, aCodes)
        End If

        If cr.Errors.Count Then
            ' Display compilation errors.
            For Each ce In cr.Errors
                sErrores = sErrores & String.Format("Línea:{0} Columna:{1} -->{2}{3}", _
                ce.Line, ce.Column, ce.ErrorText, ControlChars.NewLine)
            Next
            cr.TempFiles.Delete()
            Return "Error: " & sErrores
        Else
            oExecInstance = cr.CompiledAssembly.CreateInstance("MainClass")
            Return "Ok."
        End If
    End Function

    ''' <summary>
    ''' Compiles in memory and, on success, creates MainClass into oExecInstance. keepFiles decides
    ''' both whether the temporary sources stay in TEMP and whether debug information is built.
    ''' Error messages carry no "Error: " prefix.
    ''' </summary>
    Public Function CompileScript(Codigo As String, AssemblyName As String, references As String, Uid As String, Estacion As String, AppPath As String, ConnectionString As String, CompileOnMemory As Boolean, Optional fileSource As String = "", Optional keepFiles As Boolean = False) As String
        Dim csc As CompilerParameters = New CompilerParameters()
        Dim Codigos(1) As String
        Dim ce As CompilerError
        Dim logger As Object = Nothing
        Dim parentObject As Object = Nothing
        Dim sErrores As String = ""

        Codigos(0) = Codigo

        Dim comp As System.CodeDom.Compiler.CodeDomProvider = System.CodeDom.Compiler.CodeDomProvider.CreateProvider(Lenguage)
        csc.GenerateExecutable = False
        csc.TreatWarningsAsErrors = False
        csc.GenerateInMemory = True

        'Aqui se agrega la referencia a las librerias basicas
        csc.ReferencedAssemblies.Add("System.dll")
        csc.ReferencedAssemblies.Add("System.Windows.Forms.dll")
        csc.ReferencedAssemblies.Add("System.Xml.dll")
        csc.ReferencedAssemblies.Add("System.Drawing.dll")
        csc.ReferencedAssemblies.Add("System.Data.dll")
        csc.ReferencedAssemblies.Add("System.Web.dll")
        If references.ToLower.Contains("sqlcloudv20.dll") Then
            references = references.Trim.ToLower.Replace("sqlcloudv20.dll", "sqlcloudv24.dll")
        End If
        If Not String.IsNullOrEmpty(references) Then
            Dim aRefs() As String = references.Split(";")
            Dim i As Integer
            For i = 0 To aRefs.Count - 1
                If aRefs(i).Trim <> "" Then
                    csc.ReferencedAssemblies.Add(aRefs(i))
                End If
            Next
        End If

        csc.GenerateInMemory = True
        ' Mono's C# compiler warns (CS1702) on each reference to Mono's own VB runtime: not a fault of the script.
        If Lenguage = "CSharp" Then csc.CompilerOptions = "-nowarn:1702"
        csc.TempFiles = New TempFileCollection(System.Environment.GetEnvironmentVariable("TEMP"), keepFiles)
        csc.IncludeDebugInformation = keepFiles
        csc.TempFiles.KeepFiles = keepFiles
        If String.IsNullOrEmpty(fileSource) Then
            cr = comp.CompileAssemblyFromSource(csc, Codigos)
        Else
            ' Soporte para multiples archivos
            Dim aCodes() As String = fileSource.Split(",")
            cr = comp.CompileAssemblyFromFile(csc, aCodes)
        End If
        If cr.Errors.Count Then
            ' Display compilation errors.
            For Each ce In cr.Errors
                sErrores = sErrores & String.Format("Línea:{0} Columna:{1} -->{2}{3}", _
                ce.Line, ce.Column, ce.ErrorText, ControlChars.NewLine)
            Next
            cr.TempFiles.Delete()
            Return sErrores
        Else
            ' CreateInstance looks for a type named exactly MainClass with no namespace; a script
            ' that declares it inside a namespace leaves oExecInstance as Nothing.
            oExecInstance = cr.CompiledAssembly.CreateInstance("MainClass")
            Return "Ok."
        End If
    End Function

    ''' <summary>
    ''' Makes sure AppPath\SourceScript\AssemblyName.dll exists and is not older than DateReference,
    ''' compiling it with CompileScriptToDll2 when needed. It then loads the DLL, creates MainClass
    ''' in oExecInstance, and returns "Ok." or an "Error: " text.
    ''' </summary>
    Public Function CompileFromDemandScript(Codigo As String, AssemblyName As String, references As String, Uid As String, Estacion As String, AppPath As String, ConnectionString As String, DateReference As Date) As String
        Dim sError As String = ""
        Dim fileName As String = AppPath & "\SourceScript\" & AssemblyName & ".dll"
        If Not File.Exists(AppPath & "\SourceScript\" & AssemblyName & ".dll") Then
            sError = CompileScriptToDll2(Codigo, AssemblyName, references, Uid, Estacion, AppPath, ConnectionString, False)
            If sError <> "Ok." Then
                Return sError
            End If
        End If

        Try
            Dim finfo As FileInfo = New FileInfo(fileName)
            ' A DLL compiled just above has a current write time, so this second check does not
            ' compile it again unless DateReference is later than now.
            If File.GetLastWriteTime(finfo.FullName) < DateReference Then
                sError = CompileScriptToDll2(Codigo, AssemblyName, references, Uid, Estacion, AppPath, ConnectionString, False)
                If sError <> "Ok." Then
                    Return sError
                End If
            End If
            ' Loading from bytes leaves the file unlocked, so a later recompile can overwrite it.
            ' Each call loads a new copy of the assembly into the process, and that copy stays
            ' loaded.
            Dim asmBytes As Byte() = File.ReadAllBytes(fileName)
            Dim asm As [Assembly] = [Assembly].Load(asmBytes)
            ' GetType returns Nothing when MainClass is absent; CreateInstance then throws, and
            ' the Catch returns that as an error.
            Dim progType As Type = asm.GetType("MainClass")
            oExecInstance = Activator.CreateInstance(progType)
            Return "Ok."

        Catch ex As Exception
            Return "Error: " & ex.ToString()
        End Try

    End Function

    ''' <summary>
    ''' Compiles the on-demand DLL like CompileFromDemandScript but does not load it. DateReference
    ''' arrives as text in yyyy-MM-dd HH:mm:ss form, and ParseExact runs outside the Try, so a
    ''' string in any other form throws to the caller.
    ''' </summary>
    Public Function OnlyCompileFromDemandScript(Codigo As String, AssemblyName As String, references As String, Uid As String, Estacion As String, AppPath As String, ConnectionString As String, DateReference As String) As String
        Dim sError As String = ""
        Dim fileName As String = AppPath & "\SourceScript\" & AssemblyName & ".dll"
        Dim ci As CultureInfo = CultureInfo.InvariantCulture
        Dim sFormat As String = "yyyy-MM-dd HH:mm:ss"

        Dim datecomp As Date = DateTime.ParseExact(DateReference, sFormat, ci)
        If Not File.Exists(AppPath & "\SourceScript\" & AssemblyName & ".dll") Then
            sError = CompileScriptToDll2(Codigo, AssemblyName, references, Uid, Estacion, AppPath, ConnectionString, False)
            If sError <> "Ok." Then
                Return sError
            End If
        End If
        Try
            Dim finfo As FileInfo = New FileInfo(fileName)
            If finfo.CreationTime < DateReference Then
                sError = CompileScriptToDll2(Codigo, AssemblyName, references, Uid, Estacion, AppPath, ConnectionString, False)
                If sError <> "Ok." Then
                    Return sError
                End If
            End If
            Return "Ok."

        Catch ex As Exception
            Return "Error: " & ex.ToString()
        End Try

    End Function

    ''' <summary>
    ''' Sets the browser emulation version only when none is set yet, so an existing setting is left
    ''' unchanged.
    ''' </summary>
    Public Sub activaEmulacionIE()
        Dim gf As New GlobalFunctions
        If gf.IsBrowserEmulationSet = False Then
            gf.SetBrowserEmulationVersion(GlobalFunctions.BrowserEmulationVersion.Version10)
        End If
    End Sub

    ''' <summary>
    ''' Removes a "key=value;" segment from a connection-style string. It finds the key
    ''' case-insensitively, copies characters up to and including the next ';' (or to the end), then
    ''' removes every exact occurrence of that copied text. For example, "Provider=X;Data Source=s;"
    ''' with "provider" loses "Provider=X;" and keeps "Data Source=s;". A missing key leaves sData
    ''' unchanged, while an empty key matches at 0 and removes the first segment.
    ''' </summary>
    Public Function RemoveSeccion(sData As String, sSeccion As String) As String
        Dim nStart As Integer = sData.ToLower.IndexOf(sSeccion.Trim.ToLower)
        Dim sSeccionData As String = ""
        If Not nStart < 0 Then
            Dim unChar As String
            For i As Integer = nStart To sData.Length - 1
                unChar = sData.Substring(i, 1)
                sSeccionData = sSeccionData & unChar
                If unChar = ";" Then
                    Exit For
                End If
            Next
        End If
        If sSeccionData.Trim.Length > 0 Then
            sData = sData.Replace(sSeccionData, "")
        End If
        Return sData
    End Function

    ''' <summary>
    ''' Returns False unless trick equals the fixed value written in the code.
    ''' </summary>
    Public Function checkta(trick As String, uData As String) As Boolean
        If trick <> "YOUR_TRICK_VALUE" Then
            Return False
        End If
        Dim Key As String = "YOUR_RSA_KEY_XML"
        Dim rsa As New RSACryptoServiceProvider()
        rsa.FromXmlString(Key)
        Dim Signature As Byte() = rsa.SignData(System.Text.Encoding.UTF8.GetBytes(uData), "SHA1")
        Return CBool(ToBase64(Signature))
    End Function

    ''' <summary>
    ''' Throws for null rather than returning an empty string.
    ''' </summary>
    Public Function ToBase64(data As Byte()) As String
        If data Is Nothing Then
            Throw New ArgumentNullException("data")
        End If
        Return Convert.ToBase64String(data)
    End Function

    ''' <summary>
    ''' Prepares a connection string for SqlClient by removing OLE DB-style keywords, each with its
    ''' value up to the next ';'. Matching is by leading text, so "use encryption" removes a "Use
    ''' Encryption for Data=...;" segment, "trust server" removes "Trust Server Certificate=...;",
    ''' and "Use Procedure" removes "Use Procedure for Prepare=...;".
    ''' </summary>
    Public Function SQLNetConnection(sConnection As String) As String
        sConnection = RemoveSeccion(sConnection, "use encryption")
        sConnection = RemoveSeccion(sConnection, "tag with")
        sConnection = RemoveSeccion(sConnection, "mars connection")
        sConnection = RemoveSeccion(sConnection, "datatypecompatibility")
        sConnection = RemoveSeccion(sConnection, "trust server")
        sConnection = RemoveSeccion(sConnection, "Use Procedure")
        sConnection = RemoveSeccion(sConnection, "provider")
        sConnection = RemoveSeccion(sConnection, "auto translate")
        sConnection = RemoveSeccion(sConnection, "Extended Properties")

        Return sConnection
    End Function

    ''' <summary>
    ''' Returns the principal of the user the current thread runs as, looked up through
    ''' System.DirectoryServices.AccountManagement.
    ''' </summary>
    Public Function currentUserActiveDirectory() As System.DirectoryServices.AccountManagement.UserPrincipal
        Return System.DirectoryServices.AccountManagement.UserPrincipal.Current
    End Function
    ' Checks for a valid internet connection
    Public Function CheckForInternetConnection() As Boolean
        Try
            Using client = New System.Net.WebClient()
                ' The setting InternetCheckUrl of the program's .config points the check elsewhere.
                Using stream = client.OpenRead(If(System.Configuration.ConfigurationManager.AppSettings("InternetCheckUrl"), "http://www.google.com"))
                    Return True
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Checks the account first, then the password, and returns "Ok." followed by the user's
    ''' permission string, so the first three characters must be dropped before the rest is passed
    ''' to permiso. The account comparison ignores case and outer spaces; the password comparison
    ''' ignores only outer spaces.
    ''' </summary>
    Public Function IsUserValid(sqlcloud As SQLCloudV24.SQLCloud, Cuenta As String, usuario As String, Password As String) As String
        Dim userName As New SQLCloudV24.usuarioscydaro(sqlcloud, usuario)
        If userName.obtenerUsuario <> "Ok." Then
            Return "El usuario no existe"
        Else
            If userName.RFC.Trim.ToUpper <> Cuenta.Trim.ToUpper Then
                Return "El usario no pertenece a la cuenta seleccionada"
            End If
            If userName.password.Trim <> Password.Trim Then
                Return "No coincide el usuario y el password indicado"
            End If
            Return "Ok." & userName.permisos
        End If
    End Function

    ''' <summary>
    ''' Performs the same user and account checks as IsUserValid, without the password comparison.
    ''' </summary>
    Public Function gruposCydaRo(sqlcloud As SQLCloudV24.SQLCloud, Cuenta As String, Usuario As String) As String
        Dim userName As New SQLCloudV24.usuarioscydaro(sqlcloud, Usuario)
        If userName.obtenerUsuario <> "Ok." Then
            Return "El usuario no existe"
        Else
            If userName.RFC.Trim.ToUpper <> Cuenta.Trim.ToUpper Then
                Return "El usario no pertenece a la cuenta seleccionada"
            End If
            Return "Ok." & userName.permisos
        End If
    End Function

    ''' <summary>
    ''' Reads one flag from a permission string of at least 200 characters. nPermiso is zero-based,
    ''' so 0 reads the first character. A shorter string gives False for every flag, and an index at
    ''' or past the length, or a negative one, throws ArgumentOutOfRangeException.
    ''' </summary>
    Public Shared Function permiso(nPermiso As Integer, permisos As String) As Boolean
        If permisos.Length < 200 Then
            Return False
        End If
        If permisos.Substring(nPermiso, 1) = "1" Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Sends a request with a fresh cookie container, so cookies last only across the redirects of
    ''' this call, and returns the body of a 200 response. Other success codes return "". Failures,
    ''' including 4xx and 5xx responses, which make GetResponse throw, return "Error: " followed by
    ''' the message.
    ''' </summary>
    Public Function WRequest(URL As String, method As String, POSTdata As String) As String
        Dim responseData As String = ""
        Try
            Dim cookieJar As New CookieContainer()
            Dim hwrequest As HttpWebRequest = CType(WebRequest.Create(URL), HttpWebRequest)

            hwrequest.CookieContainer = cookieJar
            hwrequest.Accept = "*/*"
            hwrequest.AllowAutoRedirect = True
            hwrequest.UserAgent = "http_requester/0.1"
            ' Timeout in milliseconds, so 60 seconds for the request to get a response.
            hwrequest.Timeout = 60000
            hwrequest.Method = method
            If hwrequest.Method = "POST" Then
                hwrequest.ContentType = "application/x-www-form-urlencoded"
                ' The body is ASCII-encoded, so characters outside ASCII are sent as '?'; POSTdata
                ' must already be form-encoded.
                Dim encoding As ASCIIEncoding = New ASCIIEncoding()
                'Use UTF8Encoding for XML data
                Dim postByteArray() As Byte = encoding.GetBytes(POSTdata)
                hwrequest.ContentLength = postByteArray.Length
                Using postStream As System.IO.Stream = hwrequest.GetRequestStream()
                    postStream.Write(postByteArray, 0, postByteArray.Length)
                    postStream.Close()
                End Using
            End If

            Using hwresponse As HttpWebResponse = CType(hwrequest.GetResponse(), HttpWebResponse)
                If hwresponse.StatusCode = HttpStatusCode.OK Then
                    Dim responseStream As StreamReader = New StreamReader(hwresponse.GetResponseStream())
                    responseData = responseStream.ReadToEnd()
                End If
                hwresponse.Close()
            End Using
        Catch e As Exception
            responseData = "Error: " & e.Message
        End Try

        Return responseData
    End Function

    ''' <summary>
    ''' Works like WRequest, but adds a Bearer token header, encodes the body as UTF-8, and puts the
    ''' full exception text after "Error: ".
    ''' </summary>
    Public Function WRequestOAuth(URL As String, method As String, POSTdata As String, AccessToken As String) As String
        Dim responseData As String = ""
        Try
            ' A URL with a non-HTTP scheme gives Nothing here; the next assignment then throws,
            ' and the Catch returns the error text.
            Dim hwrequest As HttpWebRequest = TryCast(WebRequest.Create(URL), HttpWebRequest)
            Dim cookieJar As New CookieContainer()

            hwrequest.CookieContainer = cookieJar
            hwrequest.Accept = "*/*"
            hwrequest.AllowAutoRedirect = True
            hwrequest.UserAgent = "http_requester/0.1"
            hwrequest.Timeout = 60000
            hwrequest.Method = method
            hwrequest.Headers.Add("Authorization", "Bearer " & AccessToken) 'Access token for Edit
            If hwrequest.Method = "POST" Then
                hwrequest.ContentType = "application/x-www-form-urlencoded"
                Dim encoding As UTF8Encoding = New UTF8Encoding()
                'Use UTF8Encoding for XML data
                Dim postByteArray() As Byte = encoding.GetBytes(POSTdata)
                hwrequest.ContentLength = postByteArray.Length
                Using postStream As System.IO.Stream = hwrequest.GetRequestStream()
                    postStream.Write(postByteArray, 0, postByteArray.Length)
                    postStream.Close()
                End Using
            End If

            Using hwresponse As HttpWebResponse = TryCast(hwrequest.GetResponse(), HttpWebResponse)
                If hwresponse.StatusCode = HttpStatusCode.OK Then
                    Dim responseStream As StreamReader = New StreamReader(hwresponse.GetResponseStream())
                    responseData = responseStream.ReadToEnd()
                End If
                hwresponse.Close()
            End Using
        Catch e As Exception
            responseData = "Error: " & e.ToString()
        End Try

        Return responseData
    End Function

    ''' <summary>
    ''' Stores one sale in three steps: it checks that Data is well-formed XML, inserts or updates
    ''' the ventas row for rfc and guid, then uploads Data to POS storage. The steps run in that
    ''' order and stop at the first failure, so a failed upload leaves the table row already
    ''' written.
    ''' </summary>
    Public Function insertarPOSString(rfc As String, guid As String, container As String, file As String, Data As String) As String
        Dim xdoc As New XmlDocument
        Try
            xdoc.LoadXml(Data)
        Catch ex As Exception
            Return "Error en la estructura del XML -->" & ex.ToString
        End Try
        Try
            Dim miventa As New iVentas(rfc, guid)
            miventa.insertOrUpdate()
        Catch ex As Exception
            Return "Error insertar en la tabla ventas -->" & ex.ToString
        End Try
        Try
            ' Container and file names are trimmed or lowercased before the upload, so "Ventas01 "
            ' as a container becomes "ventas01".
            Dim posStore As New POSStorage(rfc, container.Trim.ToLower)
            posStore.upload(file.ToLower, Data)
        Catch ex As Exception
            Return "Error al subir al Storage:" & ex.ToString & " ==>Datos:" & Data
        End Try
        Return "Ok."
    End Function

    ''' <summary>
    ''' Reads the XML into a DataSet, inferring the schema when none is embedded, and returns only
    ''' the first table; XML that produces no table makes Tables(0) throw. The input is also written
    ''' to the console.
    ''' </summary>
    Public Function String2DataTable(xmlData As String) As DataTable
        Console.WriteLine(xmlData)
        Dim sr As StringReader = New StringReader(xmlData)
        Dim dss As DataSet = New DataSet()
        dss.ReadXml(sr)
        Return dss.Tables(0)
    End Function

    Public Function obtieneString(container As String, fileName As String) As String
        Try
            ' The storage tool receives the container name twice, once as given and once
            ' lowercased.
            Dim app As New storageTool(container, container.ToLower)
            Return app.downloadString(fileName)
        Catch ex As Exception
            Return "Error:" & ex.ToString
        End Try
    End Function

    ''' <summary>
    ''' Calls the licence web service and returns its answer. Network failures return one fixed
    ''' Spanish message, and any other exception returns another.
    ''' </summary>
    Public Function CallGenerateLicence(Trick As String, Serial As String, Mail As String, ID As String, Name As String, Business As String, CP As String) As String
        Try
            Dim oTools As New SQLCloudV24.wsGenerate.wsGenerateTALVIRIX
            Dim sResult As String = ""
            ' SecurityProtocol is process-wide, so every later HTTP connection in this process
            ' also uses only TLS 1.2.
            System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
            sResult = oTools.CallGenerateLicence(Trick, Serial, Mail, ID, Name, Business, CP)
            Return sResult
        Catch ex2 As WebException
            Return "Error: Ocurrio un error de red, intente mas tarde."
        Catch ex As Exception
            Return "Error: Ocurrio un error al registrar, intente mas tarde."
        End Try

    End Function

    ''' <summary>
    ''' Convert.FromBase64String throws FormatException for text that is not valid Base64; only null
    ''' is checked here.
    ''' </summary>
    Public Function FromBase64(base64 As String) As Byte()
        If base64 Is Nothing Then
            Throw New ArgumentNullException("base64")
        End If
        Return Convert.FromBase64String(base64)
    End Function

End Class

' The engine under the name that scripts of the earlier version create it by through COM
' (CreateObject("SQLCloudV20.SQLCloudToolsV20")); their references to sqlcloudv20.dll are already
' pointed at this library by RunAssembly.
<Runtime.InteropServices.ProgId("SQLCloudV20.SQLCloudToolsV20")>
Public Class SQLCloudToolsV20
    Inherits SQLCloudTools
End Class
