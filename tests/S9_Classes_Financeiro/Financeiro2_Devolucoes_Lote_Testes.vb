Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Financeiro2_Devolucoes_Lote_Testes

    Private Shared Sub Informar(Detalhe As S9_Utilitarios_Dados.Detalhes_Sub_Tabela, Ordem As Integer)
        Detalhe.Desabilita_Buscas = True
        Detalhe.Valor_Salvar = Ordem
    End Sub

    Private Shared Function Campo_Faltando(Validar As Action) As String
        Return Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Validar()).Nome_Campo
    End Function

    <Fact>
    Public Sub Devolucao_De_Depositados_Pede_Descricao_Caixa_Plano_E_Conta_Bancaria_E_Limpar_Esvazia()
        Dim Controlador As New Classe_Financeiro_Contas_Manutencao_Devolucoes_Depositados_v2(Pagar_Receber.Receber, Tela_De_Origem.Devolucao_Recebimento)
        Assert.Equal("Descrição", Campo_Faltando(AddressOf Controlador.Valida_Dados_Devolucao))
        Controlador.Descricao_Historico = "Cheque devolvido"
        Assert.Equal("Caixa", Campo_Faltando(AddressOf Controlador.Valida_Dados_Devolucao))
        Informar(Controlador.Detalhe_Caixa, 3)
        Assert.Equal("Plano de Contas 3", Campo_Faltando(AddressOf Controlador.Valida_Dados_Devolucao))
        Informar(Controlador.Detalhe_Plano_Contas3, 40)
        Assert.Equal("Conta Bancária", Campo_Faltando(AddressOf Controlador.Valida_Dados_Devolucao))
        Informar(Controlador.Detalhe_Conta_Bancaria, 2)
        Controlador.Valida_Dados_Devolucao()

        Controlador.Valor_Juros_Reais = 4.5D
        Controlador.Limpar_Campos()
        Assert.Equal(0D, Controlador.Valor_Juros_Reais)
        Assert.Equal("Descrição", Campo_Faltando(AddressOf Controlador.Valida_Dados_Devolucao))
    End Sub

    <Fact>
    Public Sub Juros_E_Tarifas_Da_Devolucao_Se_Repartem_Pelo_Valor_Dos_Cheques_Sem_Perder_Centavos()
        Assert.Equal({3.33D, 3.33D, 3.34D}, Classe_Financeiro_Contas_Manutencao_Devolucoes_Depositados_v2.Ratear(10D, {100D, 100D, 100D}).ToArray())
        Assert.Equal({2.5D, 7.5D}, Classe_Financeiro_Contas_Manutencao_Devolucoes_Depositados_v2.Ratear(10D, {50D, 150D}).ToArray())
    End Sub

    <Fact>
    Public Sub Devolucao_De_Descontados_Pede_O_Banco_So_Com_Mais_De_Uma_Conta()
        Dim Controlador As New Classe_Financeiro_Contas_Manutencao_Devolucoes_Descontados_v2(Pagar_Receber.Pagar, Tela_De_Origem.Devolucao_Recebimento) With {.Descricao_Historico = "Devolução ao banco"}
        Informar(Controlador.Detalhe_Caixa, 3)
        Informar(Controlador.Detalhe_Plano_Contas3, 40)
        Controlador.Lista_Cheques = New List(Of IFinanceiro_Contas) From {New Financeiro_Contas With {.Ordem = 1}}
        Controlador.Valida_Dados_Devolucao()

        Controlador.Lista_Cheques.Add(New Financeiro_Contas With {.Ordem = 2})
        Assert.Equal("Fornecedor", Campo_Faltando(AddressOf Controlador.Valida_Dados_Devolucao))
    End Sub

    <Fact>
    Public Sub Lote_De_Cartoes_Pede_Nome_De_Ate_20_Caracteres_E_Algum_Cartao()
        Dim Controlador As New Classe_Financeiro_Contas_Manutencao_Cartao_Lote_v2(Pagar_Receber.Receber, Tela_De_Origem.Contas_a_Pagar_e_Receber)
        Dim Cartoes = {New Financeiro_Contas With {.Ordem = 5, .Ordem_Administradora_Cartao = 1}}
        Assert.Equal("Lote", Campo_Faltando(Sub() Controlador.Executar_Acao(Cartoes)))
        Controlador.Nome_Lote = New String("L"c, 21)
        Assert.Throws(Of Campo_Incorreto)(Sub() Controlador.Executar_Acao(Cartoes))
        Controlador.Nome_Lote = "Lote 12"
        Assert.Throws(Of Campo_Incorreto)(Sub() Controlador.Executar_Acao(New Financeiro_Contas() {}))
    End Sub

End Class
