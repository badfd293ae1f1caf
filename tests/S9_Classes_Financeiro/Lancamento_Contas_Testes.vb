Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Lancamento_Contas_Testes

    <Fact>
    Public Sub Conta_So_Passa_Com_Fornecedor_Plano_Valor_E_Vencimento_Desde_A_Emissao()
        Dim Controlador As New Classe_Financeiro_Contas_Lancamento_v2(Pagar_Receber.Pagar, Tela_De_Origem.Contas_A_Pagar)
        Controlador.Linha = New Financeiro_Contas With {.Data_Emissao = New Date(2026, 4, 10), .Data_Vencimento = New Date(2026, 4, 9), .Valor_Total = 80D}

        Dim Falta = Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Controlador.Validar_Conta())
        Assert.Equal("Fornecedor", Falta.Nome_Campo)

        Controlador.Detalhe_Cli_For.Desabilita_Buscas = True
        Controlador.Detalhe_Cli_For.Valor_Salvar = 5
        Controlador.Detalhe_Plano_Contas3.Desabilita_Buscas = True
        Controlador.Detalhe_Plano_Contas3.Valor_Salvar = 5
        Assert.Equal("Vencimento", Assert.Throws(Of Campo_Incorreto)(Sub() Controlador.Validar_Conta()).Nome_Campo)

        Controlador.Linha.Data_Vencimento = New Date(2026, 4, 10)
        Controlador.Validar_Conta()
    End Sub

    <Fact>
    Public Sub Cancelamento_Pede_Motivo_E_So_Serve_A_Conta_Em_Aberto()
        Dim Controlador As New Classe_Financeiro_Contas_Lancamento_v2(Pagar_Receber.Receber, Tela_De_Origem.Contas_A_Receber)
        Controlador.Linha = New Financeiro_Contas With {.Ordem = 3, .Situacao = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Efetivada)}
        Assert.Equal("Motivo", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Controlador.Cancelar_Conta()).Nome_Campo)

        Controlador.Linha.Motivo_Cancelamento = "Lançada em duplicidade"
        Assert.Throws(Of Campo_Incorreto)(Sub() Controlador.Cancelar_Conta())
        Assert.Throws(Of Campo_Incorreto)(Sub() Controlador.Reativar_Conta())
    End Sub

    <Fact>
    Public Sub Busca_Das_Contas_Agrupa_Cheques_Cartoes_E_Titulos_Pelo_Tipo_Para_As_Colunas()
        ' The accounts entry compares each row's group with the group's code (late-bound) to show the cheque, card and discount columns.
        Dim Grupo = Function(T As Tipos_Conta) New View_Financeiro_Contas_Busca With {.Tipo = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(T))}.Tipo_Conta_Grupo
        Assert.Equal(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Tipos_De_Conta_Grupo.Cheque_Proprio_Terceiro), Grupo(Tipos_Conta.Cheque_Pre))
        Assert.Equal(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Tipos_De_Conta_Grupo.Conta_Administradora), Grupo(Tipos_Conta.Cart_o_de_Cr_dito))
        Assert.Equal(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Tipos_De_Conta_Grupo.Desconto_Em_Cheque), Grupo(Tipos_Conta.Carne))
        Assert.Equal(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Tipos_De_Conta_Grupo.Desconto_Em_Cheque), Grupo(Tipos_Conta.Boleto))
        Assert.Equal(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Tipos_De_Conta_Grupo.Padrao), Grupo(Tipos_Conta.Carteira))
    End Sub

    ''' <summary>The lists' "Cliente" column shows the code of the account's customer or supplier, which no account stores itself.</summary>
    <Fact>
    Public Sub Busca_Das_Contas_Mostra_O_Codigo_Do_Cliente_Ou_Fornecedor()
        Dim Visao = S9DbContext.Visoes.Single(Function(V) V.StartsWith("CREATE VIEW View_Financeiro_Contas_Busca "))
        Assert.Contains("F.Codigo AS Codigo_Cliente,", Visao)
        Assert.Contains("LEFT JOIN Cli_For F ON F.Ordem = C.Ordem_Cli_For", Visao)
    End Sub

    ''' <summary>
    ''' The kind boxes of the entry's general tab write the account's kinds (Tipo, Tipo_Conta), from the kinds the
    ''' controller lists; an account typed with any of them is found by the payment screens' search of every kind.
    ''' </summary>
    <Fact>
    Public Sub Tipos_Escolhidos_No_Lancamento_Sao_Gravados_E_Encontrados_Pela_Busca()
        Dim Xaml = Campos_Ligados_Testes.Fonte("Filtro_Contas_Pagar_Receber.xaml")
        Dim Ligados = {"Combo_Tipo_Conta", "Tipo_Parc"}.Select(Function(Caixa) System.Text.RegularExpressions.Regex.Match(Xaml, "x:Name=""" & Caixa & """ ItemsSource=""\{Binding (\w+)\}""[^>]*SelectedValue=""\{Binding Linha\.(\w+)\}""")).ToList()
        Assert.All(Ligados, Sub(L) Assert.Equal("Tipos", L.Groups(1).Value))
        Assert.Equal({"Tipo", "Tipo_Conta"}, Ligados.Select(Function(L) L.Groups(2).Value))

        Dim Controlador As New Classe_Financeiro_Contas_Lancamento_v2(Pagar_Receber.Pagar, Tela_De_Origem.Contas_A_Pagar)
        Dim Contas = Controlador.Tipos.Select(Function(T, I) New Financeiro_Contas With {.Ordem = I + 1, .Tipo = CStr(T.Codigo)}).ToList()
        Dim Busca As New Classe_Financeiro_Contas_Filtros_v2 With {.Tipo_Conta_Boleto = True, .Tipo_Conta_Carne = True, .Tipo_Conta_Carteira = True,
                                                                  .Tipo_Conta_Cheque = True, .Tipo_Conta_Cartao_Credito = True, .Tipo_Conta_Cartao_Debito = True, .Tipo_Conta_Cartao_Convenio = True}
        Assert.NotEmpty(Contas)
        Assert.Equal(Contas.Count, Busca.Aplicar(Contas.AsQueryable()).Count())
    End Sub

    ''' <summary>
    ''' The entry's Total follows the value, discount and interest typed, and the account is written with it, with its
    ''' origin's code (as the "Origem" buttons read it) and with the bank (341) and card administrator (9) typed, by their
    ''' keys, which show their codes again when it is read; a blank plan is refused under the name the screen marks (Plano 3).
    ''' </summary>
    <Fact>
    Public Sub Valor_Digitado_Da_O_Total_Gravado_E_Plano_Em_Branco_Marca_O_Plano_3()
        Dim Cadastros As New Dictionary(Of String, IEnumerable) From {
            {"Bancos", {New Bancos With {.Ordem = 2, .Codigo = "341", .Nome = "Itaú"}}},
            {"Administradoras_Cartao", {New Administradoras_Cartao With {.Ordem = 4, .Codigo = "9", .Nome = "Visa"}}}}
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Controlador As New Classe_Financeiro_Contas_Lancamento_v2(Pagar_Receber.Pagar, Tela_De_Origem.Contas_A_Pagar)
                Controlador.Nova_Linha()
                Controlador.Detalhe_Cli_For.Desabilita_Buscas = True
                Controlador.Detalhe_Cli_For.Valor_Salvar = 5
                Controlador.Linha.Data_Vencimento = Date.Today
                Controlador.Linha.Valor_Base = 250D
                Controlador.Linha.Valor_Desconto = 10D
                Controlador.Linha.Valor_Juros = 4D
                Assert.Equal("Plano 3", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Controlador.Gravar_Linha()).Nome_Campo)
                Controlador.Detalhe_Plano_Contas3.Desabilita_Buscas = True
                Controlador.Detalhe_Plano_Contas3.Valor_Salvar = 200
                Controlador.Detalhe_Banco.Valor_Chave = "341"
                Controlador.Detalhe_Cartao.Valor_Chave = "9"
                Controlador.Gravar_Linha()
                Dim Lida As New Classe_Financeiro_Contas_Lancamento_v2(Pagar_Receber.Pagar, Tela_De_Origem.Contas_A_Pagar)
                Lida.Linha = New Financeiro_Contas With {.Ordem_Banco = 2, .Ordem_Administradora_Cartao = 4}
                Assert.Equal({"341", "9"}, {Lida.Detalhe_Banco.Valor_Chave, Lida.Detalhe_Cartao.Valor_Chave})
            End Sub, Cadastros)
        Dim Gravada = Servidor.Inserida("Financeiro_Contas")
        Assert.Equal({CObj(244D), 2, 4, Classe_Financeiro_Contas_Filtros_v2.Codigo(Tela_De_Origem.Contas_A_Pagar)},
                     {Gravada("Valor_Total"), Gravada("Ordem_Banco"), Gravada("Ordem_Administradora_Cartao"), Gravada("Tela_Origem")})
    End Sub

    ''' <summary>
    ''' "Repetir no próximo mês" refuses an account that is no forecast under the name the screen marks (Conta Prevista);
    ''' a forecast "Luz" of 200 with interest 5 and fine 2 is repeated with its parts, kind and total.
    ''' </summary>
    <Fact>
    Public Sub Conta_Prevista_Repetida_Leva_As_Partes_E_O_Tipo()
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Controlador As New Classe_Financeiro_Contas_Lancamento_v2(Pagar_Receber.Pagar, Tela_De_Origem.Contas_A_Pagar)
                Controlador.Detalhe_Cli_For.Desabilita_Buscas = True
                Controlador.Detalhe_Plano_Contas3.Desabilita_Buscas = True
                Controlador.Linha = New Financeiro_Contas With {.Ordem = 9, .Descricao = "Luz", .Tipo_Conta = "B", .Valor_Base = 200D, .Valor_Juros = 5D, .Valor_Multa = 2D,
                                                               .Valor_Total = 207D, .Ordem_Cli_For = 5, .Ordem_Plano_Contas3 = 200, .Data_Vencimento = Date.Today}
                Assert.Equal("Conta Prevista", Assert.Throws(Of Campo_Incorreto)(Sub() Controlador.Gerar_Conta_Prevista()).Nome_Campo)
                Controlador.Linha.Conta_Prevista = True
                Controlador.Gerar_Conta_Prevista()
            End Sub)
        Dim Gravada = Servidor.Inserida("Financeiro_Contas")
        Assert.Equal({CObj(200D), 5D, 2D, 207D, "B"}, {Gravada("Valor_Base"), Gravada("Valor_Juros"), Gravada("Valor_Multa"), Gravada("Valor_Total"), Gravada("Tipo_Conta")})
    End Sub

End Class
