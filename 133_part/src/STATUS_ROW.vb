''' <summary>
''' Row states kept in connectionData.status; connections added through the new-connection dialog
''' get STATUS_NEW (value 2).
''' </summary>
Public Enum STATUS_ROW
    STATUS_NORMAL
    STATUS_MODIFIED
    STATUS_NEW
End Enum
