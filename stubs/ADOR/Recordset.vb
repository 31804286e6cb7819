' Stand-in for the ADO Recordset COM library (ADOR), as SQLCloudV24 uses it to hand a DataTable
' over as a recordset: an in-memory recordset holding its fields and rows. Called members only.
Namespace ADOR

    Public Enum CursorLocationEnum
        adUseClient = 3
    End Enum

    Public Enum CursorTypeEnum
        adOpenDynamic = 2
    End Enum

    Public Enum LockTypeEnum
        adLockOptimistic = 3
    End Enum

    Public Enum FieldAttributeEnum
        adFldUnspecified = -1
        adFldIsNullable = &H20
    End Enum

    Public Enum DataTypeEnum
        adSmallInt = 2
        adInteger = 3
        adSingle = 4
        adDouble = 5
        adCurrency = 6
        adDate = 7
        adBoolean = 11
        adTinyInt = 16
        adUnsignedTinyInt = 17
        adUnsignedSmallInt = 18
        adUnsignedInt = 19
        adBigInt = 20
        adUnsignedBigInt = 21
        adChar = 129
        adVarChar = 200
    End Enum

    Public Class Recordset
        Friend ReadOnly Filas As New List(Of Object())
        Friend Posicion As Integer = -1
        Private abierto As Boolean

        Public Property CursorLocation As CursorLocationEnum
        Public ReadOnly Property Fields As Fields

        Public Sub New()
            Fields = New Fields(Me)
        End Sub

        ''' <summary>Opens the recordset over the fields appended so far (no source: a fabricated recordset).</summary>
        Public Sub Open(Source As Object, ActiveConnection As Object, CursorType As CursorTypeEnum,
                        LockType As LockTypeEnum, Options As Integer)
            ' Source, ActiveConnection, CursorType, LockType and Options are ignored here; only a
            ' recordset built from appended fields can be opened, and no connection or command is
            ' ever used.
            If abierto Then Throw New InvalidOperationException("The recordset is already open.")
            If Fields.Count = 0 Then Throw New InvalidOperationException("The recordset has no fields.")
            abierto = True
        End Sub

        ''' <summary>Adds an empty row (every value DBNull) and makes it the current one.</summary>
        Public Sub AddNew(FieldList As Object, Values As Object)
            ' FieldList and Values are ignored here, unlike ADO's AddNew, which puts the given
            ' values into the new row; callers fill the row afterwards through each Field's Value.
            If Not abierto Then Throw New InvalidOperationException("The recordset is closed.")
            Dim fila(Fields.Count - 1) As Object
            For i = 0 To fila.Length - 1
                fila(i) = DBNull.Value
            Next
            Filas.Add(fila)
            Posicion = Filas.Count - 1
        End Sub

        Public ReadOnly Property RecordCount As Integer
            Get
                Return If(abierto, Filas.Count, -1)
            End Get
        End Property

        Public Sub MoveFirst()
            If Filas.Count = 0 Then Throw New InvalidOperationException("The recordset has no rows.")
            Posicion = 0
        End Sub

        Friend Function FilaActual() As Object()
            If Posicion < 0 OrElse Posicion >= Filas.Count Then
                Throw New InvalidOperationException("There is no current record.")
            End If
            Return Filas(Posicion)
        End Function
    End Class

    Public Class Fields
        Private ReadOnly dueno As Recordset
        Private ReadOnly lista As New List(Of Field)

        Friend Sub New(recordset As Recordset)
            dueno = recordset
        End Sub

        Friend ReadOnly Property Count As Integer
            Get
                Return lista.Count
            End Get
        End Property

        ''' <summary>A field by position or by name (names compare without case).</summary>
        Default Public ReadOnly Property Item(Index As Object) As Field
            Get
                If TypeOf Index Is String Then
                    For Each f In lista
                        If String.Equals(f.Name, CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return f
                    Next
                    Throw New IndexOutOfRangeException("No field named " & CStr(Index) & ".")
                End If
                Return lista(Convert.ToInt32(Index))
            End Get
        End Property

        Public Sub Append(Name As String, Type As DataTypeEnum, DefinedSize As Integer,
                          Attrib As FieldAttributeEnum, FieldValue As Object)
            If dueno.Filas.Count > 0 Then Throw New InvalidOperationException("Fields can't be appended to a recordset with rows.")
            ' Type, DefinedSize, Attrib and FieldValue are dropped here, so values are kept
            ' exactly as given. ADO instead converts a value to the field's type, or rejects it.
            lista.Add(New Field(dueno, lista.Count, Name))
        End Sub
    End Class

    Public Class Field
        Private ReadOnly dueno As Recordset
        Private ReadOnly indice As Integer

        Public ReadOnly Property Name As String

        Friend Sub New(recordset As Recordset, posicion As Integer, nombre As String)
            dueno = recordset : indice = posicion : Name = nombre
        End Sub

        ''' <summary>The field's value in the current record (Nothing is kept as DBNull).</summary>
        Public Property Value As Object
            Get
                Return dueno.FilaActual()(indice)
            End Get
            Set(value As Object)
                dueno.FilaActual()(indice) = If(value, DBNull.Value)
            End Set
        End Property
    End Class

End Namespace
