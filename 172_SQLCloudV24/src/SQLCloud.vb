Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports Microsoft.WindowsAzure.Storage.CloudStorageAccount

<ComClass(SQLCloud.ClassId, SQLCloud.InterfaceId, SQLCloud.EventsId)>
Partial Public Class SQLCloud

#Region "COM GUIDs"
    ''' <summary>
    ''' These three GUIDs are the identity under which the class, its default interface and its
    ''' events are exposed through COM, so changing any of them makes existing COM registrations and
    ''' callers refer to a different component.
    ''' </summary>
    Public Const ClassId As String = "4b44a4cb-918e-4e25-b08e-97b95c5a652e"
    Public Const InterfaceId As String = "cd0e8103-2793-40f9-85c3-fd3e99e7855c"
    Public Const EventsId As String = "bcdcd9f8-8b8d-495b-8f5a-df93ac5abbbe"
#End Region

    ''' <summary>
    ''' Every builder wrapper in this class works on this one instance, so only one statement can be
    ''' under construction at a time: call Reset, then CreateInsert or CreateUpdate, then AddField
    ''' for each column, then Exec or getSQL.
    ''' </summary>
    Public sb As New SQLiteBuilder
    ''' <summary>
    ''' Filled with the rfcs RowKey during login; the web-service path of StartSQLCloud then keeps
    ''' only the text before "@", uppercased, so "abc@xyz" becomes "ABC".
    ''' </summary>
    Public cuentaCydaRo As String = ""
    ''' <summary>
    ''' Set only by almacen(), so it stays 0 until that call succeeds.
    ''' </summary>
    Private m_almacen As Integer
    Private m_usuario As String
    Private m_password As String
    Private m_rfc As String = ""
    Private m_url As String = ""
    ''' <summary>
    ''' Holds the outcome of the last call that reached the SQLiteWeb service; lastError and IsOk
    ''' read it, and it stays Nothing until the first SQL call gets past the access check.
    ''' </summary>
    Private m_result As net.solberix.mydata.SQLiteResult
    ''' <summary>
    ''' Every SQL method checks this flag before calling the service; only the StartSQLCloud methods
    ''' change it, and nothing resets it at the start of a new login.
    ''' </summary>
    Private AccessGranted As Boolean
    Public MensajeError As String
    ''' <summary>
    ''' Lowercased RFC from the user record, used to look up the licence and the rfcs entry; m_rfc
    ''' is the separate account key sent with every SQLiteWeb and pos call.
    ''' </summary>
    Private rfc As String = ""
    Private servidorAzure As String = ""
    Public AppPath As String = ""
    Public ServidorCassandra As String = ""
    Public POSServer As String = ""
    Public POSPort As Integer = 0
    Public User As String = ""
    Public grupo As String = ""
    Public permisos As String = ""

    ''' <summary>
    ''' The handler is a Shared method, so removing it before adding keeps exactly one subscription
    ''' no matter how many instances are created.
    ''' </summary>
    Public Sub New()
        RemoveHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf CurrentDomain_AssemblyResolve
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf CurrentDomain_AssemblyResolve
    End Sub

    Public Function getUrl() As String
        Return m_url
    End Function

    ''' <summary>
    ''' Tries first to load a DLL named after the requested simple name from this assembly's folder,
    ''' whatever version was asked for; failing that, it looks for an already loaded assembly with
    ''' an identical full name, and otherwise returns Nothing so the runtime reports the load
    ''' failure. For "Newtonsoft.Json, Version=…", AsmName(0) is "Newtonsoft.Json" and the probe is
    ''' "&lt;folder&gt;\Newtonsoft.Json.dll".
    ''' </summary>
    Private Shared Function CurrentDomain_AssemblyResolve(sender As Object, args As ResolveEventArgs) As Assembly
        Dim myDomain As AppDomain = CType(sender, AppDomain)
        Dim AsmName() As String = args.Name.Split(CChar(","))
        Dim runtimePath As String = System.Runtime.InteropServices.RuntimeEnvironment.GetRuntimeDirectory()
        Dim Asm As Assembly()

        If File.Exists(Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + "\" + AsmName(0) + ".dll") Then
            Return System.Reflection.Assembly.LoadFile(Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + "\" + AsmName(0) + ".dll")
        End If

        Asm = myDomain.GetAssemblies()
        For Each assem As Assembly In Asm
            If assem.FullName = args.Name Then
                Return assem
            End If
        Next
        Return Nothing


    End Function

    ''' <summary>
    ''' Reads fixed positions of a "yyyy-MM-dd" layout: year from characters 0 to 3, month from 5 to
    ''' 6, day from 8 to 9, skipping the separators; a string shorter than ten characters makes
    ''' Substring throw.
    ''' </summary>
    Private Function String2Date(ByVal sDate As String) As DateTime
        Dim year As String
        Dim month As String
        Dim day As String

        year = sDate.Substring(0, 4)
        month = sDate.Substring(5, 2)
        day = sDate.Substring(8, 2)

        Return DateSerial(CInt(Val2(year)), CInt(Val2(month)), CInt(Val2(day)))
    End Function

    ''' <summary>
    ''' Returns the GUID in its default hyphenated form, 36 characters long; the function has no
    ''' declared type, so callers receive it as an Object.
    ''' </summary>
    Public Function NewGuid()
        Return System.Guid.NewGuid.ToString()
    End Function

    Public Sub verifiLicence(ByVal guid As String, ByVal name As String)


    End Sub

    ''' <summary>
    ''' Tries the stored user record first and returns after it, using the pos web service only when
    ''' the record is not found. Success is never signalled by an exception; callers must read
    ''' authorizedAccess and MensajeError afterwards.
    ''' </summary>
    Public Sub StartSQLCloud(ByVal Usuario As String, ByVal Password As String)
        m_usuario = Usuario
        m_password = Password

        ' Cleared so that an error or server left by an earlier call on this instance does not
        ' carry over into this result.
        MensajeError = ""
        servidorAzure = ""

        Try

            Dim usuario2 As New privateusuarioscydaro(Usuario.Trim.ToUpper)
            usuario2.obtenerUsuario()
            ' Any Mensaje other than "Ok." means the record was not found, and control falls
            ' through to the web-service validation further down rather than failing here.
            If usuario2.Mensaje = "Ok." Then
                ' The stored password is trimmed but the supplied one is not, and the comparison
                ' is exact, so case and trailing spaces in the input matter.
                If Not usuario2.password.Trim = Password Then
                    MensajeError = "Error: Usuario o password erroneo"
                    Exit Sub
                End If

                If usuario2.webmi = "1" Then
                    ' le damos acceso
                    AccessWebMi = True
                Else
                    AccessWebMi = False
                End If

                If usuario2.webmiAdmin = "1" Then
                    AccessWebMiAdmin = True
                Else
                    AccessWebMiAdmin = False
                End If

                ' Access is granted before the licence check; a missing or expired licence sets it
                ' back to False before leaving.
                AccessGranted = True
                rfc = usuario2.RFC.Trim.ToLower
                m_rfc = usuario2.RowKey

                Dim accountid As String = ""
                ' Keeps the RowKey up to the first "@", uppercased, so "abc@dom" gives "ABC"; if
                ' there is no "@", or it is the first character, the whole RowKey is used
                ' unchanged and not uppercased.
                accountid = usuario2.RowKey
                If usuario2.RowKey.IndexOf("@") > 0 Then
                    Dim ind As Integer = usuario2.RowKey.IndexOf("@")
                    accountid = usuario2.RowKey.Substring(0, ind).ToUpper

                End If

                Dim lic As New licencias(accountid)
                lic.obtenerLicencia()
                If Not lic.Mensaje = "Ok." Then
                    MensajeError = lic.Mensaje
                    AccessGranted = False
                    Exit Sub
                End If


                ' Compares text against today's date written as yyyy-MM-dd, so it follows calendar
                ' order only when fechaFinDeLicencia uses the same zero-padded layout; an end date
                ' equal to today already counts as expired.
                If lic.fechaFinDeLicencia <= Now.ToString("yyyy-MM-dd") Then
                    MensajeError = "La licencia de uso de cydaro ha caducado"
                    AccessGranted = False
                    Exit Sub
                End If
                ' Set from the user record first, then replaced by the rfcs azureserver value when
                ' the rfcs lookup succeeds.
                servidorAzure = usuario2.servidorAzure
                Dim rrfc As New rfcs(rfc.Trim.ToUpper)
                rrfc.obtenerRfc()
                If rrfc.Mensaje = "Ok." Then
                    m_url = rrfc.url
                    ' Each Nothing from the rfcs record is turned into "" so later string use,
                    ' such as getUrl or IndexOf, does not meet Nothing.
                    If m_url Is Nothing Then m_url = ""
                    ServidorCassandra = rrfc.cassandra
                    If ServidorCassandra Is Nothing Then ServidorCassandra = ""
                    servidorAzure = rrfc.azureserver
                    If servidorAzure Is Nothing Then servidorAzure = ""
                    cuentaCydaRo = rrfc.RowKey
                    If cuentaCydaRo Is Nothing Then cuentaCydaRo = ""
                    POSServer = rrfc.posserver
                    If POSServer Is Nothing Then POSServer = ""
                    POSPort = Val2(rrfc.posport)
                End If
                ' The user-record path ends here, so a known user never reaches the web-service
                ' validation below.
                Exit Sub
            End If

            Dim pos As New net.azurewebsites.cydaro.pos
            Dim res As String = pos.validaUsuarioCydaRo(m_usuario, m_password)

            ' A reply starting with "Ok." carries the account key right after those three
            ' characters, so "Ok.ABC123" gives m_rfc "ABC123"; a reply shorter than three
            ' characters makes Substring throw, and the Catch turns that into MensajeError.
            If res.Substring(0, 3) = "Ok." Then
                m_rfc = res.Substring(3)
                Console.WriteLine(res)
                AccessGranted = True
            Else
                MensajeError = res
                AccessGranted = False

                Exit Sub

            End If

            ' This path does not assign rfc, so the licence and rfcs lookups use whatever rfc
            ' already holds: a value from SetrfcFacturacion or an earlier login, or "" on a fresh
            ' instance.
            Dim lic2 As New licencias(rfc.ToUpper)
            lic2.obtenerLicencia()
            If Not lic2.Mensaje = "Ok." Then
                MensajeError = lic2.Mensaje
                AccessGranted = False

                Exit Sub

            End If

            If lic2.fechaFinDeLicencia <= Now.ToString("yyyy-MM-dd") Then
                MensajeError = "La licencia de uso de cydaro ha caducado"
                AccessGranted = False

                Exit Sub

            End If
            ' Granted once the licence passes; a failed rfcs lookup below does not take access
            ' back, it only leaves the endpoint fields as they were.
            AccessGranted = True

            Dim rrfc2 As New rfcs(rfc.Trim.ToUpper)
            rrfc2.obtenerRfc()
            If rrfc2.Mensaje = "Ok." Then
                m_url = rrfc2.url
                If m_url Is Nothing Then m_url = ""
                ServidorCassandra = rrfc2.cassandra
                If ServidorCassandra Is Nothing Then ServidorCassandra = ""
                servidorAzure = rrfc2.azureserver
                If servidorAzure Is Nothing Then servidorAzure = ""
                cuentaCydaRo = rrfc2.RowKey
                POSServer = rrfc2.posserver
                If POSServer Is Nothing Then POSServer = ""
                POSPort = Val2(rrfc2.posport)
            End If

            ' Reduces the account to the part before "@", uppercased, the same way accountid is
            ' derived in the user-record path.
            If cuentaCydaRo.IndexOf("@") > 0 Then
                Dim ind As Integer = cuentaCydaRo.IndexOf("@")
                cuentaCydaRo = cuentaCydaRo.Substring(0, ind).ToUpper

            End If

        Catch ex As Exception
            ' Only the message is recorded; AccessGranted keeps whatever value it had when the
            ' exception was thrown.
            MensajeError = ex.Message


        End Try
    End Sub


    ''' <summary>
    ''' Runs the same user-record lookup as StartSQLCloud, but only after UserKey matches a fixed
    ''' key exactly. It skips the licence lookup and has no web-service fallback, so an unknown user
    ''' returns with MensajeError empty and AccessGranted unchanged.
    ''' </summary>
    Public Sub StartSQLCloud2(UserKey As String, ByVal Usuario As String, ByVal Password As String)
        m_usuario = Usuario
        m_password = Password

        MensajeError = ""
        servidorAzure = ""

        Try
            If Not UserKey = "<USER_KEY>" Then
                MensajeError = "Llave incorrecta"
                Exit Sub

            End If

            Dim usuario2 As New privateusuarioscydaro(Usuario.Trim.ToUpper)
            usuario2.obtenerUsuario()
            If usuario2.Mensaje = "Ok." Then
                If Not usuario2.password.Trim = Password Then
                    MensajeError = "Error: Usuario o password erroneo"
                    Exit Sub
                End If

                If usuario2.webmi = "1" Then
                    ' le damos acceso
                    AccessWebMi = True
                Else
                    AccessWebMi = False
                End If

                If usuario2.webmiAdmin = "1" Then
                    AccessWebMiAdmin = True
                Else
                    AccessWebMiAdmin = False
                End If

                AccessGranted = True
                rfc = usuario2.RFC.Trim.ToLower
                m_rfc = usuario2.RowKey

                Dim accountid As String = ""
                accountid = usuario2.RowKey
                If usuario2.RowKey.IndexOf("@") > 0 Then
                    Dim ind As Integer = usuario2.RowKey.IndexOf("@")
                    accountid = usuario2.RowKey.Substring(0, ind).ToUpper

                End If

                servidorAzure = usuario2.servidorAzure
                Dim rrfc As New rfcs(rfc.Trim.ToUpper)
                rrfc.obtenerRfc()
                If rrfc.Mensaje = "Ok." Then
                    m_url = rrfc.url
                    If m_url Is Nothing Then m_url = ""
                    ServidorCassandra = rrfc.cassandra
                    If ServidorCassandra Is Nothing Then ServidorCassandra = ""
                    servidorAzure = rrfc.azureserver
                    If servidorAzure Is Nothing Then servidorAzure = ""
                    cuentaCydaRo = rrfc.RowKey
                    If cuentaCydaRo Is Nothing Then cuentaCydaRo = ""
                    POSServer = rrfc.posserver
                    If POSServer Is Nothing Then POSServer = ""
                    POSPort = Val2(rrfc.posport)
                End If
                Exit Sub
            End If

        Catch ex As Exception
            MensajeError = ex.Message


        End Try
    End Sub

    ''' <summary>
    ''' Returns rfc as last set by a login through the user record or by SetrfcFacturacion.
    ''' </summary>
    Public Function rfcFacturacion() As String
        Return rfc
    End Function


    ''' <summary>
    ''' Overrides rfc, which the web-service path of StartSQLCloud then uses for its licence and
    ''' rfcs lookups; the stored value is returned.
    ''' </summary>
    Public Function SetrfcFacturacion(ByVal rfc As String) As String
        Me.rfc = rfc
        Return Me.rfc
    End Function


    Public Function getUsuario() As String
        Return m_usuario
    End Function

    Public Sub CreateInsert(ByVal TableName As String)

        sb.CreateInsert(TableName)
    End Sub

    Public Sub CreateUpdate(ByVal TableName As String, ByVal Condition As String)

        sb.CreateUpdate(TableName, Condition)
    End Sub

    Public Function CreateQuery() As String
        Return sb.CreateQuery()


    End Function

    ''' <summary>
    ''' Returns the builder's current text without rebuilding it, so CreateQuery must come first, as
    ''' it does in Exec and getSQL.
    ''' </summary>
    Public Function SQL() As String
        Return sb.SQL

    End Function

    Public Sub AddField(ByVal FieldName As String, ByVal Value As String)
        sb.AddField(FieldName, Value)
    End Sub

    Public Sub AddField(ByVal FieldName As String, ByVal Value As Double)
        sb.AddField(FieldName, Value)
    End Sub

    Public Sub AddField(ByVal FieldName As String, ByVal Value As DateTime)
        sb.AddField(FieldName, Value)
    End Sub

    ''' <summary>
    ''' Runs the query on the SQLiteWeb service with m_rfc as the account, then converts the
    ''' returned DataTable into an in-memory ADO recordset for COM clients. On denial or failure it
    ''' returns Nothing, with MensajeError holding "Denegado", the service's LastError or the full
    ''' exception text.
    ''' </summary>
    Public Function SQLSelect(ByVal SQL As String) As ADOR.Recordset

        If AccessGranted = False Then
            MensajeError = "Denegado"
            Return Nothing
        Else
            MensajeError = ""
        End If
        Try
            Dim web As New net.solberix.mydata.SQLiteWeb

            ' A new proxy is created on each call and pointed at the m_url found at login; nothing
            ' carries between calls except m_result.
            web.Url = m_url
            m_result = web.SelectSQL(m_rfc, "posuser", "<SQLITE_PASSWORD>", SQL)
            If m_result.IsOk = True Then
                Return ConvertToRecordset(m_result.Table)
            Else
                MensajeError = m_result.LastError

                Return Nothing
            End If
        Catch ex As Exception
            MensajeError = ex.ToString
            Return Nothing

        End Try
    End Function

    ''' <summary>
    ''' The same query path as SQLSelect, but it returns the DataTable unchanged and records only
    ''' ex.Message on an exception.
    ''' </summary>
    Public Function SQLSelectAsDataTable(ByVal SQL As String) As DataTable
        If AccessGranted = False Then
            MensajeError = "Denegado"
            Return Nothing
        Else
            MensajeError = ""
        End If
        Try
            Dim web As New net.solberix.mydata.SQLiteWeb

            web.Url = m_url
            m_result = web.SelectSQL(m_rfc, "posuser", "<SQLITE_PASSWORD>", SQL)
            If m_result.IsOk = True Then
                Return m_result.Table
            Else
                MensajeError = m_result.LastError

                Return Nothing
            End If
        Catch ex As Exception
            MensajeError = ex.Message
            Return Nothing

        End Try
    End Function

    ''' <summary>
    ''' Executes through ExecSQL_ID and returns the service's LastID. Because the return type is
    ''' Integer, every Return Nothing yields 0, so a 0 result means callers must check MensajeError.
    ''' </summary>
    Public Function SQLSelectId(ByVal SQL As String) As Integer
        If AccessGranted = False Then
            MensajeError = "Denegado"
            Return Nothing
        Else
            MensajeError = ""
        End If
        Try
            Dim web As New net.solberix.mydata.SQLiteWeb

            web.Url = m_url
            m_result = web.ExecSQL_ID(m_rfc, "posuser", "<SQLITE_PASSWORD>", SQL)
            If m_result.IsOk = True Then
                Return m_result.LastID
            Else
                MensajeError = m_result.LastError

                Return Nothing
            End If
        Catch ex As Exception
            MensajeError = ex.ToString
            Return Nothing

        End Try
    End Function

    Public Function errorMensaje() As String
        Return MensajeError
    End Function


    ''' <summary>
    ''' Builds the statement in the builder, then runs it through SQLExec, returning "Ok." or the
    ''' error text.
    ''' </summary>
    Public Function Exec() As String
        sb.CreateQuery()
        Return SQLExec(sb.SQL)
    End Function

    Public Function getSQL() As String
        sb.CreateQuery()
        Return sb.SQL
    End Function

    Public Sub Reset()

        sb.Reset()
    End Sub

    ''' <summary>
    ''' Returns "Ok." on success and otherwise the error text itself, so callers compare the result
    ''' with "Ok.". A denied call returns a fixed message but leaves MensajeError as it was.
    ''' </summary>
    Public Function SQLExec(ByVal SQL As String) As String

        If AccessGranted = False Then
            Return "No tiene permitido el acceso"
        Else
            MensajeError = ""
        End If

        Try

            Dim web As New net.solberix.mydata.SQLiteWeb

            web.Url = m_url

            m_result = web.ExecSQL(m_rfc, "posuser", "<SQLITE_PASSWORD>", SQL)
            If Not m_result.IsOk Then
                MensajeError = m_result.LastError
                Return MensajeError
            End If

            Return "Ok."

        Catch ex As Exception
            MensajeError = ex.ToString

            Return ex.ToString
        End Try


    End Function

    ''' <summary>
    ''' Reads m_result rather than MensajeError, so after a denied call it still reports the
    ''' previous service call's error.
    ''' </summary>
    Public Function lastError() As String
        If m_result Is Nothing Then
            Return "No se ha ejecutado ningun comando"
        Else
            Return m_result.LastError
        End If

    End Function

    Public Function getAccount() As String
        Return cuentaCydaRo
    End Function


    ''' <summary>
    ''' Reports only whether any service call has run, not whether the last one succeeded; use
    ''' lastError or MensajeError to learn about success.
    ''' </summary>
    Public Function IsOk() As String
        If m_result Is Nothing Then
            Return "No se ha ejecutado ningun comando"
        Else
            Return "Ok."
        End If
    End Function

    Public Function authorizedAccess() As Boolean
        Return AccessGranted
    End Function

    ''' <summary>
    ''' A string form of AccessGranted for COM callers, "Ok." or "NO".
    ''' </summary>
    Public Function isAuthorized() As String
        If AccessGranted Then
            Return "Ok."
        Else
            Return "NO"
        End If


    End Function
    ''' <summary>
    ''' Both flags are set only on the user-record path of the login methods and stay False
    ''' otherwise.
    ''' </summary>
    Private AccessWebMi As Boolean
    Private AccessWebMiAdmin As Boolean
    Public Function isWebmiAdmin() As Boolean
        Return AccessWebMiAdmin

    End Function
    Public Function isWebMiUser() As Boolean
        Return AccessWebMi
    End Function
    ''' <summary>
    ''' Appends one field per column, with its mapped type, MaxLength and a nullable attribute, and
    ''' opens the recordset with no source or connection so it exists only in memory. It then copies
    ''' each row by column index. A value the field rejects is swallowed, so that field keeps its
    ''' default while the rest of the row is still copied.
    ''' </summary>
    Public Shared Function ConvertToRecordset(ByVal inTable As DataTable) As ADOR.Recordset
        Dim result As ADOR.Recordset = New ADOR.Recordset
        ' Client-side cursors are what let an in-memory recordset be built this way and report
        ' RecordCount.
        result.CursorLocation = ADOR.CursorLocationEnum.adUseClient

        Dim inColumns As System.Data.DataColumnCollection = inTable.Columns

        For Each inColumn As System.Data.DataColumn In inColumns
            result.Fields.Append(inColumn.ColumnName,
                    TranslateType(inColumn.DataType),
                      inColumn.MaxLength,
                      If(inColumn.AllowDBNull, ADOR.FieldAttributeEnum.adFldIsNullable,
                                ADOR.FieldAttributeEnum.adFldUnspecified),
                      Nothing)
        Next

        result.Open(System.Reflection.Missing.Value,
                    System.Reflection.Missing.Value,
                    ADOR.CursorTypeEnum.adOpenDynamic,
                    ADOR.LockTypeEnum.adLockOptimistic, 0)

        For Each dr As DataRow In inTable.Rows
            result.AddNew(System.Reflection.Missing.Value, System.Reflection.Missing.Value)
            For columnIndex = 0 To inColumns.Count - 1
                Try
                    result.Fields(columnIndex).Value = dr(columnIndex)
                Catch ex As Exception
                End Try

            Next

        Next
        ' Moving to the first record only when rows exist prevents the error that MoveFirst raises
        ' on an empty recordset, and leaves callers positioned on row one.
        If result.RecordCount > 0 Then
            result.MoveFirst()
        End If


        Return result
    End Function

    ''' <summary>
    ''' Maps by the CLR type name; Decimal becomes adCurrency, and any type not listed, such as
    ''' String, Guid or byte arrays, falls to adVarChar. For example, System.String goes to Case
    ''' Else and becomes adVarChar.
    ''' </summary>
    Private Shared Function TranslateType(ByVal columnType As Type) As ADOR.DataTypeEnum
        Select Case columnType.UnderlyingSystemType.ToString()
            Case "System.Boolean"
                Return ADOR.DataTypeEnum.adBoolean

            Case "System.Byte"
                Return ADOR.DataTypeEnum.adUnsignedTinyInt

            Case "System.Char"
                Return ADOR.DataTypeEnum.adChar

            Case "System.DateTime"
                Return ADOR.DataTypeEnum.adDate

            Case "System.Decimal"
                Return ADOR.DataTypeEnum.adCurrency

            Case "System.Double"
                Return ADOR.DataTypeEnum.adDouble

            Case "System.Int16"
                Return ADOR.DataTypeEnum.adSmallInt

            Case "System.Int32"
                Return ADOR.DataTypeEnum.adInteger

            Case "System.Int64"
                Return ADOR.DataTypeEnum.adBigInt

            Case "System.SByte"
                Return ADOR.DataTypeEnum.adTinyInt

            Case "System.Single"
                Return ADOR.DataTypeEnum.adSingle

            Case "System.UInt16"
                Return ADOR.DataTypeEnum.adUnsignedSmallInt

            Case "System.UInt32"
                Return ADOR.DataTypeEnum.adUnsignedInt

            Case "System.UInt64"
                Return ADOR.DataTypeEnum.adUnsignedBigInt

            Case Else
                Return ADOR.DataTypeEnum.adVarChar

        End Select
    End Function

    Private m_machineId As String = ""
    Public ReadOnly Property machineId As String
        Get

            Return m_machineId
        End Get
    End Property
    Private m_machineName As String = ""
    Public ReadOnly Property machineName As String
        Get
            Return m_machineName
        End Get
    End Property
    ''' <summary>
    ''' Asks the pos service for the device record under m_rfc, splits the reply on ":" and stores
    ''' its fourth field as an integer, so "a:b:c:12" sets m_almacen to 12. A reply with fewer than
    ''' four fields, or one that is not numeric, returns "Error: " plus the raw reply and leaves
    ''' m_almacen unchanged.
    ''' </summary>
    Public Function almacen(ByVal idDispositivo As String) As String


        Dim res As String = ""
        Try
            Dim pos As New net.azurewebsites.cydaro.pos

            res = pos.obtenerDispositivo(m_rfc, idDispositivo)
            Dim pp As String() = res.Split(CChar(":"))
            m_almacen = Convert.ToInt32(pp(3))


            Return "Ok."
        Catch ex As Exception
            Return "Error: " + res
        End Try
    End Function

    Public Function recuperaAlmacen() As Integer
        Return m_almacen
    End Function


    ''' <summary>
    ''' Passes the credentials straight to the pos service and does not touch AccessGranted, m_rfc
    ''' or any other state of this instance.
    ''' </summary>
    Public Function validaUsuarioCydaRo(ByVal Usaurio As String, ByVal Password As String) As String
        ' Recupera el rfc del usuario para poder guardar switchs en el almacenamiento de sqlcloud
        Dim pos As New net.azurewebsites.cydaro.pos
        Return pos.validaUsuarioCydaRo(Usaurio, Password)


    End Function


    ''' <summary>
    ''' Starts meeditor.exe from this assembly's folder without waiting for it, always passing seven
    ''' quoted arguments with both connection strings converted by SQLNetConnection. When
    ''' scriptsConnection is empty, the main connection string is sent in both positions.
    ''' </summary>
    Public Sub iniciaEditor(ByVal Formato As String, ByVal Uid As String, ByVal Estacion As String, ByVal AppPath As String, ByVal Referencias As String, ByVal ConnectionString As String, Optional ByVal scriptsConnection As String = "")


        Dim sct As New SQLCloudTools


        Dim args As String
        If Not String.IsNullOrEmpty(scriptsConnection) Then
            args = "'" + Formato + "' '" + Uid + "' '" + Estacion + "' '" + AppPath + "' '" + Referencias + "' '" + sct.SQLNetConnection(ConnectionString) + "' '" + sct.SQLNetConnection(scriptsConnection) + "'"
        Else
            args = "'" + Formato + "' '" + Uid + "' '" + Estacion + "' '" + AppPath + "' '" + Referencias + "' '" + sct.SQLNetConnection(ConnectionString) + "' '" + sct.SQLNetConnection(ConnectionString) + "'"
        End If

        ' Single quotes become double quotes so that each value reaches the editor as one
        ' argument; a single quote inside any value is converted as well.
        args = args.Replace("'", Chr(34))
        Dim startInfo As New ProcessStartInfo()
        startInfo.FileName = IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + "\meeditor.exe"
        startInfo.Arguments = args
        startInfo.UseShellExecute = False
        startInfo.RedirectStandardOutput = False
        startInfo.CreateNoWindow = False
        Process.Start(startInfo)

    End Sub

    ''' <summary>
    ''' Writes the settings to netscript.json beside this assembly, replacing any earlier file, then
    ''' runs netscript.exe with script as its arguments and blocks until it exits. The file is
    ''' written before the process starts so the child can read it. Calls made at the same time
    ''' share that one file, and "Ok." is returned whatever the exit code.
    ''' </summary>
    Public Function RunNetScript(ByVal script As String, ByVal Uid As String, ByVal Estacion As String, ByVal AppPath As String, ByVal Referencias As String, ByVal ConnectionString As String, ByVal scriptsConnectionString As String, ByVal parameters As String) As String


        ' 1.- Genera un json
        ' 2.- Lanza el programa
        Dim sct As New SQLCloudTools

        Try


            Dim sb As New StringBuilder
            Dim dict As New Dictionary(Of String, String)
            dict.Add("Uid", Uid)
            dict.Add("Estacion", Estacion)
            dict.Add("AppPath", AppPath)
            dict.Add("Referencias", Referencias)
            dict.Add("ConnectionString", sct.SQLNetConnection(ConnectionString))
            dict.Add("scriptsConnectionString", sct.SQLNetConnection(scriptsConnectionString))
            dict.Add("Parameters", parameters)
            IO.File.WriteAllText(Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + "\netscript.json", Newtonsoft.Json.JsonConvert.SerializeObject(dict))

            Dim startInfo As New ProcessStartInfo()
            startInfo.FileName = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + "\netscript.exe"
            startInfo.Arguments = script
            startInfo.UseShellExecute = False
            startInfo.RedirectStandardOutput = False
            startInfo.CreateNoWindow = False
            Dim proceso As Process = Process.Start(startInfo)
            proceso.WaitForExit()
            Return "Ok."
        Catch ex As Exception
            Return "Error: " + ex.ToString
        End Try


    End Function

    ''' <summary>
    ''' Uses the rfc passed in rather than m_rfc, so it does not depend on a login on this instance.
    ''' </summary>
    Public Function insertaDispositivo(ByVal rfc As String, ByVal Concentrador As String, ByVal Nombre As String, ByVal Tipo As String, ByVal almacen As String, ByVal Descuento As String, ByVal SQlString As String) As String
        Dim pos As New net.azurewebsites.cydaro.pos

        Return pos.insertaDispositivos(rfc, Concentrador, Nombre, Tipo, almacen, Descuento, SQlString)
    End Function


    ''' <summary>
    ''' Logs in on a separate SQLCloud with the supplied credentials, independent of this instance's
    ''' session, and builds the dispositivo2 on that session. An empty id is replaced with a new
    ''' lowercase GUID. "Ok." is returned whenever insertOrUpdate returns without throwing.
    ''' </summary>
    Public Function insertarDispositivo2(usuario As String, password As String, iddispositivo As String, giro As String, nombrecomercial As String, direccion1 As String, latitud As String, longitud As String, correo As String, telefono As String, codigopostal As String) As String
        Try
            Dim accesodispositivo As New SQLCloud
            accesodispositivo.StartSQLCloud(usuario, password)

            If Not accesodispositivo.authorizedAccess Then
                Return "No se pudo autorizar acceso a la nube"
            End If
            If String.IsNullOrEmpty(iddispositivo) Then
                iddispositivo = System.Guid.NewGuid.ToString().Trim.ToLower()
            End If

            Dim dispositivo As New dispositivo2(accesodispositivo, iddispositivo)
            dispositivo.giro = giro
            dispositivo.nombrecomercial = nombrecomercial
            dispositivo.direccion1 = direccion1
            dispositivo.latitud = latitud
            dispositivo.longitud = longitud
            dispositivo.correo = correo
            dispositivo.telefono = telefono
            dispositivo.codigopostal = codigopostal
            dispositivo.direccion1 = direccion1
            dispositivo.correo = correo

            dispositivo.insertOrUpdate()
            Return "Ok."
        Catch ex As Exception
            Return "Error: " + ex.ToString
        End Try

    End Function

    ''' <summary>
    ''' Passes the rfc given by the caller straight to the pos service, with no access check.
    ''' </summary>
    Public Function obtenerDispostivo(ByVal rfc As String, ByVal dispositivo As String) As String
        Dim pos As New net.azurewebsites.cydaro.pos

        Return pos.obtenerDispositivo(rfc, dispositivo)
    End Function


    ''' <summary>
    ''' Reads the whole file into memory and sends its bytes under "formatos", keyed by the file
    ''' name without its folder; a missing file ends in "Error:" followed by the exception text.
    ''' </summary>
    Public Function salvaformato(fileName As Object) As String
        Try
            Dim pos As New net.azurewebsites.cydaro.pos

            Return pos.insertarBytes("formatos", Path.GetFileName(fileName), File.ReadAllBytes(fileName))
        Catch ex As Exception
            Return "Error:" + ex.ToString
        End Try
    End Function

End Class
