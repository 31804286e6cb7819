Imports System.Reflection
Imports CloudStorageAccount = Microsoft.WindowsAzure.Storage.CloudStorageAccount
Imports Microsoft.WindowsAzure.Storage.Table

''' <summary>054_part: downloads and applies the upgrades published in the cloud after the last one applied. The run
''' signs in first and stops there (no licence); the download is called behind it.</summary>
Public Class Part054Tests
    Implements IDisposable

    ''' <summary>
    ''' Key of the published upgrade; Publica records P054-2098 as the last key applied, so this key
    ''' is the one expected to be downloaded.
    ''' </summary>
    Private Const Clave As String = "P054-2099.upg"

    Public Sub New()
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Undoes what the package steps write, empties azuretables (which holds the last applied
        ' key) and removes the test account.
        Db("DELETE FROM zonas WHERE zona = 'P054'; DELETE FROM formatosdelta WHERE formato = 'P054_SCRIPT'; DELETE FROM formasdelta WHERE forma = 'P054FORMA'; DELETE FROM azuretables; DELETE FROM cfd_datos WHERE usuarioAzure = 'C054USER'")
        ' Also removes the package copy under SourceScript and the file written by the file step.
        File.Delete(Path.Combine(AppPath, "SourceScript", Clave))
        File.Delete(Path.Combine(AppPath, "Temp", "P054.txt"))
    End Sub

    ' Publishes the package under Clave (blob and table row) with P054-2098 as the last key applied.
    Private Sub Publica(paquete As String)
        ' All cloud access in the tests goes to the local storage emulator.
        Dim cuenta = CloudStorageAccount.Parse("UseDevelopmentStorage=true")
        Dim blobs = cuenta.CreateCloudBlobClient().GetContainerReference("upgrades")
        blobs.CreateIfNotExists()
        blobs.GetBlockBlobReference(Clave).UploadFromFile(paquete)
        Dim tabla = cuenta.CreateCloudTableClient().GetTableReference("upgrades")
        tabla.CreateIfNotExists()
        ' The table row (partition P054, row key Clave) lists the upgrade, and InsertOrReplace
        ' keeps a rerun from failing on an existing row.
        tabla.Execute(TableOperation.InsertOrReplace(New DynamicTableEntity("P054", Clave) With {.ETag = "*"}))
        ' Records the previous key as the last upgrade applied.
        Db("INSERT INTO azuretables (upgrades) VALUES ('P054-2098')")
    End Sub

    Private Shared Function Script() As Object
        Dim s As Object = Activator.CreateInstance(Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "054_part.dll")).GetType("MainClass"))
        s.ConnectionString = ConnectionString
        ' Both the data and the scripts connection point to the test database.
        s.scriptsConnectionString = ConnectionString
        s.AppPath = AppPath
        ' Uid ends up as usuario on the script row that is saved (asserted as P054U).
        s.Uid = "P054U"
        s.sql.SetConnection(ConnectionString)
        Return s
    End Function

    <Fact>
    Public Sub Main_stops_at_the_cloud_sign_in_and_applies_nothing()
        ' A device id lets the script sign in; with no licence it stops there.
        Db("INSERT INTO cfd_datos (usuarioAzure, passwordazure, iddispositivo) VALUES ('C054USER', 'pw054', 'disp054')")
        Assert.Equal("", RunScript("054_part"))
        ' azuretables stays empty, so no upgrade was recorded as applied.
        Assert.Equal(0, Db("SELECT * FROM azuretables").Rows.Count)
    End Sub

    <Fact>
    Public Sub Behind_the_check_each_step_of_a_published_upgrade_is_applied_and_its_key_kept()
        ' The package: a SQLite file with its steps in table act, published as blob and row of "upgrades".
        Dim paquete = Path.Combine(Path.GetTempPath(), Clave)
        ' Removes any earlier package so that SQLite starts a new file.
        File.Delete(paquete)
        Dim lite As New SQLiteTools
        lite.SetConnection("Data Source=" & paquete & ";Version=3;")
        ' Four steps of different types: a SQL Server statement, a .NET script for formatosdelta,
        ' a form for formasdelta, and a file whose code is base64 text written to the description
        ' path, where {app} stands for AppPath.
        lite.SQLExec("CREATE TABLE act (id INTEGER, type TEXT, code TEXT, name TEXT, description TEXT, frm TEXT, catalogo TEXT, referen TEXT);
            INSERT INTO act VALUES (1, 'SQLServer', 'INSERT INTO zonas (zona, descrip) VALUES (''P054'', ''Zona 54'')', '', '', '', '', '');
            INSERT INTO act VALUES (2, 'Programa .NET', 'Public Class MainClass : End Class', 'P054_SCRIPT', 'Script 54', '', 'Ventas', '{app}\SQLCloudV24.dll');
            INSERT INTO act VALUES (3, 'forma', '<forma/>', 'P054FORMA', 'Forma 54', 'frm54', '', '');
            INSERT INTO act VALUES (4, 'file', '" & Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("hola 54")) & "', '', '{app}\Temp\P054.txt', '', '', '')")
        Publica(paquete)

        Dim s = Script()
        Dim sq As SQLCloud = s.sq
        sq.cuentaCydaRo = "PART054"
        ' Gets past the licence check by setting the private field.
        GetType(SQLCloud).GetField("AccessGranted", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(sq, True)
        ' Registers the device in the cloud so that a successful download can stamp it.
        Call New dispositivo(sq, "disp054").insertOrUpdate()
        ' tCfd_datos only needs the iddispositivo column for the download.
        s.tCfd_datos = Db("SELECT 'disp054' AS iddispositivo")
        s.descargaUpgrades()

        Assert.Equal("Zona 54", Db("SELECT descrip FROM zonas WHERE zona = 'P054'").Rows(0)(0))
        ' The .NET step is saved with its name, description, type, catalogue and the script's Uid.
        Assert.Equal("Public Class MainClass : End Class|Script 54|Programa .NET|Ventas|P054U", String.Join("|", Db("SELECT codigo, descrip, tipo, catalogo, usuario FROM formatosdelta WHERE formato = 'P054_SCRIPT'").Rows(0).ItemArray))
        Assert.Equal("<forma/>|frm54", String.Join("|", Db("SELECT codigo, frm FROM formasdelta WHERE forma = 'P054FORMA'").Rows(0).ItemArray))
        Assert.Equal("hola 54", File.ReadAllText(Path.Combine(AppPath, "Temp", "P054.txt")))
        ' The applied key replaces P054-2098 as the last one.
        Assert.Equal(Clave, Db("SELECT upgrades FROM azuretables").Rows(0)(0))
        Dim d As New dispositivo(sq, "disp054")
        d.obtenerdispositivo()
        ' The device's fechaActualizacion starts with the applied key followed by -->.
        Assert.StartsWith(Clave & "-->", d.fechaActualizacion)
    End Sub

    ''' <summary>
    ''' Each case is a failing first step: a file aimed at a folder that doesn't exist, or an insert
    ''' into a table that doesn't exist.
    ''' </summary>
    <Theory>
    <InlineData("'file', 'aG9sYQ==', '', '{app}\P054-no-existe\P054.txt'")>
    <InlineData("'SQLServer', 'INSERT INTO p054_no_existe (x) VALUES (1)', '', ''")>
    Public Sub Behind_the_check_an_upgrade_whose_step_fails_keeps_the_last_key_and_leaves_the_device_unstamped(paso As String)
        Dim paquete = Path.Combine(Path.GetTempPath(), Clave)
        File.Delete(paquete)
        Dim lite As New SQLiteTools
        lite.SetConnection("Data Source=" & paquete & ";Version=3;")
        ' paso fills the type, code, name and description of step 1; step 2 is a form that must
        ' not be applied.
        lite.SQLExec("CREATE TABLE act (id INTEGER, type TEXT, code TEXT, name TEXT, description TEXT, frm TEXT, catalogo TEXT, referen TEXT);
            INSERT INTO act VALUES (1, " & paso & ", '', '', '');
            INSERT INTO act VALUES (2, 'forma', '<forma/>', 'P054FORMA', 'Forma 54', 'frm54', '', '')")
        Publica(paquete)

        Dim s = Script()
        Dim sq As SQLCloud = s.sq
        sq.cuentaCydaRo = "PART054"
        GetType(SQLCloud).GetField("AccessGranted", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(sq, True)
        ' The device starts with an empty stamp, so the test can tell whether a failed run left it
        ' untouched.
        Dim d As New dispositivo(sq, "disp054f") With {.fechaActualizacion = ""}
        d.insertOrUpdate()
        s.tCfd_datos = Db("SELECT 'disp054f' AS iddispositivo")
        s.descargaUpgrades()

        ' The last key stays P054-2098, so the upgrade isn't counted as applied.
        Assert.Equal("P054-2098", Db("SELECT upgrades FROM azuretables").Rows(0)(0))
        Assert.Equal(0, Db("SELECT * FROM formasdelta WHERE forma = 'P054FORMA'").Rows.Count) ' the steps after it don't run
        d.obtenerdispositivo()
        ' The device stamp is still empty after the failure.
        Assert.Equal("", d.fechaActualizacion)
    End Sub
End Class
