''' <summary>
''' Shows a message or a yes/no question as a modal form, then reads its result flag, disposes the
''' form and returns the flag, which is True only when the confirm button closed it.
''' </summary>
Public Class FenriBexDialogs

    Function Question(ByVal message As String, ByVal user As String, ByVal AppPathTemp As String) As Boolean
        Dim frmQ As New frmQuestion(message, user, AppPathTemp)
        frmQ.ShowQuestion()
        Dim result As Boolean = frmQ.result
        frmQ.Dispose()
        Return result
    End Function

    'Se usa para presentar solo mensajes.
    Function ShowMessage(ByVal message As String, ByVal user As String, ByVal AppPathTemp As String) As Boolean
        Dim frmQ As New frmDialog(message, user, AppPathTemp)
        frmQ.ShowMessage()
        Dim result As Boolean = frmQ.result
        frmQ.Dispose()
        Return result
    End Function
End Class
