Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Financeiro_Cartao_Bloqueado_Testes

    <Fact>
    Public Sub Cartao_Bloqueado_Na_Filial_Avisa_E_Nao_Lanca()
        Dim Cartoes As New Classe_Formas_Recebimento_Pagamento_Parcela_Cartao_v2(Pagar_Receber.Receber) With {.Ordem_Filial = 1}
        Cartoes.Detalhe_Cartao.Desabilita_Buscas = True
        Cartoes.Detalhe_Cartao.Valor_Salvar = 1
        Cartoes.Faixas_Cartao = New List(Of Administradoras_Cartao_Filial_Conta) From {
            New Administradoras_Cartao_Filial_Conta With {.Ordem_Administradora_Cartao = 1, .Ordem_Filial = 1, .Parcela_Minima = 1, .Parcela_Maxima = 6, .Bloqueado = True}}
        Dim Avisos = 0
        AddHandler Cartoes.Cartao_Atual_Bloqueado, Sub() Avisos += 1

        Cartoes.Valor = 90D
        Cartoes.Quantidade_Parcelas = 3
        Cartoes.Adicionar_Cartao(True)
        Assert.Equal(1, Avisos)
        Assert.Empty(Cartoes.Lista_Formas_Contas)
    End Sub

End Class
