' Pulls pending messages from a cloud service and applies them to local sales records. Main points
' the shared SQLServerTools at ConnectionString, which must be set beforehand, and then
' recuperMensajes reads the account and device from the first cfd_datos row. It fetches the
' message XML and dispatches each message by its kind. Invoice messages write the invoice uuid,
' series and folio onto the matching ventas row, and cloud-sale messages flag that row as in the
' cloud. Each handler returns Nothing on success or error text otherwise, and that decides whether
' the message is deleted.
Imports SQLCloudV24
Imports System.Xml

Public Class MainClass
    Public ConnectionString As String = ""
    Public ReturnValue As String = ""
    ''' <summary>
    ''' Both handlers use this as their update builder, and each update starts with Reset so that
    ''' fields from an earlier message don't carry over.
    ''' </summary>
    Public sql As New SQLCloudV24.SQLServerTools
    Public Sub Main()
        sql.SetConnection(ConnectionString)
        recuperMensajes()
    End Sub

    Public Sub recuperMensajes()
        Dim xml As XmlDocument
        Dim sqlCloud As New SQLCloud
        Dim contenido
        Dim registros = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
        ' With no cfd_datos row nothing is fetched and ReturnValue keeps its value.
        If registros.Rows.Count = 0 Then Exit Sub

        contenido = sqlCloud.getMessages(registros.Rows(0)("rfcazure"), registros.Rows(0)("iddispositivo"))
        ' A failed fetch comes back as text containing "Error: ", which is handed to the caller
        ' through ReturnValue instead of being parsed as XML.
        If contenido.IndexOf("Error: ") >= 0 Then
            ReturnValue = contenido
            Exit Sub
        End If
        xml = New XmlDocument
        xml.LoadXml(contenido)
        Console.WriteLine(xml.ChildNodes.Count)
        ' Only children of the top-level nodes are checked for "mensaje", with case and spaces
        ' ignored. The message's kind is the text before its first comma; its data follow.
        For Each contenedor As XmlNode In xml.ChildNodes
            For Each mensaje As XmlNode In contenedor.ChildNodes
                If mensaje.Name.Trim.ToLower = "mensaje" Then
                    Dim mensajecorto = mensaje.Attributes("mensajecorto").InnerText.Split(",")(0).Trim.ToLower
                    Dim resultado As String = Nothing
                    If mensajecorto = "factura" Then
                        resultado = procesaFactura(mensaje.Attributes("RFC").InnerText, mensaje.Attributes("guidMensaje").InnerText, mensaje.Attributes("Emisor").InnerText, mensaje.Attributes("Receptor").InnerText, mensaje.Attributes("mensajecorto").InnerText)
                    ElseIf mensajecorto = "ventaenlanube" Then
                        resultado = procesaVenta(mensaje.Attributes("RFC").InnerText, mensaje.Attributes("guidMensaje").InnerText, mensaje.Attributes("Emisor").InnerText, mensaje.Attributes("Receptor").InnerText, mensaje.Attributes("mensajecorto").InnerText)
                    End If
                    ' A "mensaje" node is deleted once reached unless procesaFactura or procesaVenta
                    ' returned an error; that one stays on the server for a later run.
                    If resultado Is Nothing Then sqlCloud.deleteMessage(mensaje.Attributes("RFC").InnerText, mensaje.Attributes("guidMensaje").InnerText)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Expects mensajecorto as kind,guid,uuid,serie,folio: "factura,G1,U1,A,100" updates the ventas
    ''' row G1 with uuid U1, series A, folio 100 and facturado 1, and any parts after the fifth are
    ''' ignored.
    ''' </summary>
    Public Function procesaFactura(cuenta As String, guidMensaje As String, Emisor As String, Receptor As String, mensajecorto As String) As String
        Dim m As String = mensajecorto
        Dim s() = m.Split(",")
        Dim guid As String
        Dim uuid As String
        Dim serie As String
        Dim foliofactura As String
        Dim registros
        Dim result
        If s.Length < 5 Then Return "Error: parametros insuficientes"
        guid = s(1)
        uuid = s(2)
        serie = s(3)
        foliofactura = s(4)
        ' Doubling single quotes keeps the guid inside the SQL string literal.
        registros = sql.SQLTable("SELECT * FROM ventas WHERE guid = '" + guid.Replace("'", "''") + "'", ConnectionString)
        If registros.Rows.Count = 0 Then Return "Error: venta no localizado"
        sql.Reset()
        sql.CreateUpdate("ventas", "guid = '" + guid.Replace("'", "''") + "'")
        sql.AddField("uuid", uuid)
        sql.AddField("facturado", 1)
        sql.AddField("seriefactura", serie)
        sql.AddField("foliofactura", foliofactura)
        result = sql.Exec
        Return Nothing
    End Function

    Public Function procesaVenta(cuenta As String, guidMensaje As String, Emisor As String, Receptor As String, mensajecorto As String) As String
        ' Everything after the first comma becomes the guid, so "ventaenlanube,G1,X" looks for
        ' "G1,X".
        Dim m As String = mensajecorto.Substring(mensajecorto.IndexOf(",") + 1)
        Dim result
        Dim registros
        ' The sale guid is the text after the kind, as in "ventaenlanube,G1".
        registros = sql.SQLTable("SELECT * FROM ventas WHERE guid = '" + m.Replace("'", "''") + "'", ConnectionString)
        If registros.Rows.Count = 0 Then Return "Error: venta no localizado"
        sql.Reset()
        sql.CreateUpdate("ventas", "guid = '" + m.Replace("'", "''") + "'")
        sql.AddField("enlanube", "SI")
        result = sql.Exec
        Return Nothing
    End Function

End Class
