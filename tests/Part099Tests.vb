Imports System.Reflection
Imports System.Windows.Forms

''' <summary>099_SolbeRix: the library's question and message dialogs and its message log (out/SolbeRix.dll), as 100 and
''' 133 call them.</summary>
Public Class Part099Tests
    Implements IDisposable

    ''' <summary>
    ''' Shared, so the library is loaded once for all tests of the class.
    ''' </summary>
    Private Shared ReadOnly Libreria As Assembly = Assembly.LoadFrom(Path.Combine(AppPath, "SolbeRix.dll"))
    Private ReadOnly carpeta As String = Path.Combine(AppPath, "Temp", "P099")
    ''' <summary>
    ''' The log's file name is the current day as yyyyMMdd followed by -poslog.txt, inside the
    ''' per-class folder.
    ''' </summary>
    Private ReadOnly bitacora As String = Path.Combine(AppPath, "Temp", "P099", Now.ToString("yyyyMMdd-") & "poslog.txt")

    Public Sub New()
        Dispose()
        ' Starts from an empty folder, so the log file exists only if the test's own calls wrote
        ' it.
        Directory.CreateDirectory(carpeta)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Directory.Exists(carpeta) Then Directory.Delete(carpeta, True)
    End Sub

    ' Calls a dialog of FenriBexDialogs; once it is up its text is read and boton clicked.
    Private Function Dialogo(metodo As String, boton As String, ByRef texto As String) As Boolean
        Dim d As Object = Activator.CreateInstance(Libreria.GetType("SolbeRix.FenriBexDialogs"))
        Dim visto As String = Nothing
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   ' On each tick, every visible form holding a txtMensajes
                                   ' control counts as the dialog: its text is kept and the button
                                   ' named boton is clicked, which ends the dialog call.
                                   For Each w In FormasAbiertas().Where(Function(v) v.Visible).Where(Function(x) x.Controls.Find("txtMensajes", True).Length > 0).ToList
                                       visto = w.Controls.Find("txtMensajes", True)(0).Text
                                       CType(w.Controls.Find(boton, True)(0), Button).PerformClick()
                                   Next
                               End Sub
            t.Start()
            ' CallByName late-binds the dialog method with the message, the user and the log
            ' folder; its Boolean result becomes the function's result.
            Dialogo = CallByName(d, metodo, CallType.Method, "Se borrara la venta P099", "P099U", carpeta)
        End Using
        ' visto is only filled from inside the tick handler, so it is copied out after the dialog
        ' call has returned.
        texto = visto
    End Function

    <Fact>
    Public Sub Question_answers_true_only_for_Aceptar_and_logs_the_question()
        Dim texto As String = Nothing
        Assert.True(Dialogo("Question", "btnConfirm", texto))
        Assert.Contains("P099U pos->>Se borrara la venta P099", texto)
        Assert.False(Dialogo("Question", "btnOut", texto))
        ' Both questions, accepted and refused, are logged, so two log lines end with "user
        ' pos->>message".
        Assert.Equal(2, File.ReadAllLines(bitacora).Count(Function(l) l.EndsWith("P099U pos->>Se borrara la venta P099")))
    End Sub

    <Fact>
    Public Sub ShowMessage_shows_the_message_until_Aceptar()
        Dim texto As String = Nothing
        Assert.True(Dialogo("ShowMessage", "btnConfirm", texto))
        Assert.Contains("Se borrara la venta P099", texto)
    End Sub

    <Fact>
    Public Sub sendMessage_clear_empties_the_box_and_logs_nothing()
        Dim caja As New RichTextBox With {.Text = "previo"}
        Dim g = Libreria.GetType("SolbeRix.GuiFunctions")
        ' The methods are Shared, hence Invoke with Nothing. The "@@clear" message empties the box
        ' and must not create the log file.
        g.GetMethod("sendMessage").Invoke(Nothing, {caja, "P099U", "@@clear", carpeta, Drawing.Color.Red})
        Assert.Equal("", caja.Text)
        Assert.False(File.Exists(bitacora))
        g.GetMethod("sendMessage").Invoke(Nothing, {caja, "P099U", "hola", carpeta, Drawing.Color.Red})
        ' An ordinary message is appended as "-user pos->>text" plus CRLF and is logged, creating
        ' the file.
        Assert.EndsWith("-P099U pos->>hola" & vbCrLf, caja.Text)
        Assert.True(File.Exists(bitacora))
    End Sub
End Class
