Partial Class MainClass
    'Dinero que sale del cajón
    Const IngEg As String = "E"
End Class
