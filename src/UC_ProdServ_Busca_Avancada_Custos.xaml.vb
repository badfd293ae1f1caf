''' <summary>
''' Declares an empty class with no members.
''' </summary>
Public Class UC_ProdServ_Busca_Avancada_Custos

End Class
