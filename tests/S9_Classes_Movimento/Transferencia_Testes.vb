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

End Class
