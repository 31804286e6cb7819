' Shows a modal list of sales whose estado is 'PE', together with each sale's client name, and
' lets the user pick one. Main sets up the controls, passes ConnectionString to the sql helper and
' opens the dialog. The Load event then fills the grid through LlenaDatos, and the caller reads
' the result from ReturnValue after the form closes.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports SQLCloudV24
Imports System.Drawing.Printing

Public Class MainClass
    Inherits System.Windows.Forms.Form
    Public ConnectionString As String = ""
    Public AppPath As String = ""
    Public MyParameters As String = ""
    Public sql As New SQLCloudV24.SQLServerTools()
    Public gf As New SQLCloudV24.GlobalFunctions()
    Public tools As New SQLCloudV24.SQLCloudTools()
    Public Uid As String = ""
    Public Estacion As String = ""
    Public sValue As String = ""
    ''' <summary>
    ''' This keeps "Cancelado" unless Aceptar picks a row.
    ''' </summary>
    Public ReturnValue As String = "Cancelado"

#Region " Windows Form Designer generated code "
    ''' <summary>
    ''' Set ConnectionString before calling, because LlenaDatos also uses it. Exceptions are only
    ''' written to the console.
    ''' </summary>
    Public Sub Main()
        Me.InitializeComponent()
        Try
            sql.SetConnection(ConnectionString)

            Me.ShowDialog()
        Catch exc As Exception
            Console.WriteLine(exc.ToString())

        End Try


    End Sub

#End Region

    Private Sub frmListaDeVentasPendientes_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Me.LlenaDatos()
    End Sub

    Public Sub LlenaDatos()
        Dim dt As DataTable

        ' Unbinding and clearing the columns first lets a refill rebuild the columns from the new
        ' table.
        Me.dgvVentas.DataSource = Nothing
        Me.dgvVentas.Columns.Clear()

        dt = Me.sql.SQLTable("SELECT venta, ventas.cliente, clients.nombre, ventas.observ FROM ventas, clients WHERE ventas.cliente = clients.cliente AND ventas.estado = 'PE'", Me.ConnectionString)

        Me.dgvVentas.DataSource = dt

        ' These indices follow the SELECT column order, so they must change if the query changes.
        Me.dgvVentas.Columns(0).HeaderText = "Venta"
        Me.dgvVentas.Columns(1).HeaderText = "Cliente"
        Me.dgvVentas.Columns(2).HeaderText = "Nombre / Razón social"
        Me.dgvVentas.Columns(3).HeaderText = "Observaciones"

        Me.dgvVentas.AutoResizeColumns()
    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        ' When there is no current row, for example an empty grid, the dialog stays open.
        If Not Me.dgvVentas.CurrentRow Is Nothing Then

            ' Column 0 is venta, so a value of " 123 " gives "VPZ123".
            ReturnValue = "VPZ" & Me.dgvVentas(0, Me.dgvVentas.CurrentRow.Index).Value.ToString.Trim
            Me.Close()
        End If
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        ReturnValue = "Cancelado"
        Me.Close()
    End Sub

End Class
