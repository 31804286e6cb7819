' Shows a modal picker listing every classification and subclassification pair from
' r_subclasificacion, sorted by both columns, in a grid with alternating row colours. The caller
' sets ConnectionString and AppPath before calling Main, then reads ReturnValue after the dialog
' closes. A double-click stores the selected pair as "classification\subclassification";
' cancelling leaves ReturnValue empty. Errors are written to a daily log file and to the console.
Imports SQLCloudV24
Imports System.IO

Public Class MainClass
    Public ConnectionString As String = ""
    Public sql As New SQLCloudV24.SQLServerTools
    Public gf As New GlobalFunctions
    Public AppPath As String = ""
    Public Uid As String = ""
    Public Estacion As String = ""
    Public MyParameters As String = ""
    Public ReturnValue As String = ""

    Public Sub Main()
        InitializeComponent()
        ShowDialog()
    End Sub

    Private Sub Form9_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Try
            ' The connection must be set before PreparaGrid runs its query.
            sql.SetConnection(ConnectionString)
            PreparaGrid()

        Catch ex As Exception
            logErrorFile("Error: " & ex.ToString)
        End Try
    End Sub

    Private Sub btn_Cancelar_Click(sender As System.Object, e As System.EventArgs) Handles btn_Cancelar.Click
        Me.Close()
    End Sub

    Public Sub PreparaGrid()
        Dim dt As DataTable
        Dim Shade As Boolean = False
        Dim sql1 As String

        sql1 = "SELECT  clasificacion, " &
                " subclasificacion " &
                " FROM r_subclasificacion " &
                " ORDER BY " &
                " clasificacion, " &
                " subclasificacion "

        dt = sql.SQLTable(sql1)
        Dim dr As DataRow

        For Each dr In dt.Rows
            Dim data() As String = {CStr(dr("clasificacion")), CStr(dr("subclasificacion"))}
            DataGrid.Rows.Add(data)
            ' Lets the form handle pending messages while each row is added.
            System.Windows.Forms.Application.DoEvents()

            ' Shade flips after every row, so rows 1, 3, 5 are cyan and rows 2, 4 are white.
            If Not Shade Then
                DataGrid.Rows(DataGrid.Rows.Count - 1).DefaultCellStyle.BackColor = Color.Cyan
                Shade = True
            Else
                DataGrid.Rows(DataGrid.Rows.Count - 1).DefaultCellStyle.BackColor = Color.White
                Shade = False
            End If
        Next
    End Sub

    Private Sub DataGrid_CellDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGrid.CellDoubleClick
        RegresaValor()
    End Sub

    Public Sub RegresaValor()
        Try
            ' If no row is selected, SelectedRows(0) throws. The catch logs it and the dialog
            ' stays open.
            Dim clasificacion As String = CStr(DataGrid.SelectedRows(0).Cells(0).Value)
            Dim subclasificacion As String = CStr(DataGrid.SelectedRows(0).Cells(1).Value)

            ' Both parts are trimmed before joining, so "A " and " B1" become "A\B1".
            ReturnValue = clasificacion.Trim & "\" & subclasificacion.Trim
            Me.Close()
        Catch ex As Exception
            logErrorFile("Error al obtener la clasificación: " & ex.ToString)
        End Try
    End Sub

    Public Sub logErrorFile(ByVal sData As String)
        sData = sData & vbNewLine
        Dim FilePath As Object

        ' The date part gives one log file per day inside AppPath.
        FilePath = "{0}\Log BUSQUEDARCLASIF{1:yyyyMMdd}.txt"
        FilePath = String.Format(CStr(FilePath), AppPath, Now)

        ' A failed file write is ignored, but the text still goes to the console below.
        Try
            File.AppendAllText(CStr(FilePath), Now.ToString & " --- " & sData)
        Catch ex As Exception
            'Do not report errors on the log file
        End Try

        Console.Write(sData)
    End Sub

End Class
