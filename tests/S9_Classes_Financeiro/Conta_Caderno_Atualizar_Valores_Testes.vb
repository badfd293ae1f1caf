Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Conta_Caderno_Atualizar_Valores_Testes

    <Fact>
    Public Sub Atualizar_Valoriza_A_Quantidade_Em_Aberto_Pelo_Preco_E_Mantem_O_Pago()
        Dim Lancamento As New View_Financeiro_Contas_Busca_Conta_Caderno With {.Qtde_Base = 4D, .Qtde_Paga = 1D, .Valor_Base = 40D, .Valor_Pago = 10D}
        Classe_Financeiro_Conta_Caderno_Atualizar_Valores_v2.Atualizar_Valor(Lancamento, 12D)
        Assert.Equal(10D + 3D * 12D, Lancamento.Valor_Base)
        Assert.Equal(10D, Lancamento.Valor_Pago)
    End Sub

    <Fact>
    Public Sub Atualizar_Exige_Filial_E_Tabela_De_Preco()
        Dim Controlador As New Classe_Financeiro_Conta_Caderno_Atualizar_Valores_v2(Pagar_Receber.Receber, Tela_De_Origem.Tela_Financeiro_Contas_Caderno_Atualizar_Valores)
        Assert.Equal("Filial", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Controlador.Pesquisar()).Nome_Campo)
        Controlador.Filtro.Detalhe_Filial.Desabilita_Buscas = True
        Controlador.Filtro.Detalhe_Filial.Valor_Salvar = 1
        Assert.Equal("Tabela de Preço", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Controlador.Pesquisar()).Nome_Campo)
    End Sub

End Class
