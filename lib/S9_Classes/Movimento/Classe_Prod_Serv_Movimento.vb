''' <summary>
''' The products and services as the movement searches list them (the product filter of the
''' movement search): the product register's searches and filters.
''' </summary>
Public Class Classe_Prod_Serv_Movimento
    Inherits Classe_ProdServ

End Class
