''' <summary>Settings file helper that part 025 imports; no member of it is called.</summary>
Public Class INIFile
End Class
