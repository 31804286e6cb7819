' Builds payment-request messages, sends them as JSON to a remote collection service, and turns
' replies into QR images. MyCODIInterop takes flat string arguments and fills a request object
' with a fixed tipoDePago. It serializes that object with Newtonsoft, keeps the text in sjSon, and
' hands it to a MyCODI method. Each MyCODI method checks the key, calls insertOrUpdate on a
' coditable record and, only if that succeeds, posts the JSON through POSTUrl. Failures come back
' as strings rather than exceptions, so callers must test the returned text.
Imports ThoughtWorks.QRCode.Codec
Imports System.Drawing
Imports System.Drawing.Imaging


Public Class MyCODIInterop
    ''' <summary>
    ''' Holds the JSON this instance serialized most recently. It is written before the MyCODI call,
    ''' so it is still readable after a failed send; if serialization itself throws, it keeps the
    ''' previous value.
    ''' </summary>
    Public sjSon As String = ""

    ''' <summary>
    ''' Builds a type 22 request from the full set of operation fields and sends it through
    ''' createMessage. The string monto is converted to Decimal where createMessage is called, so a
    ''' value that does not parse as a number throws inside this Try and comes back as an "Error: "
    ''' string.
    ''' </summary>
    Public Function mensajeDeCobro(numeroCelular As String, concepto As String, fechaSolicitud As String, monto As String, tipoDeservicio As String, numeroDeReferenciaUno As String, numeroDeReferenciaDos As String, numeroDeReferenciaTres As String, tipoDecuentaBeneficiariaDos As String, cuentaBeneficiarioDos As String, nombreBeneficiarioDos As String, u_id As String) As String
        Try
            Dim r As mensajeDeCobro
            r = New mensajeDeCobro
            r.tipoDePago = 22
            r.datosDeoperacion = New DatosDeOperacion
            r.datosDeoperacion.numeroCelular = numeroCelular
            r.datosDeoperacion.concepto = concepto
            r.datosDeoperacion.fechaSolicitud = fechaSolicitud
            r.datosDeoperacion.monto = monto
            r.datosDeoperacion.tipoDeservicio = tipoDeservicio
            r.datosDeoperacion.numeroDeReferenciaUno = numeroDeReferenciaUno
            r.datosDeoperacion.numeroDeReferenciaDos = numeroDeReferenciaDos
            r.datosDeoperacion.numeroDeReferenciaTres = numeroDeReferenciaTres
            r.datosDeoperacion.tipoDecuentaBeneficiariaDos = tipoDecuentaBeneficiariaDos
            r.datosDeoperacion.cuentaBeneficiarioDos = cuentaBeneficiarioDos
            r.datosDeoperacion.nombreBeneficiarioDos = nombreBeneficiarioDos
            r.datosDeoperacion.u_id = u_id

            Dim sRes As MyCODI
            Dim oMyCUOT As String
            oMyCUOT = Newtonsoft.Json.JsonConvert.SerializeObject(r)
            sjSon = oMyCUOT

            sRes = New MyCODI
            ' The beneficiary account, not the phone number, keys the coditable record here, with
            ' u_id as its guid and only the first reference.
            Return sRes.createMessage(cuentaBeneficiarioDos, u_id, numeroDeReferenciaUno, monto, oMyCUOT, "ACCESS_KEY_PLACEHOLDER")
        Catch ex As Exception
            Return "Error: " + ex.ToString
        End Try
    End Function
    ''' <summary>
    ''' Sends a type 20 request; here the guid is supplied separately from the operation fields, and
    ''' no amount reaches the coditable record because createQRMessage stores 0.
    ''' </summary>
    Public Function mensajeDeCobroQR(sGuid As String, numeroCelular As String, concepto As String, fechaSolicitud As String, monto As String, tipoDeservicio As String, numeroDeReferenciaUno As String, numeroDeReferenciaDos As String, numeroDeReferenciaTres As String) As String
        Try
            Dim r As mensajeDeCobroQR
            r = New mensajeDeCobroQR
            r.tipoDePago = 20
            r.datosDeoperacion = New DatosDeOperacionQR
            r.datosDeoperacion.numeroCelular = numeroCelular
            r.datosDeoperacion.concepto = concepto
            r.datosDeoperacion.fechaSolicitud = fechaSolicitud
            r.datosDeoperacion.monto = monto
            r.datosDeoperacion.tipoDeservicio = tipoDeservicio
            r.datosDeoperacion.numeroDeReferenciaUno = numeroDeReferenciaUno
            r.datosDeoperacion.numeroDeReferenciaDos = numeroDeReferenciaDos
            r.datosDeoperacion.numeroDeReferenciaTres = numeroDeReferenciaTres


            Dim oMyCUOT As String
            oMyCUOT = Newtonsoft.Json.JsonConvert.SerializeObject(r)
            sjSon = oMyCUOT
            Dim sRes As MyCODI
            sRes = New MyCODI
            ' The three references are joined with no separator, so "12", "34" and "56" become the
            ' single reference "123456"; the phone number keys the record.
            Return sRes.createQRMessage(numeroCelular, sGuid, numeroDeReferenciaUno & numeroDeReferenciaDos & numeroDeReferenciaTres, oMyCUOT, "ACCESS_KEY_PLACEHOLDER")
        Catch ex As Exception
            Return "Error: " + ex.ToString
        End Try
    End Function
    ''' <summary>
    ''' Type 22 variant with one reference and no phone, date or service fields; u_id doubles as the
    ''' guid passed to createQRMessage22.
    ''' </summary>
    Public Function mensajeDeCobroQR22(cuentaBeneficiarioDos As String, monto As String, nombreBeneficiarioDos As String, numeroDeReferencia As String, tipoDecuentaBeneficiariaDos As String, u_id As String, concepto As String) As String
        Try
            Dim r As mensajeDeCobroQR22
            r = New mensajeDeCobroQR22
            r.tipoDePago = 22
            r.datosDeoperacion = New DatosDeOperacionQR22
            r.datosDeoperacion.cuentaBeneficiarioDos = cuentaBeneficiarioDos
            r.datosDeoperacion.monto = monto
            r.datosDeoperacion.nombreBeneficiarioDos = nombreBeneficiarioDos
            r.datosDeoperacion.numeroDeReferencia = numeroDeReferencia
            r.datosDeoperacion.tipoDecuentaBeneficiariaDos = tipoDecuentaBeneficiariaDos
            r.datosDeoperacion.u_id = u_id
            r.datosDeoperacion.concepto = concepto


            Dim oMyCUOT As String
            oMyCUOT = Newtonsoft.Json.JsonConvert.SerializeObject(r)
            Dim sRes As MyCODI
            sRes = New MyCODI
            sjSon = oMyCUOT
            Return sRes.createQRMessage22(cuentaBeneficiarioDos, u_id, numeroDeReferencia, oMyCUOT, "ACCESS_KEY_PLACEHOLDER")
        Catch ex As Exception
            Return "Error: " + ex.ToString
        End Try
    End Function
    ''' <summary>
    ''' MainClass.startProcess calls its own createQR, not this one; this version fixes byte mode
    ''' and UTF-8, so accented text encodes as the same bytes that were sent.
    ''' </summary>
    Public Function createQR(ByVal fileName As String, ByVal sData As String) As String

        Try
            Dim encoder As QRCodeEncoder = New QRCodeEncoder
            encoder.QRCodeEncodeMode = QRCodeEncoder.ENCODE_MODE.BYTE
            ' Byte mode takes any text (lowercase, JSON punctuation); version 0 picks the smallest
            ' symbol that holds it, and each module is drawn 4 pixels wide.
            encoder.QRCodeVersion = 0
            encoder.QRCodeScale = 4
            Dim img As Bitmap = encoder.Encode(sData, System.Text.Encoding.UTF8)
            ' The file is written as JPEG whatever extension fileName carries.
            img.Save(fileName, ImageFormat.Jpeg)
            Return "Ok."
        Catch ex As Exception
            Return "Error: " + ex.ToString
        End Try

    End Function
End Class

''' <summary>
''' Sits between the request builders and the remote service: each method rejects a wrong key,
''' records the call through coditable, then posts the JSON, appending that JSON to the returned
''' text whenever a step fails.
''' </summary>
Public Class MyCODI
    Public Function createMessage(cuentaBeneficiario As String, sGuid As String, numeroDeReferencia As String, monto As Decimal, sJsonData As String, sKey As String) As String
        Dim oCUOT As coditable
        ' The key must equal the literal every MyCODIInterop method passes; a mismatch returns
        ' before any record or network work.
        If sKey <> "ACCESS_KEY_PLACEHOLDER" Then
            Return "Error: Error on Access key"
        End If
        oCUOT = New coditable(cuentaBeneficiario, sGuid, numeroDeReferencia, monto)
        ' insertOrUpdate runs before the POST, so a record can exist for a request whose send
        ' later fails, while a failed insertOrUpdate skips the send entirely.
        Try
            '   Revisar tabla
            oCUOT.insertOrUpdate()
        Catch ex As Exception
            ' This path returns the exception text and JSON without an "Error" prefix, unlike the
            ' key check and POSTUrl failures.
            Return ex.ToString & ControlChars.CrLf &
                sJsonData
        End Try
        Dim sRes As String
        sRes = POSTUrl("https://cobros.example/api/mensajeDeCobro22", sJsonData)

        ' Any reply containing "Error" anywhere, whether POSTUrl's own prefix or a word inside the
        ' service's body, gets the request JSON appended on a new line; the test is
        ' case-sensitive, so "error" alone passes through unchanged.
        If sRes.IndexOf("Error") >= 0 Then
            Return sRes & ControlChars.CrLf &
                sJsonData
        End If
        Return sRes

    End Function
    Public Function createQRMessage(numeroCelular As String, sGuid As String, numeroDeReferencia As String, sJsonData As String, sKey As String) As String
        Dim oCUOT As coditable
        If sKey <> "ACCESS_KEY_PLACEHOLDER" Then
            Return "Error: Error on Access key"
        End If
        ' The amount recorded is always 0 for QR requests, and numeroCelular takes the account's
        ' place in the record.
        oCUOT = New coditable(numeroCelular, sGuid, numeroDeReferencia, 0)
        Try
            '   Revisar tabla
            oCUOT.insertOrUpdate()
        Catch ex As Exception
            Return ex.ToString & ControlChars.CrLf &
                sJsonData
        End Try
        Dim sRes As String
        sRes = POSTUrl("https://cobros.example/api/mensajeDeCobroQR", sJsonData)

        If sRes.IndexOf("Error") >= 0 Then
            Return sRes & ControlChars.CrLf &
                sJsonData
        End If
        Return sRes

    End Function
    Public Function createQRMessage22(cuentaBeneficiario2 As String, sGuid As String, numeroDeReferencia As String, sJsonData As String, sKey As String) As String
        Dim oCUOT As coditable
        If sKey <> "ACCESS_KEY_PLACEHOLDER" Then
            Return "Error: Error on Access key"
        End If
        ' Same flow and endpoint as createQRMessage, with the beneficiary account keying the
        ' record instead of a phone number.
        oCUOT = New coditable(cuentaBeneficiario2, sGuid, numeroDeReferencia, 0)
        Try
            '   Revisar tabla
            oCUOT.insertOrUpdate()
        Catch ex As Exception
            Return ex.ToString & ControlChars.CrLf &
                sJsonData
        End Try
        Dim sRes As String
        sRes = POSTUrl("https://cobros.example/api/mensajeDeCobroQR", sJsonData)

        If sRes.IndexOf("Error") >= 0 Then
            Return sRes & ControlChars.CrLf &
                sJsonData
        End If
        Return sRes

    End Function


    ''' <summary>
    ''' Posts sData as a JSON body and returns the response text. If CoDiUrl is set, everything
    ''' before "/api/" is replaced, so a base "X" turns the built-in address into
    ''' "X/api/mensajeDeCobroQR". A url without "/api/" makes Substring(-1) throw, and that
    ''' exception, like an HTTP error status raised by WebClient, is returned as an "Error: "
    ''' string.
    ''' </summary>
    Public Shared Function POSTUrl(ByVal urlService As String, ByVal sData As String) As String
        Try
            ' This is process-wide. Every later request sends its body without waiting for a
            ' 100-Continue reply.
            ' The setting CoDiUrl of the program's .config points the service (the part before /api/) elsewhere.
            If Not String.IsNullOrEmpty(System.Configuration.ConfigurationManager.AppSettings("CoDiUrl")) Then urlService = System.Configuration.ConfigurationManager.AppSettings("CoDiUrl") & urlService.Substring(urlService.IndexOf("/api/"))
            System.Net.ServicePointManager.Expect100Continue = False
            Dim res As String

            ' A new WebClient is made for each call; UploadString sends a POST by default and its
            ' text response is returned as-is.
            Dim client As New Net.WebClient()
            client.Headers.Add(Net.HttpRequestHeader.ContentType, "application/json")
            res = client.UploadString(urlService, sData)
            client.Dispose()
            Return res


        Catch ex As Exception
            Return "Error: " + ex.ToString
        End Try
    End Function
End Class


''' <summary>
''' Console driver: runs one QR22 request and, if the reply does not start with "Error", draws that
''' reply as a QR image.
''' </summary>
Public Class MainClass
    Public AppPath As String = ""
    Public Sub Main()
        Try
            startProcess()

        Catch ex As Exception
            Console.WriteLine("Error: " + ex.ToString)
        End Try

    End Sub
    Public Sub startProcess()
        Dim oMy As MyCODIInterop
        oMy = New MyCODIInterop
        Dim sRes As String
        ' One guid serves as the request's u_id, and so as the coditable guid, and also as the
        ' image file name, tying the record to its picture.
        Dim sGuid As String = Guid.NewGuid.ToString
        sRes = ""
        ' Arguments follow mensajeDeCobroQR22's order with the account first: amount "1.00",
        ' reference "1001", and "14" as tipoDecuentaBeneficiariaDos.
        sRes = oMy.mensajeDeCobroQR22("000000000000000001", "1.00", "JUAN PEREZ LOPEZ", "1001", "14", sGuid, "Pago dulces")

        Console.WriteLine("-------------->>>>>>>>>>>>>>>" + sRes)
        ' Only texts starting with "Error" stop here; an insertOrUpdate failure starts with
        ' exception text instead and would go on to be encoded like a normal reply.
        If sRes.StartsWith("Error") Then
            Return

        End If
        Dim s2 As String
        ' The image goes to AppPath/Temp, with "/" and that case because the drawing library takes
        ' the path as it is. That folder must exist, or Save fails and an "Error: " string is returned.
        s2 = createQR(AppPath + "/Temp/" + sGuid + ".jpg", sRes)

        Console.WriteLine(s2)

        ' Printed only on the success path, since an "Error" reply has already returned.
        Console.WriteLine(oMy.sjSon)
    End Sub
    ''' <summary>
    ''' Unlike MyCODIInterop.createQR, this sets error correction H, which lets a scanner read the
    ''' code with roughly 30% of it damaged at the cost of a larger symbol. It leaves mode, scale
    ''' and text encoding at the encoder's defaults.
    ''' </summary>
    Public Function createQR(ByVal fileName As String, ByVal sData As String) As String

        Try
            Dim encoder As QRCodeEncoder = New QRCodeEncoder
            encoder.QRCodeVersion = 0
            encoder.QRCodeErrorCorrect = QRCodeEncoder.ERROR_CORRECTION.H
            Dim img As Bitmap = encoder.Encode(sData)
            img.Save(fileName, ImageFormat.Jpeg)
            Return "Ok."
        Catch ex As Exception
            Return "Error: " + ex.ToString
        End Try

    End Function
End Class
