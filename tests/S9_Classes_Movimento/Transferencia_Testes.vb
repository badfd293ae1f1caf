Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Transferencia_Testes

    <Fact>
    Public Sub Transferencia_Exige_Outra_Filial_E_Itens_Com_Quantidade()
        Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Saida_Tela_Transferencia.Validar_Destino(1, 0))
        Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Saida_Tela_Transferencia.Validar_Destino(1, 1))
        Classe_Saida_Tela_Transferencia.Validar_Destino(1, 2)

        Dim Com_Quantidade As New Movimento_Item_Saida With {.Quantidade = 2}
        Dim Sem_Quantidade As New Movimento_Item_Saida With {.Quantidade = 0}
        Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Saida_Tela_Transferencia.Validar_Itens_Transferencia(New List(Of Movimento_Item)))
        Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Saida_Tela_Transferencia.Validar_Itens_Transferencia({Com_Quantidade, Sem_Quantidade}))
        Classe_Saida_Tela_Transferencia.Validar_Itens_Transferencia({Com_Quantidade})
    End Sub

    <Fact>
    Public Sub Transferencia_Cujo_Movimento_Nao_Grava_Para_Com_O_Erro_E_Nao_Grava_A_Transferencia()
        Dim Transferencia As New Classe_Saida_Tela_Transferencia(False)
        Transferencia.Linha = New S9_Classe_Dados.Movimento With {.Ordem_Filial = 1}
        Transferencia.Controlador_Saida_Transferencia.Linha = New S9_Classe_Dados.Movimento_Transferencias With {.Ordem_Filial_Para = 2}
        Transferencia.Controlador_Itens.Lista_Adiciona_Linha(New Movimento_Item_Saida With {.Quantidade = 0})

        Assert.Equal("Quantidade", Assert.Throws(Of Campo_Incorreto)(Sub() Transferencia.Iniciar_Transferencia()).Nome_Campo)
        Assert.Equal(0, Transferencia.Controlador_Saida_Transferencia.Linha.Ordem_Movimento)
    End Sub

End Class
