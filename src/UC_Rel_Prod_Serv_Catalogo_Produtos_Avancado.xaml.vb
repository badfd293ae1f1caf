''' <summary>
''' Declares the advanced catalog report control with no members or event handlers of its own.
''' </summary>
Public Class UC_Rel_Prod_Serv_Catalogo_Produtos_Avancado

End Class
