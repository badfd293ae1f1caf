Imports System.Windows
Imports S9_Classe_Dados
Imports JaltaRioControls
Imports S9_Classes
''' <summary>
''' Declares only Resgatar_Foco; all other behaviour is inherited from Tela_Busca_Simples with these type
''' arguments.
''' </summary>
Partial Public Class Tela_Busca_ProdServ_Avancada
   Inherits Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Linha_Pesquisa_Avancada_Prod_Serv, Classe_ProdServ_Pesquisa_Avancada, Tela_ProdServ)

    ''' <summary>Takes the focus back to the search box (a screen opened from this one hands it back on Enter).</summary>
    Public Sub Resgatar_Foco()
        Buscar.Focus()
        Keyboard.Focus(Buscar)
    End Sub

End Class
