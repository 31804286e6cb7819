Imports System.Globalization
Imports System.Text

''' <summary>
''' Builds the INSERT and UPDATE statements of the program: CreateInsert or CreateUpdate names the
''' table, AddField adds each column with its value, and SQL (or CreateQuery) gives the statement.
''' Naming a table after another begins a new statement; fields added after Reset go into the first.
''' SQLServerTools and SQLiteTools run what it builds.
''' </summary>
Public Class SQLiteBuilder
    Private m_table As String = ""
    Private m_where As String = ""
    Private m_insert As Boolean = True
    Private ReadOnly m_fields As New List(Of KeyValuePair(Of String, String))

    Public Sub Reset()
        m_table = ""
        m_where = ""
        m_insert = True
        m_fields.Clear()
    End Sub

    Public Sub CreateInsert(TableName As String)
        If m_table <> "" Then m_fields.Clear()
        m_table = TableName
        m_insert = True
    End Sub

    Public Sub CreateUpdate(TableName As String, Condition As String)
        If m_table <> "" Then m_fields.Clear()
        m_table = TableName
        m_where = Condition
        m_insert = False
    End Sub

    Public Sub AddField(FieldName As String, Value As Object)
        m_fields.Add(New KeyValuePair(Of String, String)(FieldName, SQLValue(Value)))
    End Sub

    Public Function CreateQuery() As String
        Dim s As New StringBuilder
        If m_insert Then
            s.Append("INSERT INTO ").Append(m_table).Append(" (")
            s.Append(String.Join(", ", m_fields.Select(Function(f) f.Key)))
            s.Append(") VALUES (").Append(String.Join(", ", m_fields.Select(Function(f) f.Value))).Append(")")
        Else
            s.Append("UPDATE ").Append(m_table).Append(" SET ")
            s.Append(String.Join(", ", m_fields.Select(Function(f) f.Key & " = " & f.Value)))
            If m_where.Trim <> "" Then s.Append(" WHERE ").Append(m_where)
        End If
        Return s.ToString
    End Function

    Public ReadOnly Property SQL As String
        Get
            Return CreateQuery()
        End Get
    End Property

    Private Shared Function SQLValue(Value As Object) As String
        If Value Is Nothing OrElse IsDBNull(Value) Then Return "NULL"
        Select Case Type.GetTypeCode(Value.GetType)
            Case TypeCode.String, TypeCode.Char
                Return "'" & CStr(Value).Replace("'", "''") & "'"
            Case TypeCode.DateTime
                Return "'" & CDate(Value).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "'"
            Case TypeCode.Boolean
                Return If(CBool(Value), "1", "0")
            Case TypeCode.Object
                Return "'" & Value.ToString.Replace("'", "''") & "'"
            Case Else
                Return Convert.ToString(Value, CultureInfo.InvariantCulture)
        End Select
    End Function
End Class
