' Stand-in for System.DirectoryServices.AccountManagement (the accounts of Windows and Active Directory),
' which Mono does not have and no registry serves for .NET Framework on this system: the members that
' 037_part calls, answered from this machine's own accounts: the user the program runs as, and the local
' groups it belongs to (its primary group and those that list it, as /etc/passwd and /etc/group say).
Imports System.IO

Namespace System.DirectoryServices.AccountManagement

    Public MustInherit Class Principal
        Public Property Name As String = ""
        Public Property Description As String = ""

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    Public Class GroupPrincipal
        Inherits Principal
    End Class

    Public Class PrincipalSearchResult(Of T As Principal)
        Implements IEnumerable(Of T)
        Private ReadOnly items As List(Of T)

        Friend Sub New(items As IEnumerable(Of T))
            Me.items = items.ToList
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return items.GetEnumerator
        End Function

        Private Function GetEnumerator1() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
            Return items.GetEnumerator
        End Function
    End Class

    Public Class UserPrincipal
        Inherits Principal

        ' The user this program runs as.
        Public Shared ReadOnly Property Current As UserPrincipal
            Get
                Return New UserPrincipal With {.Name = Environment.UserName}
            End Get
        End Property

        ' The local groups of the user: its primary group first, then each group that lists it.
        Public Function GetGroups() As PrincipalSearchResult(Of Principal)
            Dim grupos = Lineas("/etc/group")
            Dim primario = Lineas("/etc/passwd").Where(Function(c) c(0) = Name).Select(Function(c) c(3)).FirstOrDefault
            Dim nombres = grupos.Where(Function(c) c(2) = primario).Select(Function(c) c(0)).Concat(
                grupos.Where(Function(c) c.Length > 3 AndAlso c(3).Split(","c).Contains(Name)).Select(Function(c) c(0))).Distinct
            Return New PrincipalSearchResult(Of Principal)(nombres.Select(Function(n) New GroupPrincipal With {.Name = n}))
        End Function

        Private Shared Function Lineas(archivo As String) As List(Of String())
            If Not File.Exists(archivo) Then Return New List(Of String())
            Return File.ReadAllLines(archivo).Where(Function(l) l.Contains(":")).Select(Function(l) l.Split(":"c)).ToList
        End Function
    End Class
End Namespace
