' Shows the current user in a message box, then one more box per group they belong to, giving the
' group's name and description.
Imports System.DirectoryServices.AccountManagement
Imports System.Windows.Forms
Imports SQLCloudV24

Public Class MainClass

    Public ParentClass As SQLCloudTools

    Sub Main()

        Dim user = UserPrincipal.Current
        MessageBox.Show(user.ToString)
        For Each group As GroupPrincipal In user.GetGroups()
            MessageBox.Show(user.ToString & " " & group.Name & " " & group.Description)
        Next


    End Sub



End Class
