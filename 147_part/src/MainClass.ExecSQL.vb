' Runs one non-query SQL statement against a caller-supplied connection string, reporting "Ok." or
' the error message as text, and releases the form's designer components on disposal.
Imports System.Data.SqlClient

Partial Public Class MainClass
    Inherits System.Windows.Forms.Form

    'Requerido por el Diseñador de Windows Forms

    Public Function ExecSQL(ByVal SQL As String, ByVal ConnectionString As String, Optional ByVal agregarAlLog As Boolean = True) As String
        Dim CN As New SqlConnection
        ' Declared as Object, so the command calls below are late-bound and resolved at run time.
        Dim CMM As Object = Nothing
        Try
            CN.ConnectionString = ConnectionString
            CN.Open()
            CMM = CN.CreateCommand
            CMM.CommandText = SQL
            CMM.ExecuteNonQuery()
            CMM.Dispose()
            CN.Close()
            CN.Dispose()
            Return "Ok."
        Catch ex As Exception
            If agregarAlLog Then logErrorFile("Error en función ExecSQL: " & SQL & " ---- " & ex.Message)
            ' Callers tell success from failure only by comparing the result with "Ok."; a failure
            ' returns the raw exception text.
            Return ex.Message
        Finally
            ' Runs on both paths, so the command and connection are released even after an
            ' exception.
            If CMM IsNot Nothing Then CMM.Dispose()
            CN.Dispose()
        End Try
    End Function

    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Sits in Finally so the base form still disposes if a component's disposal throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
