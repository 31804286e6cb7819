''' <summary>
''' Stores a string value and an index, linking to optional leftNode and rigthNode child nodes.
''' </summary>
Public Class node
    Public Property leftNode As node = Nothing
    Public Property rigthNode As node = Nothing
    Public Property index As Integer = Nothing
    Public Property value As String = ""
End Class
