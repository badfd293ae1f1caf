Imports System.Collections.ObjectModel
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Movimento_Caixa_Testes

    <Fact>
    Public Sub Aba_De_Dinheiro_Lanca_So_Contas_Completas_E_Move_O_Total_Delas()
        Dim Aba As New Classe_Caixa_Movimento_v2.Controlador_Aba_Dinheiro With {.Opcao_Retirada = Opcoes_Informacoes_Dinheiro_Vale_Debito.Conta_Paga}
        Dim Contas = Aba.Controlador_Financeiro_Conta
        Contas.Detalhe_Cli_For.Desabilita_Buscas = True
        Contas.Detalhe_Plano_Contas3.Desabilita_Buscas = True
        Assert.Equal("Fornecedor", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Aba.Adiciona_Lista_Contas_Grid()).Nome_Campo)

        Contas.Detalhe_Cli_For.Valor_Salvar = 7
        Contas.Detalhe_Plano_Contas3.Valor_Salvar = 3
        Contas.Linha.Descricao = "Luz"
        Assert.Equal("Valor", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Aba.Adiciona_Lista_Contas_Grid()).Nome_Campo)

        Contas.Linha.Valor_Total = 80D
        Aba.Adiciona_Lista_Contas_Grid()
        Contas.Detalhe_Cli_For.Valor_Salvar = 7
        Contas.Detalhe_Plano_Contas3.Valor_Salvar = 3
        Contas.Linha.Descricao = "Água"
        Contas.Linha.Valor_Total = 20D
        Aba.Adiciona_Lista_Contas_Grid()
        Assert.Equal(100D, Aba.Valor)
        Assert.Equal(7, CType(Contas.Lista(0), Financeiro_Contas).Ordem_Cli_For)

        Aba.Excluir_Conta_Paga({CType(Contas.Lista(0), Financeiro_Contas)})
        Assert.Equal(20D, Aba.Valor)
    End Sub

    <Fact>
    Public Sub Movimento_Pede_Caixa_Acao_Do_Valor_E_Destino_Diferente_Do_Caixa()
        Dim Movimento As New Classe_Movimento_Caixa_v2
        Movimento.Detalhe_Filial.Desabilita_Buscas = True
        Movimento.Detalhe_Caixa.Desabilita_Buscas = True
        Movimento.Detalhe_Filial.Valor_Salvar = 1
        Assert.Equal("Caixa", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Movimento.Validar()).Nome_Campo)

        Movimento.Detalhe_Caixa.Valor_Salvar = 4
        Movimento.Controlador_Aba_Vale.Valor = 10D
        Assert.Equal("Ação", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Movimento.Validar()).Nome_Campo)

        Movimento.Controlador_Aba_Vale.Acao = Credito_Debito.Sair_Caixa
        Movimento.Controlador_Aba_Cheque.Detalhe_Caixa.Desabilita_Buscas = True
        Movimento.Controlador_Aba_Cheque.Detalhe_Caixa.Valor_Salvar = 4
        Assert.Throws(Of Campo_Incorreto)(Sub() Movimento.Validar())

        Movimento.Controlador_Aba_Cheque.Detalhe_Caixa.Valor_Salvar = 5
        Movimento.Validar()
    End Sub

    <Fact>
    Public Sub Aba_De_Cartoes_Soma_O_Que_Entra_E_O_Que_Sai()
        Dim Aba As New Classe_Caixa_Movimento_v2.Controlador_Aba_Cartao_Credito
        Aba.Controlador_Recebimento_Pagamento_Cartao.Lista_Formas_Contas.Add(New Financeiro_Formas_Recebimento_Pagamento_Contas_v2 With {.Valor = 30D})
        Aba.Controlador_Recebimento_Pagamento_Cartao.Lista_Formas_Contas.Add(New Financeiro_Formas_Recebimento_Pagamento_Contas_v2 With {.Valor = 12.5D})
        Aba.Parcelas_Remover = New ObservableCollection(Of IFinanceiro_Contas)({New Financeiro_Contas With {.Valor_Total = 40D}})
        Assert.Equal(42.5D, Aba.Valor_Adicionar)
        Assert.Equal(40D, Aba.Valor_Remover)
        Assert.Equal(1, JaltaRio_Funcoes.Ex_Enumeradores.Ler_Adicional(Credito_Debito.Entrar_Caixa))
        Assert.Equal(-1, JaltaRio_Funcoes.Ex_Enumeradores.Ler_Adicional(Credito_Debito.Debito))
    End Sub

    ''' <summary>
    ''' Cheques deposited from the register are deposited in the bank account, each with its bank entry, the credit of its
    ''' value, as the return of deposited cheques and the consolidation read them.
    ''' </summary>
    <Fact>
    Public Sub Cheques_Depositados_Ficam_Depositados_Com_O_Credito_Na_Conta_Bancaria()
        Dim Cheques = {New Financeiro_Contas With {.Ordem = 8, .Ordem_Cli_For = 5, .Cheque_Numero = "101", .Valor_Total = 150D},
                       New Financeiro_Contas With {.Ordem = 9, .Ordem_Cli_For = 6, .Cheque_Numero = "102", .Valor_Total = 250D}}
        Using Servidor As New Sem_Servidor, Contexto As New S9DbContext(Sem_Servidor.Conexao)
            For Each Cheque In Cheques
                Classe_Caixa_Movimento_v2.Controlador_Aba_Contas.Depositar(Contexto, Cheque, 1, 2, #5/4/2026#, "")
            Next
            Dim Lancamentos = Contexto.Set(Of Financeiro_Contas_Bancarias_Lancamentos)().Local.ToList()

            Assert.All(Cheques, Sub(C) Assert.Equal({Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Depositada), "1"}, {C.Situacao, C.Ordem_Conta_Bancaria.ToString()}))
            Assert.Equal(Lancamentos.Select(Function(L) L.Ordem), Cheques.Select(Function(C) C.Ordem_Lancamento_Bancario))
            Assert.Equal({150D, 250D}, Lancamentos.Select(Function(L) L.Valor))
            Assert.Equal({"101", "102"}, Lancamentos.Select(Function(L) L.Numero_Documento))
            Assert.Equal({"101", "102"}, Lancamentos.Select(Function(L) L.Cheque_Numero))
            Assert.All(Lancamentos, Sub(L) Assert.Equal({1, 2}, {L.Ordem_Conta_Bancaria, L.Ordem_Filial}))
            Assert.All(Lancamentos, Sub(L) Assert.Equal(Classe_Financeiro_Contas_Filtros_v2.Codigo(Credito_Debito.Credito), L.Credito_Debito))
        End Using
    End Sub

    ''' <summary>
    ''' A convênio slip added on its tab and written by the movement is found by the tab's own take-out (a payable of
    ''' the convênio card kind, open in the register), and by the administrator of the card chosen, which the log names.
    ''' </summary>
    <Fact>
    Public Sub Cartao_De_Convenio_Gravado_E_Achado_Pela_Retirada_Da_Aba()
        Dim Movimento As Classe_Movimento_Caixa_v2 = Nothing
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Movimento = New Classe_Movimento_Caixa_v2
                Movimento.Detalhe_Caixa.Desabilita_Buscas = True
                Movimento.Detalhe_Caixa.Valor_Salvar = 4
                Dim Adicionar As New Classe_Formas_Recebimento_Pagamento_Parcela_Cartao_v2(Pagar_Receber.Pagar) With {.Tipo_Conta = Tipos_Conta.Cart_o_de_Conv_nio, .Valor = 25D}
                Adicionar.Detalhe_Cartao.Desabilita_Buscas = True
                Adicionar.Detalhe_Cartao.Valor_Salvar = 9
                Adicionar.Adicionar_Cartao()
                Movimento.Controlador_Aba_Cartao_Convenio.Controlador_Recebimento_Pagamento_Cartao.Lista_Formas_Contas = Adicionar.Lista_Formas_Contas
                Assert.True(Movimento.Efetivar_Movimentacao().Result)
            End Sub, New Dictionary(Of String, IEnumerable) From {{"Administradoras_Cartao", {New Administradoras_Cartao With {.Ordem = 9, .Codigo = "V1"}}}})

        Dim Retirada As New Classe_Financeiro_Contas_Cartoes(Pagar_Receber.Pagar, Tela_De_Origem.Caixa)
        With Retirada.Pesquisa_Filtro
            .Tipo_Conta_Cartao_Credito = False
            .Tipo_Conta_Cartao_Debito = False
            .Situacao_Em_Aberto = True
            .Check_Caixa = True
            .Detalhe_Caixa.Desabilita_Buscas = True
            .Detalhe_Caixa.Valor_Salvar = 4
            .Detalhe_Adm_Cartao.Desabilita_Buscas = True
            .Detalhe_Adm_Cartao.Valor_Salvar = "V1"
        End With
        Dim Conta = CType(Movimento.Controlador_Aba_Cartao_Convenio.Controlador_Financeiro_Conta.Lista(0), Financeiro_Contas)
        Assert.Equal(Retirada.Codigo_Pagar_Receber, Conta.Pagar_Receber)
        Assert.Single(Retirada.Pesquisa_Filtro.Aplicar({Conta}.AsQueryable()))
    End Sub

    ''' <summary>The add screens' total (bound as Total_Formas_Contas) follows the cheques added: 30,00 and 20,00 show 50,00.</summary>
    <Fact>
    Public Sub Tela_De_Adicionar_Cheques_Mostra_O_Total_Dos_Cheques()
        Dim Cheques As New Classe_Formas_Recebimento_Pagamento_Parcela_Cheque_v2(Pagar_Receber.Receber, True) With {.Tipo_Conta = Tipos_Conta.Cheque_A_Vista}
        Dim Avisados As New List(Of String)
        AddHandler Cheques.PropertyChanged, Sub(O, E) Avisados.Add(E.PropertyName)
        Cheques.Detalhe_Banco.Desabilita_Buscas = True
        Cheques.Detalhe_Banco.Valor_Salvar = 1
        For Each Valor In {30D, 20D}
            Cheques.Codigo_Cheque = "10" & Valor
            Cheques.Valor = Valor
            Cheques.Adicionar_Cheque()
        Next
        Assert.Equal(50D, CallByName(Cheques, "Total_Formas_Contas", CallType.Get))
        Assert.Equal(2, Avisados.Where(Function(P) P = "Total_Formas_Contas").Count())
    End Sub

End Class
