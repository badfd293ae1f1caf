Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports System.Text.RegularExpressions
Imports Xunit

Public Class Conta_Caderno_Manutencao_Testes

    <Fact>
    Public Sub Manutencao_Busca_Pede_O_Cliente_E_Nao_Da_Desconto_Acima_Do_Valor_Nao_Recebido()
        Dim Controlador As New Classe_Financeiro_Conta_Caderno_Manutencao_v2(Pagar_Receber.Receber, Tela_De_Origem.Manutencao_Contas)
        Assert.Equal("Cliente", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Controlador.Pesquisar(False, False)).Nome_Campo)

        Controlador.Lista_Selecionados = New List(Of View_Financeiro_Contas_Busca_Conta_Caderno) From {New View_Financeiro_Contas_Busca_Conta_Caderno With {.Valor_Base = 50D, .Valor_Pago = 30D}}
        Controlador.Tipo_Baixa = Tipo_Baixa_Conta_Caderno.Desconto
        Controlador.Valor_Baixar = 25D
        Assert.Equal("Valor a Baixar", Assert.Throws(Of Campo_Incorreto)(Sub() Controlador.Validar_Linha()).Nome_Campo)
        Controlador.Valor_Baixar = 20D
        Controlador.Validar_Linha()

        ' A discount receives nothing: its settlement goes through with nothing paid.
        Controlador.Transfere_Configuracoes_Formas_Recebimento_Pagamento()
        Controlador.Preenche_Informacoes_Valor()
        Controlador.Formas_Recebimento_Pagamento.Confirmar_Recebimento(True)
        Assert.Equal(0D, Controlador.Formas_Recebimento_Pagamento.Linha.Valor_Total)
    End Sub

    <Fact>
    Public Sub Baixa_Paga_Desconta_Acresce_Ou_Retira_Pelo_Tipo_E_Fecha_O_Que_Nada_Deve()
        Dim Efetivada = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Efetivada)
        Dim Novo = Function() New View_Financeiro_Contas_Busca_Conta_Caderno With {.Ordem = 5, .Valor_Base = 50D, .Valor_Pago = 10D, .Qtde_Base = 10D, .Qtde_Paga = 2D,
                                                                                  .Situacao = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)}
        Dim Data = New Date(2026, 6, 15)
        Dim Recebidos As New Dictionary(Of Integer, Decimal) From {{5, 40D}}

        Dim Recebido = Novo()
        Classe_Financeiro_Conta_Caderno_Manutencao_v2.Baixar_Lancamentos({Recebido}, Tipo_Baixa_Conta_Caderno.Recebimento, 0D, 0D, Recebidos, Data)
        Assert.Equal({50D, 10D}, {Recebido.Valor_Pago, Recebido.Qtde_Paga})
        Assert.Equal(Efetivada, Recebido.Situacao)
        Assert.Equal(Data, Recebido.Data_Pagamento.Value)

        Dim Descontados = {Novo(), New View_Financeiro_Contas_Busca_Conta_Caderno With {.Ordem = 6, .Valor_Base = 5D}}
        Classe_Financeiro_Conta_Caderno_Manutencao_v2.Baixar_Lancamentos(Descontados, Tipo_Baixa_Conta_Caderno.Desconto, 9D, 0D, Recebidos, Data)
        Assert.Equal({42D, 4D}, Descontados.Select(Function(L) L.Valor_Base))
        Assert.NotEqual(Efetivada, Descontados(0).Situacao)

        Dim Acrescido = Novo()
        Classe_Financeiro_Conta_Caderno_Manutencao_v2.Baixar_Lancamentos({Acrescido}, Tipo_Baixa_Conta_Caderno.Acrescimo, 5D, 0D, Recebidos, Data)
        Assert.Equal(55D, Acrescido.Valor_Base)

        Dim Retirado = Novo()
        Classe_Financeiro_Conta_Caderno_Manutencao_v2.Baixar_Lancamentos({Retirado}, Tipo_Baixa_Conta_Caderno.Sangria_Valor_Cliente_Nao_Recebeu, 0D, 8D, Recebidos, Data)
        Assert.Equal({10D, 2D}, {Retirado.Valor_Base, Retirado.Qtde_Base})
        Assert.Equal(Efetivada, Retirado.Situacao)
    End Sub

    <Fact>
    Public Sub Recebimento_Menor_Fica_Em_Aberto_No_Lancamento_Sem_Nova_Conta_Duas_Vezes()
        ' Caderno 1 of 100,00 received by 60,00, then by 30,00 on the same screen: the settlement has partial receipts off
        ' (the payment screen announces no new account), confirms the smaller value and leaves the rest on the entry; the
        ' second with 10,00 of discount typed on the payment screen, which lowers the entry to 90,00 and closes it. Each
        ' settlement is written for what came in, so the cash register report counts no other form.
        Dim Controlador As Classe_Financeiro_Conta_Caderno_Manutencao_v2 = Nothing
        Consultas_Traduzidas_Testes.Servidor(Sub() Controlador = New Classe_Financeiro_Conta_Caderno_Manutencao_v2(Pagar_Receber.Receber, Tela_De_Origem.Manutencao_Contas))
        Dim Pago = 0D
        For Each Valor In {60D, 30D}
            Dim Caderno1 As New View_Financeiro_Contas_Busca_Conta_Caderno With {.Ordem = 5, .Ordem_Cli_For = 1, .Ordem_Filial = 3, .Descricao = "Caderno 1", .Valor_Base = 100D, .Valor_Pago = Pago}
            Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
                Sub()
                    Controlador.Lista_Selecionados = New List(Of View_Financeiro_Contas_Busca_Conta_Caderno) From {Caderno1}
                    Controlador.Transfere_Configuracoes_Formas_Recebimento_Pagamento()
                    Controlador.Preenche_Informacoes_Valor()
                    Dim Formas = Controlador.Formas_Recebimento_Pagamento
                    Assert.False(Formas.Configuracoes.Permite_Recebimento_Parcial)
                    Formas.Linha.Dinheiro_Valor = Valor
                    Formas.Detalhe_Caixa.Valor_Salvar = 1
                    If Pago > 0 Then Formas.Desconto = 10D
                    Formas.Confirmar_Recebimento(True)
                    Assert.True(Controlador.Gravar_Baixa().Result)
                End Sub, New Dictionary(Of String, IEnumerable) From {{"View_Financeiro_Contas_Busca_Conta_Caderno", {Caderno1}}})
            Assert.Equal(Valor, CDec(Servidor.Inserida("Financeiro_Formas_Recebimento_Pagamento_v2")("Valor_Total")))
            Dim Atualizacao = Servidor.Comandos.Single(Function(C) C.StartsWith("UPDATE [dbo].[View_Financeiro_Contas_Busca_Conta_Caderno]"))
            Dim Atualizada = Servidor.Atualizada("View_Financeiro_Contas_Busca_Conta_Caderno")
            Pago = CDec(Atualizada(Regex.Match(Atualizacao, "\[Valor_Pago\] = (@\d+)").Groups(1).Value))
            If Valor = 30D Then Assert.Equal(90D, CDec(Atualizada(Regex.Match(Atualizacao, "\[Valor_Base\] = (@\d+)").Groups(1).Value)))
            Assert.DoesNotContain(Servidor.Comandos, Function(C) C.StartsWith("INSERT [dbo].[Financeiro_Contas]("))
        Next
        Assert.Equal(90D, Pago)
    End Sub

End Class
