Imports System.Windows
Imports S9_Classe_Dados
Imports JaltaRioControls
Imports S9_Classes
''' <summary>
''' Declares no members; all behaviour is inherited from Tela_Busca_Simples with these type
''' arguments.
''' </summary>
Partial Public Class Tela_Busca_ProdServ_Avancada
   Inherits Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Linha_Pesquisa_Avancada_Prod_Serv, Classe_ProdServ_Pesquisa_Avancada, Tela_ProdServ)

End Class
