' Stand-in for the CFDI library (CFDI 4.0 Mexican electronic invoices): only the members that
' SQLCloudV24 calls. It loads a stored CFDI XML and puts its addenda in; it does not seal or stamp.
Namespace CFDI

    Public Class CFDI40

        Private documento As XmlDocument
        Private textoAddenda As String = ""

        ' What the sealing constructor was given; kept as given, nothing is sealed here.
        Private ReadOnly certificado, llavePrivada, clavePrivada, directorioDeTrabajo, miDirectorio,
                         metodo, comando, urlServicio As String
        Private ReadOnly pruebas, precision As Boolean
        Private ReadOnly opcion1, opcion2 As Integer

        Public Sub New()
        End Sub

        Public Sub New(sCertificado As String, sLlavePrivada As String, sClavePrivada As String,
                       sDirectorioDeTrabajo As String, MyDirectory As String, sMetodo As String,
                       Comando As String, UrlService As String, Test As Boolean, Precision As Boolean,
                       Opcion1 As Integer, Opcion2 As Integer)
            certificado = sCertificado : llavePrivada = sLlavePrivada : clavePrivada = sClavePrivada
            directorioDeTrabajo = sDirectorioDeTrabajo : miDirectorio = MyDirectory : metodo = sMetodo
            Me.comando = Comando : urlServicio = UrlService : pruebas = Test : Me.precision = Precision
            Me.opcion1 = Opcion1 : Me.opcion2 = Opcion2
        End Sub

        ''' <summary>Loads a CFDI XML (root element Comprobante). Returns "Ok." or the reason it can't.</summary>
        Public Function restauraString(xml As String) As String
            If String.IsNullOrWhiteSpace(xml) Then Return "No hay XML del comprobante."
            Try
                Dim doc As New XmlDocument With {.PreserveWhitespace = True}
                doc.LoadXml(xml)
                If doc.DocumentElement.LocalName <> "Comprobante" Then
                    Return "El XML no es un Comprobante CFDI: " & doc.DocumentElement.Name
                End If
                documento = doc
                Return "Ok."
            Catch ex As XmlException
                Return "XML del comprobante no valido: " & ex.Message
            End Try
        End Function

        ''' <summary>Keeps the addenda XML that InsertAddenda puts into the comprobante.</summary>
        Public Sub Addenda(xml As String)
            textoAddenda = If(xml, "")
        End Sub

        ''' <summary>
        ''' Puts the kept addenda into the comprobante's Addenda element (made when missing). Text that
        ''' is not XML (e.g. the error text of a missing addenda file) adds nothing.
        ''' </summary>
        Public Sub InsertAddenda()
            If documento Is Nothing Then Return
            Dim texto As String = textoAddenda.Trim()
            If texto.StartsWith("<?xml") Then texto = texto.Substring(texto.IndexOf("?>") + 2).Trim()
            If Not texto.StartsWith("<") Then Return

            Dim raiz As XmlElement = documento.DocumentElement
            Dim nodo As XmlElement = Nothing
            For Each hijo As XmlNode In raiz.ChildNodes
                If hijo.LocalName = "Addenda" AndAlso hijo.NamespaceURI = raiz.NamespaceURI Then nodo = CType(hijo, XmlElement)
            Next
            If nodo Is Nothing Then
                nodo = documento.CreateElement(raiz.Prefix, "Addenda", raiz.NamespaceURI)
                raiz.AppendChild(nodo)
            End If
            nodo.InnerXml = texto
            ' An addenda stored with its own Addenda element gives only its content.
            Dim unico As XmlElement = TryCast(nodo.FirstChild, XmlElement)
            If nodo.ChildNodes.Count = 1 AndAlso unico IsNot Nothing AndAlso unico.LocalName = "Addenda" Then
                While unico.HasChildNodes
                    nodo.AppendChild(unico.FirstChild)
                End While
                nodo.RemoveChild(unico)
            End If
        End Sub

    End Class

    ''' <summary>A concept (line) of a comprobante; SQLCloudV24 only holds it as a field type.</summary>
    Public Class ComprobanteConcepto
    End Class

End Namespace
