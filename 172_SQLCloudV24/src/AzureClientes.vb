Imports Microsoft.WindowsAzure.Storage.Table

' Customer of an account (table clientes): RowKey = the customer's guid in lower case; values as text.
Public Class clientes
    Inherits TableEntity
    ''' <summary>
    ''' Every column is a String property, so the row stores text only. TableEntity writes and reads
    ''' public properties that have a getter and a setter, which is why these are properties and the
    ''' fields below are never stored.
    ''' </summary>
    Public Property CLIENTE As String : Public Property NOMBRE As String : Public Property RFC As String : Public Property CALLE As String
    Public Property NUMERO As String : Public Property numeroexterior As String : Public Property numerointerior As String : Public Property COLONIA As String
    Public Property CIUDAD As String : Public Property localidad As String : Public Property POBLA As String : Public Property ESTADO As String
    Public Property PAIS As String : Public Property CP As String : Public Property TELEFONO As String : Public Property CORREO As String
    Public Property emailcobranza As String : Public Property CONTACTO As String : Public Property TIPO As String : Public Property tipoDescripcion As String
    Public Property VEND As String : Public Property vendNombre As String : Public Property ZONA As String : Public Property zonaDescripcion As String
    Public Property COBRADOR As String : Public Property COBRO As String : Public Property CONCEPTO As String : Public Property CORTE As String
    Public Property CREDITO As String : Public Property CURB As String : Public Property DESC1 As String : Public Property DIAS As String
    Public Property INGRESO As String : Public Property OBSERV As String : Public Property PRECIO As String : Public Property PROVEEDOR As String
    Public Property SALDO As String : Public Property URL As String : Public Property USUARIO As String : Public Property USUFECHA As String
    Public Property USUHORA As String : Public Property bloqueado As String : Public Property claveweb As String : Public Property comision As String
    Public Property embarcar As String : Public Property foto As String : Public Property guid As String : Public Property iddispositivo As String
    Public Property nuevo As String : Public Property puntos As String : Public Property recomendado As String : Public Property unidadDeNegocios As String
    Public Property uso As String
    ''' <summary>
    ''' Result of the last insertOrUpdate: "Ok." or "Error: " plus the exception message. It is a
    ''' plain field, so it never goes into the row.
    ''' </summary>
    Public Mensaje As String
    Dim Table As CloudTable

    ''' <summary>
    ''' Normalizes the keys so the same account and guid always address one row, whatever case or
    ''' spaces the caller passes. Account " abc " and guid " A1B " give PartitionKey "ABC" and
    ''' RowKey "a1b".
    ''' </summary>
    Public Sub New(sqlcloud As SQLCloud, guid As String)
        PartitionKey = sqlcloud.getAccount.Trim.ToUpper
        RowKey = guid.Trim.ToLower
        Table = TablaDeCuenta(sqlcloud.getAccount, "clientes")
    End Sub
    ''' <summary>
    ''' The storage client needs this constructor to build entities when reading rows. It leaves
    ''' Table unset, so insertOrUpdate only works on an instance made by the other constructor.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub insertOrUpdate()
        Try
            ' InsertOrReplace makes the stored row hold only what this object has; no column of an
            ' earlier row with the same keys is kept.
            Table.Execute(TableOperation.InsertOrReplace(Me))
            Mensaje = "Ok."
        Catch ex As Exception
            Mensaje = "Error: " & ex.Message
        End Try
    End Sub
End Class
