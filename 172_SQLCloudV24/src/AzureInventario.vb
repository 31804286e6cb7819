Imports System.Globalization
Imports System.Xml
Imports Microsoft.WindowsAzure.Storage
Imports Microsoft.WindowsAzure.Storage.Table

' The tables of an account's data (storage of gf.keyString): PartitionKey = account in upper case.
Friend Module AzureTablas
    ''' <summary>
    ''' Every account table is opened through here and created on first use. CreateIfNotExists is a
    ''' request to storage on each call.
    ''' </summary>
    Friend Function TablaDeCuenta(cuenta As String, nombre As String) As CloudTable
        Dim t As CloudTable = CloudStorageAccount.Parse(gf.keyString(cuenta, "<KEY_PLACEHOLDER>", "ventas0")).CreateCloudTableClient().GetTableReference(nombre)
        t.CreateIfNotExists()
        Return t
    End Function

    ' The account's rows, and of them those where each given condition holds ("" = none).
    Friend Function FiltroDeCuenta(cuenta As String, ParamArray condiciones As String()) As String
        ' Builds (PartitionKey eq 'ACC') and (c1) and (c2) and so on, with the account trimmed and
        ' upper-cased to match the keys written by the entity constructors. For example, " abc ",
        ' Igual("zona","N") and Igual("guidDispositivo","") give (PartitionKey eq 'ABC') and (zona
        ' eq 'N').
        Dim f As String = TableQuery.GenerateFilterCondition("PartitionKey", QueryComparisons.Equal, cuenta.Trim.ToUpper)
        For Each c In condiciones
            If c <> "" Then f = TableQuery.CombineFilters(f, TableOperators.And, c)
        Next
        Return f
    End Function

    ''' <summary>
    ''' Returns "" for a null or empty value, so FiltroDeCuenta drops the condition instead of
    ''' matching only rows whose column is empty.
    ''' </summary>
    Friend Function Igual(campo As String, valor As String) As String
        If String.IsNullOrEmpty(valor) Then Return ""
        Return TableQuery.GenerateFilterCondition(campo, QueryComparisons.Equal, valor)
    End Function

    ' Rows changed after a timestamp written as yyyy-MM-ddTHH:mm:ss.fffffffZ ("" = all).
    Friend Function Despues(timeStamp As String) As String
        If String.IsNullOrEmpty(timeStamp) Then Return ""
        ' The comparison is strictly greater, so a row with exactly that Timestamp is not returned
        ' again. A string that cannot be parsed makes DateTimeOffset.Parse throw FormatException;
        ' the trailing Z is read as UTC.
        Return TableQuery.GenerateFilterConditionForDate("Timestamp", QueryComparisons.GreaterThan, DateTimeOffset.Parse(timeStamp, CultureInfo.InvariantCulture))
    End Function

    ' One page of a query; token is left on the next page, Nothing after the last one.
    Friend Function Pagina(Of T As {ITableEntity, New})(tabla As CloudTable, filtro As String, ByRef token As TableContinuationToken) As List(Of T)
        ' A token of Nothing asks for the first page. The caller keeps passing the same variable
        ' until it comes back Nothing.
        Dim s = tabla.ExecuteQuerySegmented(New TableQuery(Of T)().Where(filtro), token)
        token = s.ContinuationToken
        Return s.Results
    End Function
End Module

' Device of an account (table dispositivos): RowKey = device id in lower case.
Public Class dispositivo
    Inherits TableEntity
    Public Property masterproductos As String
    Public Property zona As String
    Public Property fechaActualizacion As String
    Public Property ultimaconexion As String
    Public Property copyid As String
    ''' <summary>
    ''' Result of obtenerdispositivo. It is a field, so it is never written to the row.
    ''' </summary>
    Public mensaje As String
    Dim Table As CloudTable

    ''' <summary>
    ''' The account is upper-cased, and the device id is trimmed and lower-cased, so one device
    ''' always maps to one row.
    ''' </summary>
    Public Sub New(sqlcloud As SQLCloud, iddispositivo As String)
        PartitionKey = sqlcloud.getAccount.Trim.ToUpper
        RowKey = iddispositivo.Trim.ToLower
        Table = TablaDeCuenta(sqlcloud.getAccount, "dispositivos")
    End Sub
    Public Sub New()
    End Sub

    Public Sub obtenerdispositivo()
        ' The non-generic Retrieve returns a DynamicTableEntity. ReadEntity then copies the
        ' properties whose names match this class onto Me, so the keys must be set before the
        ' call.
        Dim result As TableResult = Table.Execute(TableOperation.Retrieve(PartitionKey, RowKey))
        If result.Result IsNot Nothing Then
            ' Properties whose columns the row lacks keep the values they already had on this
            ' object.
            ReadEntity(DirectCast(result.Result, DynamicTableEntity).Properties, New OperationContext())
            mensaje = "Ok."
        Else
            mensaje = "No se encontro dispositivo"
        End If
    End Sub

    ' Merge keeps the properties of the row that this class does not name.
    Public Sub insertOrUpdate()
        Table.Execute(TableOperation.InsertOrMerge(Me))
    End Sub
End Class

' Stock of a product at a device (table existencias): RowKey = zona-device-sku.
Public Class existencia
    Inherits TableEntity
    Public Property descripcion As String
    Public Property existencia As String
    Public Property guidDispositivo As String
    Public Property sku As String
    Public Property unidadDeNegocios As String
    Public Property zona As String
    ''' <summary>
    ''' Paging position for getItems; reuse the same instance to walk through the pages.
    ''' </summary>
    Public ContinuationTocken As TableContinuationToken = Nothing
    Dim Table As CloudTable

    ''' <summary>
    ''' key is stored as given; its zona-device-sku form is up to the caller.
    ''' </summary>
    Public Sub New(sqlcloud As SQLCloud, key As String)
        PartitionKey = sqlcloud.getAccount.Trim.ToUpper
        RowKey = key
        Table = TablaDeCuenta(sqlcloud.getAccount, "existencias")
    End Sub
    Public Sub New()
    End Sub

    Public Sub insertOrUpdate()
        ' The whole row is replaced, so no column of the stored row survives unless this object
        ' carries it.
        Table.Execute(TableOperation.InsertOrReplace(Me))
    End Sub

    ' A page of the account's stock, of one device and one zone where given.
    Public Function getItems(sqlcloud As SQLCloud, dispositivo As String, zona As String) As List(Of Global.SQLCloudV24.existencia)
        ' An empty dispositivo or zona drops that condition, so with both empty the page covers
        ' every stock row of the account. Global.SQLCloudV24.existencia names the class, because
        ' inside it the bare name existencia refers to the property.
        Return Pagina(Of Global.SQLCloudV24.existencia)(TablaDeCuenta(sqlcloud.getAccount, "existencias"),
            FiltroDeCuenta(sqlcloud.getAccount, Igual("guidDispositivo", dispositivo), Igual("zona", zona)), ContinuationTocken)
    End Function
End Class

' Stock movement (table movsinv): RowKey = guid of the movement in lower case.
Public Class movsinv
    Inherits TableEntity
    Public Property rfc As String
    Public Property guid As String
    Public Property sucursal As String
    Public Property consec As String
    Public Property operacion As String
    Public Property movimiento As String
    Public Property ent_sal As String
    Public Property tipo_movim As String
    Public Property no_referen As String
    Public Property articulo As String
    Public Property descripcion As String
    Public Property impuestoEnPorcentaje As String
    Public Property precioConImpuesto As String
    Public Property f_movim As String
    Public Property hora As String
    Public Property cantidad As String
    Public Property costo As String
    Public Property costoPromedio As String
    Public Property existencia As String
    Public Property valor As String
    Public Property almacen As String
    Public Property exist_alm As String
    Public Property precio_vta As String
    Public Property por_costea As String
    Public Property partida As String
    Public Property cerrado As String
    Public Property usuario As String
    Public Property usufecha As String
    Public Property usuHora As String
    Public Property claveadd As String
    Public Property prcantidad As String
    Public Property id_salida As String
    Public Property id_entrada As String
    Public Property reordena As String
    Public Property inicial As String
    Public Property areadenegocio As String
    Public Property usuarionombre As String
    Public Property tipodescripcion As String
    Public Property dispositivo As String
    Dim Table As CloudTable

    ''' <summary>
    ''' The guid is trimmed and lower-cased so the same movement always maps to the same row.
    ''' </summary>
    Public Sub New(sqlcloud As SQLCloud, guid As String)
        PartitionKey = sqlcloud.getAccount.Trim.ToUpper
        RowKey = guid.Trim.ToLower
        Table = TablaDeCuenta(sqlcloud.getAccount, "movsinv")
    End Sub
    Public Sub New()
    End Sub

    Public Sub insertOrUpdate()
        Table.Execute(TableOperation.InsertOrReplace(Me))
    End Sub
End Class

' Prices of a product at a branch (table zonasprecio); the caller sets PartitionKey and RowKey.
Public Class zonasprecio
    Inherits TableEntity
    Public Property fechaoperacion As String
    Public Property price1 As String : Public Property price2 As String : Public Property price3 As String : Public Property price4 As String : Public Property price5 As String
    Public Property price6 As String : Public Property price7 As String : Public Property price8 As String : Public Property price9 As String : Public Property price10 As String
    Public Property qty2 As String : Public Property qty3 As String : Public Property qty4 As String : Public Property qty5 As String
    Public Property qty6 As String : Public Property qty7 As String : Public Property qty8 As String : Public Property qty9 As String : Public Property qty10 As String
    Public Property u1 As String : Public Property u2 As String : Public Property u3 As String : Public Property u4 As String : Public Property u5 As String
    Public Property u6 As String : Public Property u7 As String : Public Property u8 As String : Public Property u9 As String : Public Property u10 As String
    Dim Table As CloudTable

    ''' <summary>
    ''' Both keys are taken exactly as given; only the table comes from the account.
    ''' </summary>
    Public Sub New(sqlcloud As SQLCloud, partition As String, key As String)
        PartitionKey = partition
        RowKey = key
        Table = TablaDeCuenta(sqlcloud.getAccount, "zonasprecio")
    End Sub
    Public Sub New()
    End Sub

    Public Sub insertOrUpdate()
        Table.Execute(TableOperation.InsertOrReplace(Me))
    End Sub
End Class

' Transfer between branches (table traspasos): RowKey = its guid; the attributes of <traspasoxml>
' are its properties and <partidas> is kept as XML.
Public Class Traspasos
    ''' <summary>
    ''' Parses the whole transfer XML. A malformed document, like a failed write, ends in "Error: "
    ''' plus the message rather than an exception.
    ''' </summary>
    Public Function insertOrUpdateTraspaso(sc As SQLCloud, xml As String) As String
        Try
            Dim doc As New XmlDocument
            doc.LoadXml(xml)
            ' The RowKey comes from the root's guid attribute, trimmed and lower-cased;
            ' GetAttribute gives "" when that attribute is missing.
            Dim t As New DynamicTableEntity(sc.getAccount.Trim.ToUpper, doc.DocumentElement.GetAttribute("guid").Trim.ToLower)
            ' Every attribute of the root, guid included, becomes a string column of the same
            ' name. Values are never converted to numbers or dates.
            For Each a As XmlAttribute In doc.DocumentElement.Attributes
                t.Properties(a.Name) = New EntityProperty(a.Value)
            Next
            ' Only the first child element named partidas is kept, as its full XML text; without
            ' one, ?. gives Nothing for the column.
            t.Properties("partidas") = New EntityProperty(doc.DocumentElement("partidas")?.OuterXml)
            ' Resending a transfer with the same guid overwrites the earlier row entirely.
            TablaDeCuenta(sc.getAccount, "traspasos").Execute(TableOperation.InsertOrReplace(t))
            Return "Ok."
        Catch ex As Exception
            Return "Error: " & ex.Message
        End Try
    End Function
End Class
