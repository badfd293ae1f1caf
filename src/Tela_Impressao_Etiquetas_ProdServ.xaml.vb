' Screen part whose label search only awaits the controller's Pesquisar.
Partial Public Class Tela_Impressao_Etiquetas_Prod_Serv

    Private Async Function Pesquisar_Etiquetas() As Task
        Await Controlador.Pesquisar()
    End Function

End Class
