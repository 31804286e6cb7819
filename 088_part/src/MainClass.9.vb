Imports SQLCloudV24
Partial Public Class MainClass
    Inherits System.Windows.Forms.Form

#Region " Código generado por el Diseñador de Windows Forms "

#End Region

End Class
