' Helper routines for the form: trimming and padding strings, reading a "?name=value?name=value"
' parameter string, counting substrings, taking the next number from a per-key counter table,
' running scripts stored in the database, and appending to a daily log. ObtieneParametro reads the
' class field MyParameters. MyMessage builds a parameter string in that same format and hands it
' to EjecutaNetScript. The database calls depend on the class's ConnectionString,
' scriptsConnectionString and AppPath.
Imports System.Data.SqlClient
Imports SQLCloudV24
Imports System.IO
Imports System.Drawing.Printing

Partial Public Class MainClass : Inherits System.Windows.Forms.Form

    Private Function cNull(ByVal dato As String) As String

        Try
            ' Calling Trim on a Nothing string throws, so the Catch turns Nothing into "".
            cNull = dato.Trim
        Catch
            cNull = ""
        End Try

    End Function
    Public Function ObtieneParametro(ByVal strParametro As String) As String

        Dim nPos1, nPos2 As Integer
        Dim strParam As String
        Dim st As String = MyParameters
        Dim bConti As Boolean = True

        If MyParameters = "" Then
            Return ""
        End If


        'hay uno o varios parametros
        Do While bConti
            ' Each pass looks at the first "?" and first "=". For "?a=1?b=2" and "b": "a" does not
            ' match, so st becomes "1?b=2" and then "?b=2". On the next pass "b" matches, st
            ' becomes "2", and "2" is returned.
            nPos1 = st.IndexOf("?")
            nPos2 = st.IndexOf("=")

            If (nPos1 >= 0) And (nPos2 >= 0) Then
                'hay un valor
                strParam = Mid(st, nPos1 + 2, nPos2 - 1)
                ' Names match regardless of case. A missing name, or a string with no "?" or "=",
                ' ends the loop with "".
                If UCase(strParam) = UCase(strParametro) Then
                    'encontro el parametro
                    bConti = False
                    nPos1 = nPos2 + 2
                    st = Mid(st, nPos1)
                    nPos1 = st.IndexOf("?")
                    ' The value ends at the next "?", or at the end of the string if there is
                    ' none.
                    If nPos1 >= 0 Then
                        'hay otro posterior
                        st = Mid(st, 1, nPos1)
                    End If
                Else
                    'brinca al siguiente parámetro
                    st = Mid(st, nPos2 + 2)
                    nPos1 = st.IndexOf("?")
                    nPos2 = st.IndexOf("=")
                    If (nPos1 >= 0) And (nPos2 >= 0) Then
                        'hay otro posterior
                        st = Mid(st, nPos1 + 1)
                    Else
                        bConti = False
                        st = ""
                    End If
                End If
            Else
                bConti = False
                st = ""
            End If

        Loop
        Return st

    End Function
    Public Function clEmpty(ByVal param As String) As Boolean
        ' In VB a Nothing string compares equal to "", so both tests accept the same values.
        clEmpty = (param = Nothing) Or (param = "")
    End Function
    Public Function clAt(ByVal delimiter As String, ByVal text As String) As Long

        Dim i, npos As Long
        clAt = 0
        npos = 1
        ' This counts occurrences rather than finding a position, and overlapping matches count
        ' too: "aa" in "aaa" gives 2. Empty text gives 0.
        For i = npos To Len(text)
            If Mid(text, CInt(i), Len(delimiter)) = delimiter Then clAt += 1
        Next i

    End Function
    Public Function Val3(ByVal s As Object) As Integer

        Try
            ' Val reads the leading number. If Integer.Parse then rejects it, for example a
            ' fractional or out-of-range result, a message box is shown and 0 is returned.
            Val3 = Integer.Parse(CStr(Val(s)))
        Catch ex As Exception
            MsgBox(ex.ToString)
            Val3 = 0
        End Try

    End Function
    Public Function TraeSiguiente(ByVal sDato As String) As Integer

        Dim gNuevo As Integer = 0

        Try
            Using cnAdmin As New SqlClient.SqlConnection(ConnectionString)
            Dim cmdAdmin As New SqlClient.SqlCommand
            cnAdmin.Open()
            cmdAdmin = cnAdmin.CreateCommand
            cmdAdmin.Transaction = cnAdmin.BeginTransaction()
            ' UPDLOCK with HOLDLOCK keeps the row, or the missing-key range, locked until Commit,
            ' so concurrent callers for the same key wait for each other instead of taking the
            ' same number.
            cmdAdmin.CommandText = "SELECT consec FROM consec WITH (UPDLOCK, HOLDLOCK) " &
            "WHERE dato = @dato"
            cmdAdmin.Parameters.AddWithValue("@dato", If(sDato, ""))
            Dim drAdmin As SqlClient.SqlDataReader
            drAdmin = cmdAdmin.ExecuteReader
            If drAdmin.Read = True Then
                ' For example, a stored value of 41 returns 42 and writes 42 back.
                gNuevo = drAdmin.GetInt32(0) + 1
                drAdmin.Close()
                cmdAdmin.CommandText = "UPDATE consec SET consec = " & gNuevo & " WHERE dato = @dato"
                cmdAdmin.ExecuteNonQuery()
            Else
                drAdmin.Close()
                ' A key with no row yet starts at 1.
                cmdAdmin.CommandText = "INSERT INTO consec (consec, dato) " &
                "VALUES (" & 1 & ", " & "@dato)"
                cmdAdmin.ExecuteNonQuery()
                gNuevo = 1
            End If
            cmdAdmin.Transaction.Commit()
            cnAdmin.Close()
            End Using

            TraeSiguiente = gNuevo
        Catch ex As Exception
            ' 0 means failure; successful calls return 1 or more.
            TraeSiguiente = 0
        End Try

    End Function
    Public Function PadR(ByVal cadena As String, ByVal longitud As Integer) As String

        '###########################################################################################
        'Devuelve la cadena justificada a la derecha
        '---
        '### Sintaxis
        '	PadR(cadena, longitud)
        '
        '### Parámetros
        '   cadena     Cadena que va a justificar
        '   longitud   Longitud de la cadena a contar con espacios a la derecha
        '
        '### Ejemplo
        '   PadR("hola", 8) "hola    "
        '###########################################################################################

        If Len(cadena) >= longitud Then
            ' Strings already at or over the length come back unchanged and are never cut.
            Return cadena
        Else
            Return cadena.PadRight(longitud)
        End If

    End Function
    Private Sub MyMessage(ByVal mensaje As String)

        ' The text is not escaped, so a "?" inside mensaje would start another parameter.
        EjecutaNetScript("MENSAJE", "", Uid, Estacion, True, "?Mensaje=" & mensaje &
                         "?Imagen=1?Titulo=FenriBex POS", Nothing)

    End Sub
    Public Function EjecutaNetScript(ByVal Procedimiento As String, ByVal Referencias As String, ByVal Uid As String, ByVal Estacion As String, ByVal CompileOnMemory As Boolean, ByVal MyParameters As String, Optional ByVal NetObject As Object = Nothing) As String

        Try
            Dim ds As DataTable
            Dim SQCloudTools As SQLCloudV24.SQLCloudTools = New SQLCloudV24.SQLCloudTools

            ' Only the first row found is used. Quotes in the name are doubled for the SQL
            ' literal. An unknown script returns "".
            ds = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Replace(Procedimiento, "'", "''") & "'", scriptsConnectionString)
            If ds Is Nothing OrElse ds.Rows.Count = 0 Then Return ""

            If Referencias <> "" Then
                ' The stored references are added after the caller's, separated by ";", with {app}
                ' replaced by AppPath.
                Referencias = Referencias & ";" & Replace(ds.Rows(0).Item("referencias").ToString, "{app}", AppPath)
            Else
                Referencias = "" & Replace(ds.Rows(0).Item("referencias").ToString, "{app}", AppPath)
            End If

            ' The text RunAssembly returns only goes to the console; the caller gets
            ' getReturnValue instead.
            Console.WriteLine(SQCloudTools.RunAssembly(ds.Rows(0).Item("codigo").ToString, Procedimiento, CDate(ds.Rows(0).Item("usufecha").ToString), Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, Nothing, "", scriptsConnectionString))

            Return SQCloudTools.getReturnValue()
        Catch ex As Exception
            ' Failures come back as text starting with "Error: " rather than as an exception.
            Return "Error: " & ex.Message & vbNewLine & vbNewLine & "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try

    End Function
    Public Sub logErrorFile(ByVal sData As String)

        sData = sData & vbNewLine
        ' One file per day in AppPath, named with the date as yyyyMMdd.
        Dim logFile As Object = String.Format("{0}\Log MESAS{1:yyyyMMdd}.txt", AppPath, Now)
        Try

            'Escritura con APP
            File.AppendAllText(CStr(logFile), Now.ToString & " --- " & sData)
        Catch
        End Try
        ' The line is echoed to the console even when writing the file failed.
        Console.Write(sData)

    End Sub
    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Child components are released only on an explicit Dispose, and Finally makes sure
            ' the base form is still disposed if that throws.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
