' Runs a modal form that emails a customer a self-invoicing link and keeps a ranked list of
' recently used addresses for autocompletion. The public fields must be set before the form is
' shown, ConnectionString and MyParameters above all. The Load handler uses them to create the
' recents table, parse the ?name=value parameters and fill the recipient box's suggestions. On
' accept, the click handler reads credentials and company data, starts the cloud mail helper,
' builds an HTML body and sends it. Only a reply of "Ok." leads to the address being saved and the
' form closing. Status messages go through EjecutaNetScript, which compiles and runs a stored
' script by name.
Imports SQLCloudV24


Partial Public Class MainClass
    ''' <summary>
    ''' Shared database helper. Almost every query and statement in this class goes through its
    ''' SQLTable or ExecSQL, and the code treats an ExecSQL result of "Ok." as success. The econfig
    ''' read is the exception.
    ''' </summary>
    Public gf As GlobalFunctions = New GlobalFunctions
    ''' <summary>
    ''' Connection string for the database holding the formatosdelta scripts that EjecutaNetScript
    ''' looks up. It is kept apart from ConnectionString, which serves the business tables and is
    ''' also handed to each script.
    ''' </summary>
    Public scriptsConnectionString As String
    ''' <summary>
    ''' Connection string for correosRecientes, clients, cfd_datos and econfig. It must be set
    ''' before the form loads, since Load creates and reads correosRecientes with it.
    ''' </summary>
    Public ConnectionString As String
    ''' <summary>
    ''' Raw parameter text in the form ?name=value?name=value, read by ObtieneParametro. It needs to
    ''' begin with "?" for the first name to be cut out correctly.
    ''' </summary>
    Public MyParameters As String = ""
    ''' <summary>
    ''' Application folder. It replaces {app} in stored script references and is passed to
    ''' RunAssembly.
    ''' </summary>
    Public AppPath As String = ""
    ''' <summary>
    ''' User and station from MyParameters. Both are forwarded to every message script run after a
    ''' send attempt.
    ''' </summary>
    Public sUsuario As String = ""
    Public sEstacion As String = ""
    ''' <summary>
    ''' The guid parameter, which becomes the cuid query value of the emailed link.
    ''' </summary>
    Public sGUID As String = ""
    ''' <summary>
    ''' Class-level query text. AutoCompletar declares a local with the same name, so that method
    ''' never touches this field.
    ''' </summary>
    Public strSQL As String = ""
    Public sValue As String = ""
    ''' <summary>
    ''' Cloud helper that signs in with the cfd_datos credentials and sends the email. Its
    ''' errorMensaje must be empty after StartSQLCloud for sending to go ahead.
    ''' </summary>
    Public SQLCloud As SQLCloud
    Public dtBarras As DataTable

    ''' <summary>
    ''' Order matters here. The recents table must exist before AutoCompletar queries it, and the
    ''' parameters must be parsed before a send can use sGUID, sUsuario or sEstacion.
    ''' </summary>
    Private Sub frmEnviarCorreo_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'GENERALES
        Me.CancelButton = Me.btnSalir
        ' Runs the CREATE TABLE on every load. Its result is not checked, so loading continues
        ' whatever ExecSQL reports.
        ActualizaBD()
        ' Names are matched case-insensitively. A name missing from MyParameters yields an empty
        ' string.
        sUsuario = ObtieneParametro("Usuario")
        sEstacion = ObtieneParametro("Estacion")
        sGUID = ObtieneParametro("guid")
        ' The returned collection is not kept, because the method has already attached it to the
        ' text box.
        AutoCompletar(txtReceptor)
    End Sub

    ''' <summary>
    ''' Creates correosRecientes with exactly two columns, orden then correo. AutoCompletar unions
    ''' SELECT * from this table with a two-column query, so the column count and order here must
    ''' stay as they are.
    ''' </summary>
    Private Sub ActualizaBD()
        gf.ExecSQL("CREATE TABLE [dbo].[correosRecientes](" &
                   "[orden] [int] Not NULL," &
                   "[correo] [varchar](max) NULL" &
                   ") On [PRIMARY]", ConnectionString)
    End Sub


    ''' <summary>
    ''' Gives the text box suggestions: saved recent addresses first, in their orden, then each
    ''' distinct non-empty client address not already saved. Client rows are numbered after the
    ''' saved count so they sort behind. With 3 saved addresses (orden 1 to 3) and clients b@ and
    ''' a@, ROW_NUMBER ordered by correo gives a@ 4 and b@ 5.
    ''' </summary>
    Private Function AutoCompletar(Control As TextBox) As AutoCompleteStringCollection
        Dim strSQL As String
        Dim autoCollect As AutoCompleteStringCollection = New AutoCompleteStringCollection
        Dim dtCorreos As DataTable
        Dim I As Integer

        strSQL = "SELECT correo FROM ("
        strSQL = strSQL & "SELECT * FROM correosRecientes "
        strSQL = strSQL & "UNION ALL ("
        ' CuantosCorreos() runs once in .NET and is pasted into the SQL as a literal number. GROUP
        ' BY correo collapses clients sharing an address into one row. NOT IN drops addresses
        ' already in the recents list.
        strSQL = strSQL & "SELECT " & CuantosCorreos() & " + (ROW_NUMBER() OVER(ORDER BY correo)) As Row, correo FROM clients WHERE correo <> '' AND correo IS NOT NULL AND correo NOT IN (SELECT CORREO FROM correosRecientes) GROUP BY correo)"
        ' The union takes its column names from the first query, so orden names the column for
        ' both halves and the outer ORDER BY also sorts client rows by their Row numbers.
        strSQL = strSQL & ") x ORDER BY orden"

        dtCorreos = gf.SQLTable(strSQL, ConnectionString)
        For I = 0 To dtCorreos.Rows.Count - 1
            ' Each row's correo is added as a one-element array. A null correo becomes an empty
            ' string through ToString.
            autoCollect.AddRange({dtCorreos.Rows(I)("correo").ToString()})
        Next

        ' SuggestAppend both shows the drop-down and completes the typed text inline. CustomSource
        ' makes the box draw only from autoCollect.
        Control.AutoCompleteMode = AutoCompleteMode.SuggestAppend
        Control.AutoCompleteSource = AutoCompleteSource.CustomSource
        Control.AutoCompleteCustomSource = autoCollect

        ' The same collection assigned to the control is returned, so changes to it through the
        ' return value affect the box's suggestions.
        Return autoCollect
    End Function

    ''' <summary>
    ''' Enter only moves focus to the accept button. Sending happens in the button's click handler.
    ''' </summary>
    Private Sub txtReceptor_KeyDown(sender As Object, e As KeyEventArgs) Handles txtReceptor.KeyDown
        If e.KeyCode = Keys.Return Then
            btnAceptar.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Sends the self-invoicing email to the address typed in txtReceptor. The button is disabled
    ''' during the attempt to guard against repeated clicks. It is re-enabled on each early return
    ''' and after a failed send.
    ''' </summary>
    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        ' dtCfdDatos and dtEconfig are declared As Object, so their Rows and Count calls are
        ' late-bound and resolved at run time.
        Dim dtCfdDatos As Object
        Dim userAzure As String
        Dim passAzure As String
        Dim mensajeError As String
        Dim dr As DataRow
        Dim Server As SQLServerTools
        Dim strCuerpo As String
        Dim dtEconfig As Object

        btnAceptar.Enabled = False
        ' Only the first row of cfd_datos is used. It supplies the cloud user, the password and
        ' the rfcazure value for the link.
        dtCfdDatos = gf.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
        ' With no cfd_datos row the handler returns without any message.
        If dtCfdDatos.Rows.Count = 0 Then
            btnAceptar.Enabled = True
            Exit Sub
        End If
        ' The user name is trimmed, but the password is taken exactly as stored, so any padding in
        ' that column is kept.
        userAzure = dtCfdDatos.Rows(0)("usuarioAzure").ToString().Trim
        passAzure = dtCfdDatos.Rows(0)("passwordazure").ToString()

        ' Signs in to the cloud helper. A non-empty errorMensaje afterwards means nothing is sent,
        ' and the user sees no message.
        SQLCloud.StartSQLCloud(userAzure, passAzure)
        mensajeError = SQLCloud.errorMensaje()

        If Not String.IsNullOrEmpty(mensajeError) Then
            btnAceptar.Enabled = True
            Exit Sub
        End If


        ' The econfig read goes through its own SQLServerTools instance pointed at the same
        ' connection string.
        Server = New SQLServerTools()
        Server.SetConnection(ConnectionString)


        dtEconfig = Server.SQLTable("SELECT * FROM econfig", ConnectionString)
        ' The first econfig row supplies EMPRESA, used both in the headline and as the first
        ' argument of the send call.
        dr = dtEconfig.Rows(0)
        ' The body is built as one HTML string: a doctype, then a head with an ISO-8859-1 charset
        ' meta and a fixed-width viewport, then the style block and nested layout tables. Chr(34)
        ' supplies each double quote and vbCrLf ends most lines.
        strCuerpo = "<!DOCTYPE HTML PUBLIC " & Chr(34) & "-//W3C//DTD XHTML 1.0 Transitional //EN" & Chr(34) & " " & Chr(34) & "http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd" & Chr(34) & ">"
        strCuerpo = strCuerpo & "<html><head><title></title><meta http-equiv=" & Chr(34) & "Content-Type" & Chr(34) & " content=" & Chr(34) & "text/html; charset=ISO-8859-1" & Chr(34) & "><meta name=" & Chr(34) & "viewport" & Chr(34) & " content=" & Chr(34) & "width=320, target-densitydpi=device-dpi" & Chr(34) & ">" & vbCrLf
        strCuerpo = strCuerpo & "<style type=" & Chr(34) & "text/css" & Chr(34) & ">" & vbCrLf
        strCuerpo = strCuerpo & "/* Mobile-specific Styles */" & vbCrLf
        ' Rules inside this media query apply only at 660px wide and narrower. Each wNNN class,
        ' used below on elements sized NNN pixels, is forced smaller there. For example, w640
        ' becomes 300px and w580 becomes 280px.
        strCuerpo = strCuerpo & "@media only screen and (max-width: 660px) {" & vbCrLf
        strCuerpo = strCuerpo & "table[class=w0], td[class=w0] { width: 0 !important; }" & vbCrLf
        strCuerpo = strCuerpo & "table[class=w10], td[class=w10], img[class=w10] { width:10px !important; }" & vbCrLf
        strCuerpo = strCuerpo & "table[class=w15], td[class=w15], img[class=w15] { width:5px !important; }" & vbCrLf
        strCuerpo = strCuerpo & "table[class=w30], td[class=w30], img[class=w30] { width:10px !important; }" & vbCrLf
        strCuerpo = strCuerpo & "table[class=w60], td[class=w60], img[class=w60] { width:10px !important; }" & vbCrLf
        strCuerpo = strCuerpo & "table[class=w125], td[class=w125], img[class=w125] { width:80px !important; }" & vbCrLf
        strCuerpo = strCuerpo & "table[class=w130], td[class=w130], img[class=w130] { width:55px !important; }" & vbCrLf
        strCuerpo = strCuerpo & "table[class=w140], td[class=w140], img[class=w140] { width:90px !important; }" & vbCrLf
        strCuerpo = strCuerpo & "table[class=w160], td[class=w160], img[class=w160] { width:180px !important; }" & vbCrLf
        strCuerpo = strCuerpo & "table[class=w170], td[class=w170], img[class=w170] { width:100px !important; }" & vbCrLf
        strCuerpo = strCuerpo & "table[class=w180], td[class=w180], img[class=w180] { width:80px !important; }" & vbCrLf
        strCuerpo = strCuerpo & "table[class=w195], td[class=w195], img[class=w195] { width:80px !important; }" & vbCrLf
        strCuerpo = strCuerpo & "table[class=w220], td[class=w220], img[class=w220] { width:80px !important; }" & vbCrLf
        strCuerpo = strCuerpo & "table[class=w240], td[class=w240], img[class=w240] { width:180px !important; }" & vbCrLf
        strCuerpo = strCuerpo & "table[class=w255], td[class=w255], img[class=w255] { width:185px !important; }" & vbCrLf
        strCuerpo = strCuerpo & "table[class=w275], td[class=w275], img[class=w275] { width:135px !important; }" & vbCrLf
        strCuerpo = strCuerpo & "table[class=w280], td[class=w280], img[class=w280] { width:135px !important; }" & vbCrLf
        strCuerpo = strCuerpo & "table[class=w300], td[class=w300], img[class=w300] { width:140px !important; }" & vbCrLf
        strCuerpo = strCuerpo & "table[class=w325], td[class=w325], img[class=w325] { width:95px !important; }" & vbCrLf
        strCuerpo = strCuerpo & "table[class=w360], td[class=w360], img[class=w360] { width:140px !important; }" & vbCrLf
        strCuerpo = strCuerpo & "table[class=w410], td[class=w410], img[class=w410] { width:180px !important; }" & vbCrLf
        strCuerpo = strCuerpo & "table[class=w470], td[class=w470], img[class=w470] { width:200px !important; }" & vbCrLf
        strCuerpo = strCuerpo & "table[class=w580], td[class=w580], img[class=w580] { width:280px !important; }" & vbCrLf
        strCuerpo = strCuerpo & "table[class=w640], td[class=w640], img[class=w640] { width:300px !important; }" & vbCrLf
        ' Elements whose class contains "hide" disappear on small screens. The second header link
        ' and the right-hand footer columns carry that class.
        strCuerpo = strCuerpo & "table[class*=hide], td[class*=hide], img[class*=hide], p[class*=hide], span[class*=hide] { display:none !important; }" & vbCrLf
        strCuerpo = strCuerpo & "table[class=h0], td[class=h0] { height: 0 !important; }" & vbCrLf
        strCuerpo = strCuerpo & "p[class=footer-content-left] { text-align: center !important; }" & vbCrLf
        strCuerpo = strCuerpo & "#headline p { font-size: 30px !important; }" & vbCrLf
        strCuerpo = strCuerpo & ".article-content, #left-sidebar{ -webkit-text-size-adjust: 90% !important; -ms-text-size-adjust: 90% !important; }" & vbCrLf
        strCuerpo = strCuerpo & ".header-content, .footer-content-left {-webkit-text-size-adjust: 80% !important; -ms-text-size-adjust: 80% !important;}" & vbCrLf
        strCuerpo = strCuerpo & "img { height: auto; line-height: 100%;}" & vbCrLf
        strCuerpo = strCuerpo & "}" & vbCrLf
        ' The rules from here on sit outside the media query and apply at every width. CSS
        ' comments inside the string are sent as part of the email.
        strCuerpo = strCuerpo & "/* Client-specific Styles */" & vbCrLf
        strCuerpo = strCuerpo & "#outlook a { padding: 0; }" & vbTab & "/* Force Outlook to provide a " & Chr(34) & "view in browser" & Chr(34) & " button. */" & vbCrLf
        strCuerpo = strCuerpo & "body { width: 100% !important; }" & vbCrLf
        strCuerpo = strCuerpo & ".ReadMsgBody { width: 100%; }" & vbCrLf
        strCuerpo = strCuerpo & ".ExternalClass { width: 100%; display:block !important; } /* Force Hotmail to display emails at full width */" & vbCrLf
        strCuerpo = strCuerpo & "/* Reset Styles */" & vbCrLf
        strCuerpo = strCuerpo & "/* Add 100px so mobile switch bar doesn't cover street address. */" & vbCrLf
        strCuerpo = strCuerpo & "body { background-color: #ececec; margin: 0; padding: 0; }" & vbCrLf
        strCuerpo = strCuerpo & "img { outline: none; text-decoration: none; display: block;}" & vbCrLf
        strCuerpo = strCuerpo & "br, strong br, b br, em br, i br { line-height:100%; }" & vbCrLf
        strCuerpo = strCuerpo & "h1, h2, h3, h4, h5, h6 { line-height: 100% !important; -webkit-font-smoothing: antialiased; }" & vbCrLf
        strCuerpo = strCuerpo & "h1 a, h2 a, h3 a, h4 a, h5 a, h6 a { color: blue !important; }" & vbCrLf
        strCuerpo = strCuerpo & "h1 a:active, h2 a:active,  h3 a:active, h4 a:active, h5 a:active, h6 a:active {" & vbTab & "color: red !important; }" & vbCrLf
        strCuerpo = strCuerpo & "/* Preferably not the same color as the normal header link color.  There is limited support for psuedo classes in email clients, this was added just for good measure. */" & vbCrLf
        strCuerpo = strCuerpo & "h1 a:visited, h2 a:visited,  h3 a:visited, h4 a:visited, h5 a:visited, h6 a:visited { color: purple !important; }" & vbCrLf
        strCuerpo = strCuerpo & "/* Preferably not the same color as the normal header link color. There is limited support for psuedo classes in email clients, this was added just for good measure. */" & vbCrLf
        strCuerpo = strCuerpo & "table td, table tr { border-collapse: collapse; }" & vbCrLf
        strCuerpo = strCuerpo & ".yshortcuts, .yshortcuts a, .yshortcuts a:link,.yshortcuts a:visited, .yshortcuts a:hover, .yshortcuts a span {" & vbCrLf
        strCuerpo = strCuerpo & "color: black; text-decoration: none !important; border-bottom: none !important; background: none !important;" & vbCrLf
        strCuerpo = strCuerpo & "}" & vbTab & "/* Body text color for the New Yahoo.  This example sets the font of Yahoo's Shortcuts to black. */" & vbCrLf
        strCuerpo = strCuerpo & "/* This most probably won't work in all email clients. Don't include code blocks in email. */" & vbCrLf
        strCuerpo = strCuerpo & "code {" & vbCrLf
        strCuerpo = strCuerpo & "white-space: normal;" & vbCrLf
        strCuerpo = strCuerpo & "word-break: break-all;" & vbCrLf
        strCuerpo = strCuerpo & "}" & vbCrLf
        ' #ececec is also written as a bgcolor on the centring cell, and #043948 as the footer
        ' table's bgcolor below, so a colour change needs both places.
        strCuerpo = strCuerpo & "#background-table { background-color: #ececec; }" & vbCrLf
        strCuerpo = strCuerpo & "/* Webkit Elements */" & vbCrLf
        strCuerpo = strCuerpo & "#top-bar { border-radius:6px 6px 0px 0px; -moz-border-radius: 6px 6px 0px 0px; -webkit-border-radius:6px 6px 0px 0px; -webkit-font-smoothing: antialiased; background-color: #043948; color: #e7cba3; }" & vbCrLf
        strCuerpo = strCuerpo & "#top-bar a { font-weight: bold; color: #e7cba3; text-decoration: none;}" & vbCrLf
        strCuerpo = strCuerpo & "#footer { border-radius:0px 0px 6px 6px; -moz-border-radius: 0px 0px 6px 6px; -webkit-border-radius:0px 0px 6px 6px; -webkit-font-smoothing: antialiased; }" & vbCrLf
        strCuerpo = strCuerpo & "/* Fonts and Content */" & vbCrLf
        strCuerpo = strCuerpo & "body, td { font-family: 'Helvetica Neue', Arial, Helvetica, Geneva, sans-serif; }" & vbCrLf
        strCuerpo = strCuerpo & ".header-content, .footer-content-left, .footer-content-right { -webkit-text-size-adjust: none; -ms-text-size-adjust: none; }" & vbCrLf
        strCuerpo = strCuerpo & "/* Prevent Webkit and Windows Mobile platforms from changing default font sizes on header and footer. */" & vbCrLf
        strCuerpo = strCuerpo & ".header-content { font-size: 12px; color: #e7cba3; }" & vbCrLf
        strCuerpo = strCuerpo & ".header-content a { font-weight: bold; color: #e7cba3; text-decoration: none; }" & vbCrLf
        strCuerpo = strCuerpo & "#headline p { color: #e7cba3; font-family: 'Helvetica Neue', Arial, Helvetica, Geneva, sans-serif; font-size: 36px; text-align: center; margin-top:0px; margin-bottom:30px; }" & vbCrLf
        strCuerpo = strCuerpo & "#headline p a { color: #e7cba3; text-decoration: none; }" & vbCrLf
        strCuerpo = strCuerpo & ".article-title { font-size: 18px; line-height:24px; color: #9a9661; font-weight:bold; margin-top:0px; margin-bottom:18px; font-family: 'Helvetica Neue', Arial, Helvetica, Geneva, sans-serif; }" & vbCrLf
        strCuerpo = strCuerpo & ".article-title a { color: #9a9661; text-decoration: none; }" & vbCrLf
        strCuerpo = strCuerpo & ".article-title.with-meta {margin-bottom: 0;}" & vbCrLf
        strCuerpo = strCuerpo & ".article-meta { font-size: 13px; line-height: 20px; color: #ccc; font-weight: bold; margin-top: 0;}" & vbCrLf
        strCuerpo = strCuerpo & ".article-content { font-size: 13px; line-height: 18px; color: #444444; margin-top: 0px; margin-bottom: 18px; font-family: 'Helvetica Neue', Arial, Helvetica, Geneva, sans-serif; }" & vbCrLf
        strCuerpo = strCuerpo & ".article-content a { color: #00707b; font-weight:bold; text-decoration:none; }" & vbCrLf
        strCuerpo = strCuerpo & ".article-content img { max-width: 100% }" & vbCrLf
        strCuerpo = strCuerpo & ".article-content ol, .article-content ul { margin-top:0px; margin-bottom:18px; margin-left:19px; padding:0; }" & vbCrLf
        strCuerpo = strCuerpo & ".article-content li { font-size: 13px; line-height: 18px; color: #444444; }" & vbCrLf
        strCuerpo = strCuerpo & ".article-content li a { color: #00707b; text-decoration:underline; }" & vbCrLf
        strCuerpo = strCuerpo & ".article-content p {margin-bottom: 15px;}" & vbCrLf
        strCuerpo = strCuerpo & ".footer-content-left {" & vbCrLf
        strCuerpo = strCuerpo & vbTab & "font-size: 12px;" & vbCrLf
        strCuerpo = strCuerpo & vbTab & "line-height: 15px;" & vbCrLf
        strCuerpo = strCuerpo & vbTab & "color: #FFFFFF;" & vbCrLf
        strCuerpo = strCuerpo & vbTab & "margin-top: 0px;" & vbCrLf
        strCuerpo = strCuerpo & vbTab & "margin-bottom: 15px;" & vbCrLf
        strCuerpo = strCuerpo & "}" & vbCrLf
        strCuerpo = strCuerpo & ".footer-content-left a { color: #e7cba3; font-weight: bold; text-decoration: none; }" & vbCrLf
        strCuerpo = strCuerpo & ".footer-content-right { font-size: 11px; line-height: 16px; color: #e2e2e2; margin-top: 0px; margin-bottom: 15px; }" & vbCrLf
        strCuerpo = strCuerpo & ".footer-content-right a { color: #e7cba3; font-weight: bold; text-decoration: none; }" & vbCrLf
        strCuerpo = strCuerpo & "#footer { background-color: #043948; color: #e2e2e2; }" & vbCrLf
        strCuerpo = strCuerpo & "#footer a { color: #e7cba3; text-decoration: none; font-weight: bold; }" & vbCrLf
        strCuerpo = strCuerpo & "#permission-reminder { white-space: normal; }" & vbCrLf
        strCuerpo = strCuerpo & "#street-address { color: #e7cba3; white-space: normal; }" & vbCrLf
        strCuerpo = strCuerpo & "</style>" & vbCrLf
        ' Conditional comment: only clients that evaluate the "gte mso 9" condition read this
        ' extra list style block; to others it is an ordinary HTML comment.
        strCuerpo = strCuerpo & "<!--[if gte mso 9]>" & vbCrLf
        strCuerpo = strCuerpo & "<style _tmplitem=" & Chr(34) & "102" & Chr(34) & " >" & vbCrLf
        strCuerpo = strCuerpo & ".article-content ol, .article-content ul {" & vbCrLf
        strCuerpo = strCuerpo & "margin: 0 0 0 24px;" & vbCrLf
        strCuerpo = strCuerpo & "padding: 0;" & vbCrLf
        strCuerpo = strCuerpo & "list-style-position: inside;" & vbCrLf
        strCuerpo = strCuerpo & "}" & vbCrLf
        strCuerpo = strCuerpo & "</style>" & vbCrLf
        strCuerpo = strCuerpo & "<![endif]-->"
        ' The layout is table-based. A full-width background table centres a 640px table whose
        ' rows are, in order, a 20px spacer, the top bar, the headline, white content rows and the
        ' footer, ending with a 60px spacer.
        strCuerpo = strCuerpo & "</head><body><table width=" & Chr(34) & "100%" & Chr(34) & " id=" & Chr(34) & "background-table" & Chr(34) & " border=" & Chr(34) & "0" & Chr(34) & " cellspacing=" & Chr(34) & "0" & Chr(34) & " cellpadding=" & Chr(34) & "0" & Chr(34) & ">" & vbCrLf
        strCuerpo = strCuerpo & vbTab & "<tbody><tr>" & vbCrLf
        strCuerpo = strCuerpo & vbTab & vbTab & "<td align=" & Chr(34) & "center" & Chr(34) & " bgcolor=" & Chr(34) & "#ececec" & Chr(34) & ">" & vbCrLf
        ' Most tables and cells carry both a width attribute and a wNNN class. The attribute sets
        ' the normal size, and the class lets the media query shrink it.
        strCuerpo = strCuerpo & vbTab & "<table width=" & Chr(34) & "640" & Chr(34) & " class=" & Chr(34) & "w640" & Chr(34) & " style=" & Chr(34) & "margin: 0px 10px;" & Chr(34) & " border=" & Chr(34) & "0" & Chr(34) & " cellspacing=" & Chr(34) & "0" & Chr(34) & " cellpadding=" & Chr(34) & "0" & Chr(34) & ">" & vbCrLf
        strCuerpo = strCuerpo & vbTab & "<tbody><tr><td width=" & Chr(34) & "640" & Chr(34) & " height=" & Chr(34) & "20" & Chr(34) & " class=" & Chr(34) & "w640" & Chr(34) & "></td></tr>" & vbCrLf
        strCuerpo = strCuerpo & vbCrLf
        strCuerpo = strCuerpo & vbTab & "<tr>" & vbCrLf
        strCuerpo = strCuerpo & vbTab & "<td width=" & Chr(34) & "640" & Chr(34) & " class=" & Chr(34) & "w640" & Chr(34) & ">" & vbCrLf
        strCuerpo = strCuerpo & "<table width=" & Chr(34) & "640" & Chr(34) & " class=" & Chr(34) & "w640" & Chr(34) & " id=" & Chr(34) & "top-bar" & Chr(34) & " bgcolor=" & Chr(34) & "#00707b" & Chr(34) & " border=" & Chr(34) & "0" & Chr(34) & " cellspacing=" & Chr(34) & "0" & Chr(34) & " cellpadding=" & Chr(34) & "0" & Chr(34) & ">" & vbCrLf
        strCuerpo = strCuerpo & "<tbody><tr>" & vbCrLf
        strCuerpo = strCuerpo & "<td width=" & Chr(34) & "8" & Chr(34) & " class=" & Chr(34) & "w15" & Chr(34) & "></td>" & vbCrLf
        strCuerpo = strCuerpo & "<td width=" & Chr(34) & "466" & Chr(34) & " align=" & Chr(34) & "left" & Chr(34) & " class=" & Chr(34) & "w325" & Chr(34) & " valign=" & Chr(34) & "middle" & Chr(34) & ">" & vbCrLf
        strCuerpo = strCuerpo & "<table width=" & Chr(34) & "350" & Chr(34) & " class=" & Chr(34) & "w325" & Chr(34) & " border=" & Chr(34) & "0" & Chr(34) & " cellspacing=" & Chr(34) & "0" & Chr(34) & " cellpadding=" & Chr(34) & "0" & Chr(34) & ">" & vbCrLf
        strCuerpo = strCuerpo & "<tbody><tr><td width=" & Chr(34) & "350" & Chr(34) & " height=" & Chr(34) & "8" & Chr(34) & " class=" & Chr(34) & "w325" & Chr(34) & "></td></tr>" & vbCrLf
        strCuerpo = strCuerpo & "</tbody></table>" & vbCrLf
        strCuerpo = strCuerpo & "<div class=" & Chr(34) & "header-content" & Chr(34) & ">" & vbCrLf
        ' The top bar shows a site link and then a span classed hide holding a second link, so
        ' narrow screens show only the first.
        strCuerpo = strCuerpo & "<webversion><a href=" & Chr(34) & "https://www.posvendor.example" & Chr(34) & ">Sitio de FenriBex POS</a></webversion>" & vbCrLf
        strCuerpo = strCuerpo & "<span class=" & Chr(34) & "hide" & Chr(34) & ">&nbsp;&nbsp;|&nbsp; <a href=" & Chr(34) & "http://www.devpartner.example" & Chr(34) & ">Desarrollos especiales para FenriBex POS</a>" & vbCrLf
        ' Tags such as webversion, preferences, unsubscribe, singleline, layout and multiline are
        ' not HTML elements. Browsers render their content and ignore the tags themselves.
        strCuerpo = strCuerpo & "<preferences lang=" & Chr(34) & "es-ES" & Chr(34) & "></preferences>" & vbCrLf
        strCuerpo = strCuerpo & "|&nbsp;" & vbCrLf
        strCuerpo = strCuerpo & "<unsubscribe></unsubscribe></span></div>" & vbCrLf
        strCuerpo = strCuerpo & "<table width=" & Chr(34) & "350" & Chr(34) & " class=" & Chr(34) & "w325" & Chr(34) & " border=" & Chr(34) & "0" & Chr(34) & " cellspacing=" & Chr(34) & "0" & Chr(34) & " cellpadding=" & Chr(34) & "0" & Chr(34) & ">" & vbCrLf
        strCuerpo = strCuerpo & "<tbody><tr><td width=" & Chr(34) & "350" & Chr(34) & " height=" & Chr(34) & "8" & Chr(34) & " class=" & Chr(34) & "w325" & Chr(34) & "></td></tr>" & vbCrLf
        strCuerpo = strCuerpo & "</tbody></table>" & vbCrLf
        strCuerpo = strCuerpo & "</td>" & vbCrLf
        strCuerpo = strCuerpo & "<td width=" & Chr(34) & "1" & Chr(34) & " class=" & Chr(34) & "w30" & Chr(34) & "></td>" & vbCrLf
        strCuerpo = strCuerpo & "<td width=" & Chr(34) & "255" & Chr(34) & " align=" & Chr(34) & "right" & Chr(34) & " class=" & Chr(34) & "w255" & Chr(34) & " valign=" & Chr(34) & "middle" & Chr(34) & ">&nbsp;</td>" & vbCrLf
        strCuerpo = strCuerpo & "<td width=" & Chr(34) & "10" & Chr(34) & " class=" & Chr(34) & "w15" & Chr(34) & "></td>" & vbCrLf
        strCuerpo = strCuerpo & "</tr>" & vbCrLf
        strCuerpo = strCuerpo & "</tbody></table>" & vbCrLf
        strCuerpo = strCuerpo & vbCrLf
        strCuerpo = strCuerpo & "</td>" & vbCrLf
        strCuerpo = strCuerpo & "</tr>" & vbCrLf
        strCuerpo = strCuerpo & "<tr>" & vbCrLf
        ' The header cell uses the same #00707b bgcolor as the top bar table above it.
        strCuerpo = strCuerpo & "<td width=" & Chr(34) & "640" & Chr(34) & " align=" & Chr(34) & "center" & Chr(34) & " class=" & Chr(34) & "w640" & Chr(34) & " id=" & Chr(34) & "header" & Chr(34) & " bgcolor=" & Chr(34) & "#00707b" & Chr(34) & ">" & vbCrLf
        strCuerpo = strCuerpo & vbCrLf
        strCuerpo = strCuerpo & "<table width=" & Chr(34) & "640" & Chr(34) & " class=" & Chr(34) & "w640" & Chr(34) & " border=" & Chr(34) & "0" & Chr(34) & " cellspacing=" & Chr(34) & "0" & Chr(34) & " cellpadding=" & Chr(34) & "0" & Chr(34) & ">" & vbCrLf
        strCuerpo = strCuerpo & "<tbody><tr><td width=" & Chr(34) & "30" & Chr(34) & " class=" & Chr(34) & "w30" & Chr(34) & "></td><td width=" & Chr(34) & "580" & Chr(34) & " height=" & Chr(34) & "30" & Chr(34) & " class=" & Chr(34) & "w580" & Chr(34) & "></td><td width=" & Chr(34) & "30" & Chr(34) & " class=" & Chr(34) & "w30" & Chr(34) & "></td></tr>" & vbCrLf
        strCuerpo = strCuerpo & "<tr>" & vbCrLf
        strCuerpo = strCuerpo & "<td width=" & Chr(34) & "30" & Chr(34) & " class=" & Chr(34) & "w30" & Chr(34) & "></td>" & vbCrLf
        strCuerpo = strCuerpo & "<td width=" & Chr(34) & "580" & Chr(34) & " class=" & Chr(34) & "w580" & Chr(34) & ">" & vbCrLf
        strCuerpo = strCuerpo & "<div align=" & Chr(34) & "center" & Chr(34) & " id=" & Chr(34) & "headline" & Chr(34) & ">" & vbCrLf
        strCuerpo = strCuerpo & "<p>" & vbCrLf
        strCuerpo = strCuerpo & "<strong>" & vbCrLf
        ' The company name from econfig's EMPRESA column is concatenated into the headline as is,
        ' with no HTML encoding.
        strCuerpo = strCuerpo & "<singleline label=" & Chr(34) & "Title" & Chr(34) & ">" & dr.Item("EMPRESA") & "</singleline></strong>" & vbCrLf
        strCuerpo = strCuerpo & "</p>" & vbCrLf
        strCuerpo = strCuerpo & "</div>" & vbCrLf
        strCuerpo = strCuerpo & "</td>" & vbCrLf
        strCuerpo = strCuerpo & "<td width=" & Chr(34) & "30" & Chr(34) & " class=" & Chr(34) & "w30" & Chr(34) & "></td>" & vbCrLf
        strCuerpo = strCuerpo & "</tr>" & vbCrLf
        strCuerpo = strCuerpo & "</tbody></table>" & vbCrLf
        strCuerpo = strCuerpo & "" & vbCrLf
        strCuerpo = strCuerpo & "" & vbCrLf
        strCuerpo = strCuerpo & "</td>" & vbCrLf
        strCuerpo = strCuerpo & "</tr>" & vbCrLf
        strCuerpo = strCuerpo & "" & vbCrLf
        ' White spacer rows above and below the content row form the message's white panel.
        strCuerpo = strCuerpo & "<tr><td width=" & Chr(34) & "640" & Chr(34) & " height=" & Chr(34) & "30" & Chr(34) & " class=" & Chr(34) & "w640" & Chr(34) & " bgcolor=" & Chr(34) & "#ffffff" & Chr(34) & "></td></tr>" & vbCrLf
        strCuerpo = strCuerpo & "<tr id=" & Chr(34) & "simple-content-row" & Chr(34) & "><td width=" & Chr(34) & "640" & Chr(34) & " class=" & Chr(34) & "w640" & Chr(34) & " bgcolor=" & Chr(34) & "#ffffff" & Chr(34) & ">" & vbCrLf
        strCuerpo = strCuerpo & "<table width=" & Chr(34) & "640" & Chr(34) & " class=" & Chr(34) & "w640" & Chr(34) & " border=" & Chr(34) & "0" & Chr(34) & " cellspacing=" & Chr(34) & "0" & Chr(34) & " cellpadding=" & Chr(34) & "0" & Chr(34) & ">" & vbCrLf
        strCuerpo = strCuerpo & "<tbody><tr>" & vbCrLf
        strCuerpo = strCuerpo & "<td width=" & Chr(34) & "30" & Chr(34) & " class=" & Chr(34) & "w30" & Chr(34) & "></td>" & vbCrLf
        strCuerpo = strCuerpo & "<td width=" & Chr(34) & "580" & Chr(34) & " class=" & Chr(34) & "w580" & Chr(34) & ">" & vbCrLf
        strCuerpo = strCuerpo & "<layout label=" & Chr(34) & "Text only" & Chr(34) & ">" & vbCrLf
        strCuerpo = strCuerpo & "<table width=" & Chr(34) & "580" & Chr(34) & " class=" & Chr(34) & "w580" & Chr(34) & " border=" & Chr(34) & "0" & Chr(34) & " cellspacing=" & Chr(34) & "0" & Chr(34) & " cellpadding=" & Chr(34) & "0" & Chr(34) & ">" & vbCrLf
        strCuerpo = strCuerpo & "<tbody><tr>" & vbCrLf
        strCuerpo = strCuerpo & "<td width=" & Chr(34) & "580" & Chr(34) & " class=" & Chr(34) & "w580" & Chr(34) & ">" & vbCrLf
        ' Fixed Spanish title, greeting and closing paragraphs. The only variable part of the
        ' content row is the link below.
        strCuerpo = strCuerpo & "<p align=" & Chr(34) & "left" & Chr(34) & " class=" & Chr(34) & "article-title" & Chr(34) & ">" & vbCrLf
        strCuerpo = strCuerpo & "Autofacturacion" & vbCrLf
        strCuerpo = strCuerpo & vbTab & vbTab & vbTab & vbTab & "    </p>" & vbCrLf
        strCuerpo = strCuerpo & vbTab & vbTab & vbTab & vbTab & "    <p align=" & Chr(34) & "left" & Chr(34) & ">" & vbCrLf
        strCuerpo = strCuerpo & "<strong>Estimado cliente:</strong>" & vbCrLf
        strCuerpo = strCuerpo & vbTab & vbTab & vbTab & vbTab & "    </p>" & vbCrLf
        strCuerpo = strCuerpo & vbTab & vbTab & vbTab & vbTab & "    <p align=" & Chr(34) & "left" & Chr(34) & ">" & vbCrLf
        strCuerpo = strCuerpo & "Por medio del presente correo le informamos que se ha activado un link para que pueda generar la factura electrónica a su compra correspondiente. Para poder generarla, solo debe pulsar un clic sobre el siguiente enlace:<br><br><br>" & vbCrLf
        strCuerpo = strCuerpo & vbTab & vbTab & vbTab & vbTab & "    </p>" & vbCrLf
        strCuerpo = strCuerpo & vbTab & vbTab & vbTab & vbTab & "    <p align=" & Chr(34) & "left" & Chr(34) & ">" & vbCrLf
        ' The href and the visible link text are both the exact string that the Replace call after
        ' the body is finished searches for. Editing it here requires editing it there too.
        strCuerpo = strCuerpo & "<a href=" & Chr(34) & "AQUI VA EL LINK" & Chr(34) & ">AQUI VA EL LINK</a><br><br><br><br>" & vbCrLf
        strCuerpo = strCuerpo & vbTab & vbTab & vbTab & vbTab & "    </p>" & vbCrLf
        strCuerpo = strCuerpo & vbTab & vbTab & vbTab & vbTab & "    <p align=" & Chr(34) & "left" & Chr(34) & ">" & vbCrLf
        strCuerpo = strCuerpo & "<strong>¡Gracias por la oportunidad de servirle!</strong>" & vbCrLf
        strCuerpo = strCuerpo & vbTab & vbTab & vbTab & vbTab & "    </p>" & vbCrLf
        ' Empty article-content div inside a multiline tag. It adds nothing visible to the
        ' message.
        strCuerpo = strCuerpo & "<div align=" & Chr(34) & "left" & Chr(34) & " class=" & Chr(34) & "article-content" & Chr(34) & ">" & vbCrLf
        strCuerpo = strCuerpo & "<multiline label=" & Chr(34) & "Description" & Chr(34) & ">" & vbCrLf
        strCuerpo = strCuerpo & "</multiline>" & vbCrLf
        strCuerpo = strCuerpo & "</div></td>" & vbCrLf
        strCuerpo = strCuerpo & "</tr>" & vbCrLf
        strCuerpo = strCuerpo & "<tr><td width=" & Chr(34) & "580" & Chr(34) & " height=" & Chr(34) & "10" & Chr(34) & " class=" & Chr(34) & "w580" & Chr(34) & "></td></tr>" & vbCrLf
        strCuerpo = strCuerpo & "</tbody></table>" & vbCrLf
        strCuerpo = strCuerpo & "</layout>" & vbCrLf
        strCuerpo = strCuerpo & "</td>" & vbCrLf
        strCuerpo = strCuerpo & "</tr>" & vbCrLf
        strCuerpo = strCuerpo & "</tbody></table>" & vbCrLf
        strCuerpo = strCuerpo & "</td></tr>" & vbCrLf
        strCuerpo = strCuerpo & "<tr><td width=" & Chr(34) & "640" & Chr(34) & " height=" & Chr(34) & "15" & Chr(34) & " class=" & Chr(34) & "w640" & Chr(34) & " bgcolor=" & Chr(34) & "#ffffff" & Chr(34) & "></td></tr>" & vbCrLf
        strCuerpo = strCuerpo & "" & vbCrLf
        strCuerpo = strCuerpo & "<tr>" & vbCrLf
        strCuerpo = strCuerpo & "<td width=" & Chr(34) & "640" & Chr(34) & " class=" & Chr(34) & "w640" & Chr(34) & ">" & vbCrLf
        ' Footer table with a left column holding the company line and two columns classed hide w0
        ' that narrow screens drop. The street-address paragraph in them is empty.
        strCuerpo = strCuerpo & "<table width=" & Chr(34) & "640" & Chr(34) & " class=" & Chr(34) & "w640" & Chr(34) & " id=" & Chr(34) & "footer" & Chr(34) & " bgcolor=" & Chr(34) & "#043948" & Chr(34) & " border=" & Chr(34) & "0" & Chr(34) & " cellspacing=" & Chr(34) & "0" & Chr(34) & " cellpadding=" & Chr(34) & "0" & Chr(34) & ">" & vbCrLf
        strCuerpo = strCuerpo & "<tbody><tr><td width=" & Chr(34) & "30" & Chr(34) & " class=" & Chr(34) & "w30" & Chr(34) & "></td><td width=" & Chr(34) & "360" & Chr(34) & " height=" & Chr(34) & "30" & Chr(34) & " class=" & Chr(34) & "w580 h0" & Chr(34) & "></td><td width=" & Chr(34) & "60" & Chr(34) & " class=" & Chr(34) & "w0" & Chr(34) & "></td><td width=" & Chr(34) & "160" & Chr(34) & " class=" & Chr(34) & "w0" & Chr(34) & "></td><td width=" & Chr(34) & "30" & Chr(34) & " class=" & Chr(34) & "w30" & Chr(34) & "></td></tr>" & vbCrLf
        strCuerpo = strCuerpo & "<tr>" & vbCrLf
        strCuerpo = strCuerpo & "<td width=" & Chr(34) & "30" & Chr(34) & " class=" & Chr(34) & "w30" & Chr(34) & "></td>" & vbCrLf
        strCuerpo = strCuerpo & "<td width=" & Chr(34) & "360" & Chr(34) & " class=" & Chr(34) & "w580" & Chr(34) & " valign=" & Chr(34) & "top" & Chr(34) & ">" & vbCrLf
        strCuerpo = strCuerpo & "<span class=" & Chr(34) & "hide" & Chr(34) & "><p align=" & Chr(34) & "left" & Chr(34) & " class=" & Chr(34) & "footer-content-left" & Chr(34) & " id=" & Chr(34) & "permission-reminder" & Chr(34) & "><span></span></p></span>" & vbCrLf
        strCuerpo = strCuerpo & "<p align=" & Chr(34) & "left" & Chr(34) & " class=" & Chr(34) & "footer-content-left" & Chr(34) & ">" & vbCrLf
        strCuerpo = strCuerpo & "<preferences lang=" & Chr(34) & "es-ES" & Chr(34) & ">FenriBex POS Desarrollos, S.A. de C.V.</preferences> | <unsubscribe></unsubscribe></p>" & vbCrLf
        strCuerpo = strCuerpo & "</td>" & vbCrLf
        strCuerpo = strCuerpo & "<td width=" & Chr(34) & "60" & Chr(34) & " class=" & Chr(34) & "hide w0" & Chr(34) & "></td>" & vbCrLf
        strCuerpo = strCuerpo & "<td width=" & Chr(34) & "160" & Chr(34) & " class=" & Chr(34) & "hide w0" & Chr(34) & " valign=" & Chr(34) & "top" & Chr(34) & ">" & vbCrLf
        strCuerpo = strCuerpo & "<p align=" & Chr(34) & "right" & Chr(34) & " class=" & Chr(34) & "footer-content-right" & Chr(34) & " id=" & Chr(34) & "street-address" & Chr(34) & "><span></span></p>" & vbCrLf
        strCuerpo = strCuerpo & "</td>" & vbCrLf
        strCuerpo = strCuerpo & "<td width=" & Chr(34) & "30" & Chr(34) & " class=" & Chr(34) & "w30" & Chr(34) & "></td>" & vbCrLf
        strCuerpo = strCuerpo & "</tr>" & vbCrLf
        strCuerpo = strCuerpo & "<tr><td width=" & Chr(34) & "30" & Chr(34) & " class=" & Chr(34) & "w30" & Chr(34) & "></td><td width=" & Chr(34) & "360" & Chr(34) & " height=" & Chr(34) & "15" & Chr(34) & " class=" & Chr(34) & "w580 h0" & Chr(34) & "></td><td width=" & Chr(34) & "60" & Chr(34) & " class=" & Chr(34) & "w0" & Chr(34) & "></td><td width=" & Chr(34) & "160" & Chr(34) & " class=" & Chr(34) & "w0" & Chr(34) & "></td><td width=" & Chr(34) & "30" & Chr(34) & " class=" & Chr(34) & "w30" & Chr(34) & "></td></tr>" & vbCrLf
        strCuerpo = strCuerpo & "</tbody></table>" & vbCrLf
        strCuerpo = strCuerpo & "</td>" & vbCrLf
        strCuerpo = strCuerpo & "</tr>" & vbCrLf
        strCuerpo = strCuerpo & "<tr><td width=" & Chr(34) & "640" & Chr(34) & " height=" & Chr(34) & "60" & Chr(34) & " class=" & Chr(34) & "w640" & Chr(34) & "></td></tr>" & vbCrLf
        strCuerpo = strCuerpo & "</tbody></table>" & vbCrLf
        strCuerpo = strCuerpo & "</td>" & vbCrLf
        strCuerpo = strCuerpo & vbTab & "</tr>" & vbCrLf
        strCuerpo = strCuerpo & "</tbody></table></body></html>"
        ' Replace swaps every occurrence of the anchor text, both href and label, for the
        ' self-invoicing URL. It carries two query values: rfc, the trimmed and upper-cased
        ' rfcazure from cfd_datos row 0, and cuid, the parsed guid. For example, " ab12 " gives
        ' rfc=AB12. Neither value is URL-encoded.
        strCuerpo = Replace(strCuerpo, "AQUI VA EL LINK", "https://cydaro.posvendor.example/autofactura.aspx?rfc=" & dtCfdDatos.Rows(0)("rfcazure").ToString().Trim().ToUpper() & "&cuid=" & sGUID)

        ' enviaCorreo must return exactly "Ok." for success, and any other text counts as failure.
        ' The trimmed recipient is passed as both the second and the third argument.
        If SQLCloud.enviaCorreo(dr("EMPRESA"), txtReceptor.Text.Trim, txtReceptor.Text.Trim, "Link para autofactura", strCuerpo, True, "", "") <> "Ok." Then
            ' Messages are shown by running the stored MENSAJE script with a ?Mensaje= string, the
            ' same ?name=value shape ObtieneParametro parses. Its return value is not checked.
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=No se pudo enviar el correo electrónico, inténtelo nuevamente", Nothing)
            btnAceptar.Enabled = True
        Else
            ' The address is saved only after a successful send and before closing, so the next
            ' load offers it among the suggestions.
            GuardaCorreo(txtReceptor.Text.Trim)
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=Correo enviado correctamente", Nothing)
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Records an address in correosRecientes after a successful send. An address already present
    ''' is moved to orden 1 by ActualizaCorreos. A new one is appended with orden equal to the
    ''' current count plus one, so with 3 saved it gets 4 and sorts last among saved addresses.
    ''' </summary>
    Private Sub GuardaCorreo(strCorreo As String)
        Dim dtGuardados As DataTable
        ' Doubling single quotes lets the address sit inside the SQL string literals below.
        ' ActualizaCorreos receives the raw address and escapes it itself.
        Dim sCorreoSQL As String = Replace(strCorreo, "'", "''")
        dtGuardados = gf.SQLTable("SELECT correo FROM correosRecientes WHERE correo = '" & sCorreoSQL & "'", ConnectionString)
        If dtGuardados.Rows.Count > 0 Then
            ActualizaCorreos(strCorreo)
            Exit Sub
        End If

        ' Makes up to four insert attempts, stopping at the first "Ok.". CuantosCorreos is re-read
        ' for each attempt, so orden reflects the count at that moment. The last attempt's result
        ' is ignored.
        If gf.ExecSQL("INSERT INTO correosRecientes (orden, correo) VALUES (" & CuantosCorreos() + 1 & ", '" & sCorreoSQL & "')", ConnectionString) <> "Ok." Then
            If gf.ExecSQL("INSERT INTO correosRecientes (orden, correo) VALUES (" & CuantosCorreos() + 1 & ", '" & sCorreoSQL & "')", ConnectionString) <> "Ok." Then
                If gf.ExecSQL("INSERT INTO correosRecientes (orden, correo) VALUES (" & CuantosCorreos() + 1 & ", '" & sCorreoSQL & "')", ConnectionString) <> "Ok." Then
                    gf.ExecSQL("INSERT INTO correosRecientes (orden, correo) VALUES (" & CuantosCorreos() + 1 & ", '" & sCorreoSQL & "')", ConnectionString)
                End If
            End If
        End If

        dtGuardados = Nothing
    End Sub

    ''' <summary>
    ''' Moves an existing address to the front of the recents list and renumbers every other saved
    ''' address behind it. The others keep their previous relative order and any gaps close. For
    ''' example, a=1, b=2, c=5 with c reused gives c=1, a=2, b=3.
    ''' </summary>
    Private Sub ActualizaCorreos(strCorreo As String)
        Dim dtGuardados As DataTable
        Dim I As Integer
        Dim sCorreoSQL As String = Replace(strCorreo, "'", "''")

        ' The other addresses are read in their current orden before any update. The chosen
        ' address is excluded from this list, so the loop below never renumbers it.
        dtGuardados = gf.SQLTable("SELECT correo FROM correosRecientes WHERE correo <> '" & sCorreoSQL & "' ORDER BY orden", ConnectionString)

        ' Makes up to three attempts to set the chosen address to orden 1. The third attempt's
        ' result is ignored, as are the final attempts inside the loop.
        If gf.ExecSQL("UPDATE correosRecientes SET orden = 1 WHERE correo = '" & sCorreoSQL & "'", ConnectionString) <> "Ok." Then
            If gf.ExecSQL("UPDATE correosRecientes SET orden = 1 WHERE correo = '" & sCorreoSQL & "'", ConnectionString) <> "Ok." Then
                gf.ExecSQL("UPDATE correosRecientes SET orden = 1 WHERE correo = '" & sCorreoSQL & "'", ConnectionString)
            End If
        End If

        For I = 0 To dtGuardados.Rows.Count - 1
            Dim sGuardadoSQL As String = Replace(dtGuardados.Rows(I)("correo").ToString, "'", "''")
            If gf.ExecSQL("UPDATE correosRecientes SET orden = " & I + 2 & " WHERE correo = '" & sGuardadoSQL & "'", ConnectionString) <> "Ok." Then
                If gf.ExecSQL("UPDATE correosRecientes SET orden = " & I + 2 & " WHERE correo = '" & sGuardadoSQL & "'", ConnectionString) <> "Ok." Then
                    gf.ExecSQL("UPDATE correosRecientes SET orden = " & I + 2 & " WHERE correo = '" & sGuardadoSQL & "'", ConnectionString)
                End If
            End If
        Next

        dtGuardados = Nothing
    End Sub

    ''' <summary>
    ''' Counts rows of correosRecientes with a non-null correo. COUNT without GROUP BY always
    ''' returns one row, so Rows(0) exists and an empty table gives 0. The result numbers newly
    ''' saved addresses and offsets client rows in AutoCompletar.
    ''' </summary>
    Private Function CuantosCorreos() As Integer
        Dim dtCorreos As DataTable
        Dim iCorreos As Integer = 0

        dtCorreos = gf.SQLTable("SELECT COUNT(correo) As 'numero' FROM correosRecientes", ConnectionString)
        iCorreos = Convert.ToInt32(dtCorreos.Rows(0)("numero").ToString())

        dtCorreos = Nothing

        Return iCorreos
    End Function

    ''' <summary>
    ''' Also reached by Escape, because Load sets this button as the form's CancelButton.
    ''' </summary>
    Private Sub btnSalir_Click(sender As Object, e As EventArgs) Handles btnSalir.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Closes the form the same way btnSalir does.
    ''' </summary>
    Private Sub mnuCancelar_Click(sender As Object, e As EventArgs) Handles mnuCancelar.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Finds a value in MyParameters by name, ignoring case. It returns the text between that
    ''' name's '=' and the next '?' or the end, and "" when the name is absent. Trace for Estacion
    ''' in ?Usuario=ana?Estacion=5: Usuario does not match, so the text is cut to ?Estacion=5, the
    ''' name then matches, and 5 is returned.
    ''' </summary>
    Public Function ObtieneParametro(ByVal strParametro As String) As String
        Dim iParam As Integer
        Dim iValue As Integer
        Dim strValor As String
        Dim buscaParametros As Boolean

        Dim strTemporal As String = MyParameters
        buscaParametros = True

        ' In VB string comparison Nothing equals "", so an unset field also returns here.
        If MyParameters = "" Then
            Return ""
        End If

        While buscaParametros = True
            ' IndexOf gives 0-based positions while Mid is 1-based, which is where the +1 and +2
            ' offsets below come from.
            iParam = strTemporal.IndexOf("?")
            iValue = strTemporal.IndexOf("=")

            If (iParam >= 0 And iValue >= 0) Then
                ' Takes the name between '?' and '='. Length iValue - 1 is exact only when '?' is
                ' at position 0: for ?Usuario=ana, Mid(s, 2, 7) gives Usuario.
                strValor = Mid(strTemporal, iParam + 2, iValue - 1)

                If UCase(strValor) = UCase(strParametro) Then
                    buscaParametros = False
                    ' iValue + 2 is the 1-based position just after '=', so the kept text starts
                    ' at the value. The value then ends before the next '?', so a value containing
                    ' '=' is kept whole.
                    iParam = iValue + 2
                    strTemporal = Mid(strTemporal, iParam)

                    iValue = strTemporal.IndexOf("?")

                    If iValue >= 0 Then
                        strTemporal = Mid(strTemporal, 1, iValue)
                    End If
                Else
                    ' On no match, everything through this '=' is dropped. The skipped value must
                    ' not contain '?', or its tail would be read as the next name.
                    strTemporal = Mid(strTemporal, iValue + 2)
                    iParam = strTemporal.IndexOf("?")
                    iValue = strTemporal.IndexOf("=")

                    If ((iParam >= 0 And iValue >= 0)) Then
                        ' Mid at iParam + 1 starts on the '?' itself, so the next pass again finds
                        ' '?' at position 0 and the name length stays exact.
                        strTemporal = Mid(strTemporal, iParam + 1)
                    Else
                        ' No further ?name= pair remains, so the search ends and "" is returned.
                        buscaParametros = False
                        strTemporal = ""
                    End If
                End If
            Else
                ' The text has no '?' or no '=', so nothing can match and "" is returned.
                buscaParametros = False
                strTemporal = ""
            End If
        End While

        ' After a match this holds only the value, and otherwise it holds "".
        Return strTemporal
    End Function

    ''' <summary>
    ''' Runs a script stored in formatosdelta under the name Procedimiento through
    ''' SQLCloudTools.RunAssembly and returns the script's return value. It returns "" when no row
    ''' has that name, and error text when anything throws. The MyParameters parameter hides the
    ''' form field of the same name, so the caller's text, not the form's parameters, reaches the
    ''' script.
    ''' </summary>
    Function EjecutaNetScript _
        (
            ByVal Procedimiento As String,
            ByVal Referencias As String,
            ByVal Uid As String,
            ByVal Estacion As String,
            ByVal CompileOnMemory As Boolean,
            ByVal MyParameters As String,
            Optional ByVal NetObject As Object = Nothing
        ) As String

        Dim _dtCodigo As DataTable
        Dim cloudTools As SQLCloudTools

        Try
            cloudTools = New SQLCloudV24.SQLCloudTools
            ' The name is quote-escaped for the literal. The lookup uses scriptsConnectionString,
            ' while the script later receives ConnectionString as well.
            _dtCodigo = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Replace(Procedimiento, "'", "''") & "'", scriptsConnectionString)

            If _dtCodigo Is Nothing OrElse _dtCodigo.Rows.Count = 0 Then Return ""

            ' Joins the caller's references and the stored ones with ';', the caller's first.
            ' {app} in the stored list becomes AppPath, so {app}\x.dll with AppPath C:\pos becomes
            ' C:\pos\x.dll.
            If Referencias <> "" Then
                Referencias = Referencias & ";" & Replace(_dtCodigo.Rows(0)("referencias").ToString(), "{app}", AppPath)
            Else
                Referencias = "" & Replace(_dtCodigo.Rows(0)("referencias").ToString(), "{app}", AppPath)
            End If

            ' RunAssembly's own return text only goes to the console. The value handed back to
            ' callers comes from getReturnValue afterwards, so these two calls must stay in this
            ' order.
            Console.WriteLine(cloudTools.RunAssembly(
                            _dtCodigo.Rows(0)("codigo").ToString(),
                            Procedimiento,
                            _dtCodigo.Rows(0)("usufecha").ToString(),
                            Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, Nothing, "", scriptsConnectionString))

            Return cloudTools.getReturnValue()
        Catch ex As Exception
            ' Any exception, including one from creating SQLCloudTools, becomes returned text
            ' starting "Error: " instead of propagating. Callers that ignore the return, as
            ' btnAceptar_Click does, show nothing.
            Return "Error: " & ex.Message & vbCrLf & vbCrLf & "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try

    End Function

End Class
