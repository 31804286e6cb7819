Namespace SQLWebConnection
    ''' <summary>Answer of the SQLConnection.asmx operations ExecSQL and ExecSQL_ID.</summary>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class SQLResult
        ''' <summary>
        ''' XmlSerializer fills each public read/write property from the element of the same name,
        ''' and an absent element leaves the type's default.
        ''' </summary>
        Public Property IsOk As Boolean
        Public Property Table As System.Data.DataTable
        Public Property LastError As String
        Public Property LastID As Long
    End Class
End Namespace
