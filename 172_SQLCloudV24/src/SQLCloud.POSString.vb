Partial Public Class SQLCloud

    ''' <summary>
    ''' Returns the AzureStorageConnectionString setting whatever key is passed.
    ''' </summary>
    Private Function getAzure(key As String) As String
        Return My.Settings.AzureStorageConnectionString
    End Function

    Partial Private Class POS
        Public Function insertarPOSString(container As String, file As String, xml As String) As String
            Try
                Dim st As New storageTool(container)
                ' The blob name is lowercased here but not in obtienePOSString, so readers must
                ' lowercase it themselves, as insertPOSString and getPOSString both do.
                st.upload(file.ToLower, xml)
                Return "Ok."
            Catch ex As Exception
                ' Failures come back as text starting with "Error: " instead of an exception, so
                ' callers test that prefix.
                Return "Error: " & ex.ToString
            End Try
        End Function

        Public Function obtienePOSString(container As String, file As String) As String
            Try
                Dim st As New storageTool(container)
                Return st.downloadString(file)
            Catch ex As Exception
                Return "Error: " & ex.ToString
            End Try
        End Function
    End Class

End Class
