' Reads Azure credentials from the first row of cfd_datos, signs into the cloud data service, then
' fetches "z002" inventory items in batches and logs each sku, description and stock. Main catches
' any exception and logs it to a daily file and the console.
Imports System.IO
Imports SQLCloudV24

Public Class MainClass

    ''' <summary>
    ''' Must be set before Main runs; startProcess passes it unchanged to SQLServerTools.
    ''' </summary>
    Public ConnectionString As String = ""
    Public sql As New SQLServerTools
    Public AppPath As String = ""

    Sub Main()
        Try
            startProcess()
        Catch ex As Exception
            log(ex.ToString)
        End Try
    End Sub

    Sub startProcess()
        Dim sqlcloud As New SQLCLoud ' servicio de datos de azure

        sql.SetConnection(ConnectionString)

        Dim tbCredenciales As DataTable = sql.SQLTable("SELECT * FROM cfd_datos")

        If tbCredenciales.Rows.Count = 0 Then
            Exit Sub
        End If

        sqlcloud.StartSQLCloud(tbCredenciales.Rows(0)("usuarioAzure"), tbCredenciales.Rows(0)("passwordazure"))

        If Not sqlcloud.authorizedAccess Then
            Exit Sub
        End If

        Dim idata As New existencia

        While True

            Dim items As Object = idata.getItems(sqlcloud, "", "z002")

            log("-->" & items.Count)
            For Each dat As existencia In items
                log(dat.sku & "," & dat.descripcion & "," & dat.existencia)
            Next

            ' Paging ends only when the item reader reports no continuation token; otherwise
            ' another batch is requested.
            If idata.ContinuationTocken Is Nothing Then
                Exit While
            End If

        End While

    End Sub

    Public Sub log(ByVal sData As String)
        sData = sData & vbCrLf
        Dim sNomArch As String = String.Format("{0}\Temp\WR_flujo{1:yyyyMMdd}.txt", AppPath, Now)

        Try
            ' A failed file write is ignored so the console line is still written.
            File.AppendAllText(sNomArch, Now.ToString & " --- " & sData)
        Catch
        End Try
        Console.Write(Now.ToString & " --- " & sData)

    End Sub

End Class
