Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classes
Imports Xunit

Public Class Configuracoes_Manutencao_Testes

    <Fact>
    Public Sub Configuracoes_Da_Manutencao_Partem_Dos_Padroes_E_Alteracoes_Canceladas_Voltam()
        Dim Manutencao As New Classe_Financeiro_Contas_Manutencao_v2(Pagar_Receber.Receber, Tela_De_Origem.Custodia)
        Dim Configuracoes = Manutencao.Configuracoes_Manutencao
        Assert.Same(Configuracoes, Manutencao.Configuracoes_Manutencao)
        Assert.Equal(30, Configuracoes.CHEQUES_PRAZO_PADRAO)
        Assert.True(Configuracoes.CHEQUES_PERMITE_ALTERAR_INTERVALO_PADRAO)

        Configuracoes.TAXA_FOLHA_CHEQUE_CUSTODIA = 1.5D
        Configuracoes.Detalhe_Plano_Contas3_Recebimento_Cheque.Desabilita_Buscas = True
        Configuracoes.Detalhe_Plano_Contas3_Recebimento_Cheque.Valor_Salvar = 17
        Assert.Equal(1.5D, Configuracoes.TAXA_FOLHA_CHEQUE_CUSTODIA)
        Assert.Equal(17, Configuracoes.ORDEM_PLANO_CONTAS3_PADRAO_CHEQUE)

        Configuracoes.Cancela_Alteracoes()
        Assert.Equal(0D, Configuracoes.TAXA_FOLHA_CHEQUE_CUSTODIA)
    End Sub

End Class
