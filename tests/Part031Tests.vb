Imports System.Reflection
Imports Microsoft.WindowsAzure.Storage
Imports Microsoft.WindowsAzure.Storage.Table

''' <summary>031_part: CoDi payment requests: each is recorded in the Azure table coditable and posted to the
''' payment service (settings CoDiStorageConnectionString, CoDiUrl: azurite and the CloudServices stand-in),
''' whose answer is drawn as a QR code.</summary>
Public Class Part031Tests
    ''' <summary>
    ''' Loaded once for the class and reused by Nuevo for every type the tests create.
    ''' </summary>
    Private Shared ReadOnly Parte As Assembly = Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "031_part.dll"))

    ' Once the program's settings are handed to My.Settings (Common, the engine), Mono's ConfigurationManager
    ' answers appSettings from the runner's own .config inside xunit's AppDomain: the part's two settings are
    ' laid there again, from the tests' .config (the host's), before each call.
    Private Shared Sub Ajustes()
        Dim config = XDocument.Load(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile)
        Dim ajustes = Configuration.ConfigurationManager.AppSettings
        ' IsReadOnly is a non-public property of NameObjectCollectionBase; turning it off lets Set
        ' replace values in AppSettings, which otherwise refuses changes.
        GetType(Specialized.NameObjectCollectionBase).GetProperty("IsReadOnly", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(ajustes, False)
        For Each clave In {"CoDiStorageConnectionString", "CoDiUrl"}
            ' First throws when the tests' .config lacks either key, so a missing setting fails
            ' here rather than inside the part.
            ajustes.Set(clave, config...<add>.First(Function(e) e.@key = clave).@value)
        Next
    End Sub

    ''' <summary>
    ''' The two QR libraries are loaded before the type is created, and the settings are laid after
    ''' it exists and before any call on it.
    ''' </summary>
    Private Shared Function Nuevo(clase As String) As Object
        ' The host finds the QR library beside it in AppPath; this process starts elsewhere.
        Assembly.LoadFrom(Path.Combine(AppPath, "ThoughtWorks.QRCode.dll"))
        Assembly.LoadFrom(Path.Combine(AppPath, "QRCoder.dll"))
        Dim o = Activator.CreateInstance(Parte.GetType(clase))
        Ajustes()
        Return o
    End Function

    Private Shared Function Registro(cuenta As String, guid As String) As DynamicTableEntity
        ' Partition key is the account or phone and row key the request's guid; with no such row
        ' Result is Nothing, which the refused-key test relies on.
        Return CType(CloudStorageAccount.Parse("UseDevelopmentStorage=true").CreateCloudTableClient().GetTableReference("coditable").Execute(TableOperation.Retrieve(cuenta, guid)).Result, DynamicTableEntity)
    End Function

    <Fact>
    Public Sub Main_sends_the_sample_QR_request_records_it_and_draws_the_answer()
        ' The jpg files already in Temp are set aside, so Single finds exactly the one image Main
        ' draws and fails if it draws none or several.
        Dim antes = Directory.GetFiles(Path.Combine(AppPath, "Temp"), "*.jpg")
        Dim m = Nuevo("MainClass")
        m.AppPath = AppPath
        m.Main()
        Dim imagen = Directory.GetFiles(Path.Combine(AppPath, "Temp"), "*.jpg").Except(antes).Single
        Try
            ' The image is named by the request's guid, which is the row key of its record.
            Dim guid = Path.GetFileNameWithoutExtension(imagen)
            Assert.NotNull(Registro("000000000000000001", guid))
            Using img = Drawing.Image.FromFile(imagen)
                ' A QR code is square, so equal sides show the answer was drawn as one.
                Assert.Equal(img.Width, img.Height)
            End Using
        Finally
            IO.File.Delete(imagen)
        End Try
    End Sub

    <Fact>
    Public Sub A_QR_request_is_recorded_under_the_phone_with_its_time_and_answers_the_service_text()
        Dim c = Nuevo("MyCODIInterop")
        Dim guid = System.Guid.NewGuid.ToString
        Dim r As String = c.mensajeDeCobroQR(guid, "5500000031", "Pago 31", "2026-12-15", "31.50", "1", "1", "23", "4")
        Assert.Contains("""servicio"":""mensajeDeCobroQR"",""tipoDePago"":20", r)
        ' The request JSON stays readable in sjSon after the call, with the fourth reference
        ' argument under numeroDeReferenciaDos.
        Assert.Contains("""numeroDeReferenciaDos"":""23""", CStr(c.sjSon))
        Assert.Equal("1234", Registro("5500000031", guid).Properties("numeroDeReferencia").StringValue)
        Assert.StartsWith(Now.ToUniversalTime.ToString("yyyy-MM-dd"), Registro("5500000031", guid).Properties("fechaHoraGeneracion").StringValue)
    End Sub

    <Fact>
    Public Sub A_push_request_goes_to_the_type_22_service_and_a_non_numeric_amount_is_an_error()
        Dim c = Nuevo("MyCODIInterop")
        Dim guid = System.Guid.NewGuid.ToString
        ' Unlike the QR request, this one is recorded under the account argument
        ' 000000000000000031, not the phone, and its amount text 12.50 is stored as the number
        ' 12.5.
        Dim ok As String = c.mensajeDeCobro("5500000031", "Pago", "2026-12-15", "12.50", "1", "7", "", "", "40", "000000000000000031", "ANA", guid)
        Assert.Contains("""servicio"":""mensajeDeCobro22"",""tipoDePago"":22", ok)
        Assert.Equal(12.5, Registro("000000000000000031", guid).Properties("monto").DoubleValue)
        Dim mal As String = c.mensajeDeCobro("5500000031", "Pago", "2026-12-15", "diez", "1", "7", "", "", "40", "000000000000000031", "ANA", System.Guid.NewGuid.ToString)
        Assert.StartsWith("Error: ", mal)
        ' Even when the amount is refused, sjSon holds the request with the amount kept as the
        ' text it was given.
        Assert.Contains("""monto"":""diez""", CStr(c.sjSon))
    End Sub

    <Fact>
    Public Sub A_wrong_access_key_is_refused_and_a_service_failure_comes_back_with_the_request()
        Dim m = Nuevo("MyCODI")
        Dim guid = System.Guid.NewGuid.ToString
        ' A wrong key answers with this fixed text and leaves no record.
        Assert.Equal("Error: Error on Access key", m.createQRMessage("5500000032", guid, "1", "{}", "otra"))
        Assert.Null(Registro("5500000032", guid))
        Dim r As String = m.createQRMessage("5500000032", guid, "1", "{""sin"":""tipo""}", "ACCESS_KEY_PLACEHOLDER")
        Assert.StartsWith("Error: ", r)
        ' On a service failure the answer is the error, a line break, then the request body, and
        ' the record was already written.
        Assert.EndsWith(vbCrLf & "{""sin"":""tipo""}", r)
        Assert.NotNull(Registro("5500000032", guid))
    End Sub

    <Fact>
    Public Sub createQR_draws_a_JSON_payload_of_a_few_hundred_characters_at_a_sane_size()
        Dim archivo = Path.Combine(Path.GetTempPath(), "p031.jpg")
        ' A body of well over 260 characters, so the size check below covers a dense code.
        Dim json = "{""servicio"":""mensajeDeCobroQR"",""datos"":""" & New String("x"c, 260) & """}"
        Assert.Equal("Ok.", Nuevo("MyCODIInterop").createQR(archivo, json))
        Try
            Using img = Drawing.Image.FromFile(archivo)
                Assert.InRange(img.Width, 1, 999)
                ' The stored format is checked by its Guid, so a file that is only named .jpg
                ' would fail.
                Assert.Equal(Drawing.Imaging.ImageFormat.Jpeg.Guid, img.RawFormat.Guid)
            End Using
        Finally
            IO.File.Delete(archivo)
        End Try
    End Sub
End Class
