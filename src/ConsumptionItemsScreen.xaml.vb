' Removes the given consumption items through the controller while a circular wait overlay covers
' the screen, then picks where keyboard focus lands.
Imports S9_Classe_Dados
Imports S9_Funcoes

Partial Public Class ConsumptionItemsScreen : Implements ITela_Edicao_Local

    Private Async Function Remover_Itens(Itens As List(Of Contas_Consumo_Itens)) As Task
        Dim Espera As New Espera_Circular
        Await Modulo_Animacoes.Exibir_TelaAsync(Espera, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, True, Nothing)
        Await Controlador.Remover_Contas_Consumo_Itens(Itens)
        Await Modulo_Animacoes.Ocultar_TelaAsync(Espera, 300, 0, True, False, Nothing)
        Espera = Nothing
        ' An emptied list leaves nothing to remove, so focus goes to adding an item.
        If Not Controlador.Controlador_Itens.Lista_Tem_Registros Then
            Button_Adicionar_Item.Focus()
        Else
            Button_Remover_Item.Focus()
        End If
    End Function

End Class
