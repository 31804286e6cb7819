' Sends a file to a phone number through the DeliverMessage web service and reports each outcome
' through a message script. Main reads its inputs from MyParameters via ObtieneParametro, then
' loads account credentials from the first DCConfiguracion row and stops with a message if any of
' them is blank. It then reads the file, calls SendWhatsAppFile and, on success, can delete the
' file. Every user message goes through EjecutaNetScript, which fetches the MENSAJE script from
' the scriptsConnectionString database and runs it with SQLCloudTools.RunAssembly.
Imports System.IO
Imports SQLCloudV24

' The engine creates the global MainClass; the project's root namespace holds the proxy.
Namespace Global
Public Class MainClass
    ''' <summary>
    ''' Database holding the formatosdelta scripts that EjecutaNetScript runs; ConnectionString is
    ''' the one queried for DCConfiguracion and handed to RunAssembly.
    ''' </summary>
    Public scriptsConnectionString As String = ""
    Public ConnectionString As String = ""
    Public sql As New SQLCloudV24.SQLServerTools
    Public ReturnValue As String = ""
    ''' <summary>
    ''' Substituted for every {app} token in a script's stored references.
    ''' </summary>
    Public AppPath As String = ""
    ''' <summary>
    ''' Expected as "?Key=Value?Key2=Value2"; Main gets all its inputs from it, so it must be set
    ''' before Main runs.
    ''' </summary>
    Public MyParameters As String = ""
    Public gf As New GlobalFunctions
    Public Sub Main()
        Dim PhoneNumber As String = ObtieneParametro("PhoneNumber")
        Dim TipoDoc As String = ObtieneParametro("TipoDoc")
        Dim FileName As String = ObtieneParametro("FileName")
        Dim PathFile As String = ObtieneParametro("PathFile")
        Dim FileDelete As String = ObtieneParametro("FileDelete")
        Dim consulta As DataTable
        'Get Configuration Registry
        consulta = sql.SQLTable("SELECT Account, AccountKey, AppKey, Comercio FROM DCConfiguracion", ConnectionString)

        ' Only the first row is used; with no rows the method stops before any file is touched.
        If consulta.Rows.Count = 0 Then
            EjecutaNetScript("MENSAJE", "", "", "", True, "?Mensaje=No existe registro para envio.?Imagen=4?Titulo=FenriBexDelivery")
            Exit Sub
        End If

        ' A DBNull column also fails this check, because its ToString is empty.
        If String.IsNullOrEmpty(consulta.Rows(0)("Account").ToString()) Then
            EjecutaNetScript("MENSAJE", "", "", "", True, "?Mensaje=La cuenta es requerida.?Imagen=4?Titulo=FenriBexDelivery")
            Exit Sub
        End If

        If String.IsNullOrEmpty(consulta.Rows(0)("AccountKey").ToString()) Then
            EjecutaNetScript("MENSAJE", "", "", "", True, "?Mensaje=La llave de la cuenta es requerida.?Imagen=4?Titulo=FenriBexDelivery")
            Exit Sub
        End If

        If String.IsNullOrEmpty(consulta.Rows(0)("AppKey").ToString()) Then
            EjecutaNetScript("MENSAJE", "", "", "", True, "?Mensaje=La llave de la aplicación es requerida.?Imagen=4?Titulo=FenriBexDelivery")
            Exit Sub
        End If

        If String.IsNullOrEmpty(consulta.Rows(0)("Comercio").ToString()) Then
            EjecutaNetScript("MENSAJE", "", "", "", True, "?Mensaje=El nombre del comerio es requerido.?Imagen=4?Titulo=FenriBexDelivery")
            Exit Sub
        End If

        Try
            Dim WebServiceSendSMS As New wsDeliverMessage.DeliverMessage()
            ' A missing or unreadable path throws here and is reported by the Catch as an internal
            ' error.
            Dim fileData() As Byte = File.ReadAllBytes(PathFile)
            Dim respuesta As String = WebServiceSendSMS.SendWhatsAppFile(consulta.Rows(0)("Account").ToString(), consulta.Rows(0)("AccountKey").ToString(), consulta.Rows(0)("AppKey").ToString(), PhoneNumber, consulta.Rows(0)("Comercio").ToString(), TipoDoc, "", FileName, fileData)

            ' Only a reply starting with uppercase "ERROR" counts as failure; any other reply,
            ' including an empty one, is treated as sent.
            If respuesta.StartsWith("ERROR") Then
                EjecutaNetScript("MENSAJE", "", "", "", True, $"?Mensaje=Error WS {respuesta}?Imagen=4?Titulo=FenriBexDelivery")
                Exit Sub
            Else
                EjecutaNetScript("MENSAJE", "", "", "", True, "?Mensaje=Mensaje enviado.?Imagen=1?Titulo=FenriBexDelivery")
                ' The comparison is exact and case-sensitive, so "si" keeps the file; deletion
                ' happens only after the success message.
                If FileDelete = "SI" Then
                    If File.Exists(PathFile) Then
                        File.Delete(PathFile)
                    End If
                End If

            End If

        Catch ex As Exception
            EjecutaNetScript("MENSAJE", "", "", "", True, $"?Mensaje=Error interno {ex.Message}?Imagen=4?Titulo=FenriBexDelivery")

        End Try
    End Sub

    ''' <summary>
    ''' Raises ArgumentNullException naming the argument instead of letting Convert fail; malformed
    ''' text still throws FormatException.
    ''' </summary>
    Private Function FromBase64(base64 As String) As Byte()
        If base64 Is Nothing Then Throw New ArgumentNullException("base64")
        Return Convert.FromBase64String(base64)
    End Function

    ''' <summary>
    ''' Returns the value of a key, matched case-insensitively, or "" when absent. Example: with
    ''' "?PhoneNumber=555?TipoDoc=F", looking up TipoDoc first reads key PhoneNumber, skips it by
    ''' cutting down to "?TipoDoc=F", then matches and returns "F"; a last value runs to the end of
    ''' the string.
    ''' </summary>
    Public Function ObtieneParametro(strParametro As String) As String
        Dim pos3 As Integer
        Dim pos1 As Integer
        Dim strCadenaBuscada As String
        Dim res As Boolean
        Dim MyPremisas As String
        MyPremisas = MyParameters
        res = True
        If MyParameters = "" Then
            Return ""
        End If
        While res = True
            'Busca signo de interrogacion
            pos3 = MyPremisas.IndexOf("?")
            'Busca signo de igual
            pos1 = MyPremisas.IndexOf("=")
            'Si encontro el signo de interrogacion e igual
            If pos3 >= 0 And pos1 >= 0 Then
                ' Mid is 1-based: start pos3+2 skips the "?", and length pos1-1 gives the key,
                ' e.g. "?PhoneNumber=" yields the 11 characters "PhoneNumber".
                strCadenaBuscada = Mid(MyPremisas, pos3 + 2, pos1 - 1)
                If UCase(strCadenaBuscada) = UCase(strParametro) Then
                    res = False
                    ' Starting right after "=", the value is cut at the next "?", e.g.
                    ' "555?TipoDoc=F" becomes "555".
                    pos3 = pos1 + 2
                    MyPremisas = Mid(MyPremisas, pos3)
                    pos1 = MyPremisas.IndexOf("?")
                    If pos1 >= 0 Then
                        MyPremisas = Mid(MyPremisas, 1, pos1)
                    End If
                Else
                    ' Drops the current key and "=", then the next Mid moves to the following "?"
                    ' so the loop starts again on a fresh "?Key=" pair.
                    MyPremisas = Mid(MyPremisas, pos1 + 2)
                    pos3 = MyPremisas.IndexOf("?")
                    pos1 = MyPremisas.IndexOf("=")
                    If pos3 >= 0 And pos1 >= 0 Then
                        MyPremisas = Mid(MyPremisas, pos3 + 1)
                    Else
                        res = False
                        MyPremisas = ""
                    End If
                End If
            Else
                res = False
                MyPremisas = ""
            End If
        End While
        Return MyPremisas
    End Function

    ''' <summary>
    ''' Runs a named script stored in formatosdelta and returns its return value, "" when no such
    ''' script exists, or an error text on exception.
    ''' </summary>
    Public Function EjecutaNetScript(ByVal Procedimiento As String, ByVal Referencias As String, ByVal Uid As String, ByVal Estacion As String, ByVal CompileOnMemory As Boolean, ByVal MyParameters As String, Optional NetObject As Object = Nothing) As String
        Dim rc As String
        Try
            Dim cloudTools As New SQLCloudV24.SQLCloudTools
            ' Single quotes are doubled so the name stays one SQL string literal.
            Dim Tabla As DataTable = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" + Replace(Procedimiento, "'", "''") + "'", scriptsConnectionString)
            If Tabla Is Nothing OrElse Tabla.Rows.Count = 0 Then
                Return ""
            Else
                'Estas referencias son las que declaré en la administracion (en este campo, puedes colocar todas las referencias correspondientes a objetos en memeoria)
                If Referencias <> "" Then
                    ' Caller references come first, joined to the stored ones with ";".
                    Referencias = Referencias + ";" + Replace(Tabla.Rows(0)("referencias").ToString, "{app}", AppPath)
                Else
                    Referencias = "" + Replace(Tabla.Rows(0)("referencias").ToString, "{app}", AppPath)
                End If
                'En este punto se esta mandando ejecutar el metodo correspondiente
                Console.WriteLine(cloudTools.RunAssembly(Tabla.Rows(0)("codigo").ToString, Procedimiento, CDate(Tabla.Rows(0)("usufecha").ToString), Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, Nothing, "", scriptsConnectionString))
                'Aqui preguntas si tiene un error, de lo contrario, el ensambaldo trae un resultado. 
                rc = cloudTools.getReturnValue()
            End If
        Catch ex As Exception
            ' Failures are returned as text rather than thrown, so callers such as Main continue
            ' unaffected.
            rc = "Error: " + ex.Message + vbCrLf + vbCrLf + "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try
        Return rc
    End Function
End Class
End Namespace
