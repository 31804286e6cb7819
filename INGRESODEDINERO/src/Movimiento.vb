Partial Class MainClass
    'Dinero que entra al cajón
    Const IngEg As String = "I"
End Class
