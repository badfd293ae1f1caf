''' <summary>
''' Declares the class with no members, so it adds no behavior of its own.
''' </summary>
Public Class UC_Movimento_Layout_Especial_Cabecalho_Prod_Serv


End Class
