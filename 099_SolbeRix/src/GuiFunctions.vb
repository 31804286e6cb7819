' Writes a timestamped, colored line to a RichTextBox and appends the same line to a daily log
' file in the given folder.
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.IO
Imports Microsoft.VisualBasic
Public Class GuiFunctions

    Public Shared Sub sendMessage(ByVal t As RichTextBox, ByVal user As String, ByVal message As String, ByVal Path As String, ByVal Color As Color)
        ' The "@@clear" command empties the box and writes nothing to the log.
        If message = "@@clear" Then
            t.Text = ""
            Exit Sub
        Else
            Dim c = t.ForeColor
            Dim textorespuesta As String
            Dim nombrearchivo As Object
            t.SelectionColor = Color
            textorespuesta = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & "-" & user & " pos->>" & message & vbCrLf
            t.AppendText(textorespuesta)
            t.SelectionStart = t.Text.Length
            t.ScrollToCaret()
            t.ForeColor = c
            ' Builds the file name from the folder and today's yyyyMMdd digits, so each day gets
            ' its own poslog file.
            nombrearchivo = String.Format("{0}\{1:yyyyMMdd-}poslog.txt", Path, Now)
            Try
                ' Failed writes are ignored, so logging never throws to the caller.
                File.AppendAllText(nombrearchivo, textorespuesta)
            Catch
            End Try
        End If
    End Sub

End Class
