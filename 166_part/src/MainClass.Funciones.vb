Imports System.IO
Imports System.Data.SqlClient

''' <summary>
''' The helpers the table form calls and its other files do not hold: reading the caller's
''' parameters, running other scripts by name, the next number of a sequence, the log, the waiter's
''' password check and the two layouts it prints with.
''' </summary>
Partial Public Class MainClass
    Inherits System.Windows.Forms.Form

    ''' <summary>A value as trimmed text, "" for Nothing or DBNull.</summary>
    Private Function cNull(ByVal dato As Object) As String
        Try
            cNull = dato.ToString.Trim
        Catch
            cNull = ""
        End Try
    End Function

    ''' <summary>
    ''' A value of MyParameters, written "?Name=value?Name=value"; names match without case, and an
    ''' empty string or an unknown name gives "".
    ''' </summary>
    Public Function ObtieneParametro(ByVal strParametro As String) As String
        Dim nPos1, nPos2 As Integer
        Dim st As String = MyParameters
        Dim bConti As Boolean = True

        If MyParameters = "" Then Return ""

        Do While bConti
            nPos1 = st.IndexOf("?")
            nPos2 = st.IndexOf("=")
            If nPos1 >= 0 And nPos2 >= 0 Then
                If UCase(Mid(st, nPos1 + 2, nPos2 - 1)) = UCase(strParametro) Then
                    bConti = False
                    st = Mid(st, nPos2 + 2)
                    nPos1 = st.IndexOf("?")
                    If nPos1 >= 0 Then st = Mid(st, 1, nPos1)
                Else
                    st = Mid(st, nPos2 + 2)
                    nPos1 = st.IndexOf("?")
                    nPos2 = st.IndexOf("=")
                    If nPos1 >= 0 And nPos2 >= 0 Then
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
        Return param Is Nothing OrElse param = ""
    End Function

    ''' <summary>The leading whole number of a value, 0 where it holds none.</summary>
    Public Function Val3(ByVal s As Object) As Integer
        Try
            Return Integer.Parse(CStr(Val(s)))
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>The next number of sDato in consec (1 the first time); 0 when none could be issued.</summary>
    Public Function TraeSiguiente(ByVal sDato As String) As Integer
        Try
            Using cn As New SqlConnection(ConnectionString)
                cn.Open()
                Dim cmd As New SqlCommand("SELECT consec FROM consec WHERE dato = @dato", cn)
                cmd.Parameters.AddWithValue("@dato", sDato)
                Dim actual As Object = cmd.ExecuteScalar()
                Dim nuevo As Integer = 1
                If actual Is Nothing OrElse IsDBNull(actual) Then
                    cmd.CommandText = "INSERT INTO consec (consec, dato) VALUES (@consec, @dato)"
                Else
                    nuevo = CInt(actual) + 1
                    cmd.CommandText = "UPDATE consec SET consec = @consec WHERE dato = @dato"
                End If
                cmd.Parameters.AddWithValue("@consec", nuevo)
                cmd.ExecuteNonQuery()
                Return nuevo
            End Using
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>The text padded with spaces on the right to longitud; a longer text is kept whole.</summary>
    Public Function PadR(ByVal cadena As String, ByVal longitud As Integer) As String
        If Len(cadena) >= longitud Then Return cadena
        Return cadena.PadRight(longitud)
    End Function

    ''' <summary>The inverse of the shift usuarios.clave is stored with (as Encrypta of the users' scripts).</summary>
    Function Decrypta(ByVal cTexto As String, ByVal nLlave As Integer) As String
        Dim nX As Long, nDesp As Long
        Dim cNvo As String = ""
        nDesp = ((nLlave / 256) * 4)
        For nX = 1 To cTexto.Trim.Length
            cNvo = cNvo & Chr(Asc(Mid(cTexto, nX, 1)) - nDesp)
        Next
        Return cNvo
    End Function

    ''' <summary>The layout of the kitchen and cancellation tickets, held with the program's layouts.</summary>
    Public Function reportDesign() As String
        Return File.ReadAllText(AppPath & "/mrt/Comanda.mrt")
    End Function

    ''' <summary>The layout of the pending sale's ticket, held with the program's layouts.</summary>
    Public Function ventasPendientes() As String
        Return File.ReadAllText(AppPath & "/mrt/VentaPendienteMesa.mrt")
    End Function

    Private Sub MyMessage(ByVal mensaje As String)
        EjecutaNetScript("MENSAJE", "", Uid, Estacion, True, "?Mensaje=" & mensaje & "?Imagen=1?Titulo=FenriBex POS", Nothing)
    End Sub

    ''' <summary>Runs the script stored in formatosdelta under Procedimiento and answers its ReturnValue:
    ''' "" when there is no such script, "Error: ..." when it cannot be run.</summary>
    Public Function EjecutaNetScript(ByVal Procedimiento As String, ByVal Referencias As String, ByVal Uid As String, ByVal Estacion As String, ByVal CompileOnMemory As Boolean, ByVal MyParameters As String, Optional ByVal NetObject As Object = Nothing) As String
        Try
            Dim herramientas As New SQLCloudV24.SQLCloudTools
            Dim dt As DataTable = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Replace(Procedimiento, "'", "''") & "'", scriptsConnectionString)
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return ""
            If Referencias <> "" Then
                Referencias = Referencias & ";" & Replace(dt.Rows(0)("referencias").ToString, "{app}", AppPath)
            Else
                Referencias = "" & Replace(dt.Rows(0)("referencias").ToString, "{app}", AppPath)
            End If
            Console.WriteLine(herramientas.RunAssembly(dt.Rows(0)("codigo").ToString, Procedimiento, CDate(dt.Rows(0)("usufecha").ToString), Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, Nothing, "", scriptsConnectionString))
            Return herramientas.getReturnValue()
        Catch ex As Exception
            Return "Error: " & ex.Message & vbNewLine & vbNewLine & "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try
    End Function

    ''' <summary>Appends to the day's log, AppPath\Log MESAS(yyyyMMdd).txt; a failed write is ignored.</summary>
    Public Sub logErrorFile(ByVal sData As String)
        sData &= vbNewLine
        Try
            File.AppendAllText(String.Format("{0}\Log MESAS{1:yyyyMMdd}.txt", AppPath, Now), Now.ToString & " --- " & sData)
        Catch
        End Try
        Console.Write(sData)
    End Sub
End Class
