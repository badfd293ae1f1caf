Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Movimento.Telas
Imports S9_Funcoes.Seguranca
Imports S9_Telas

''' <summary>
''' The main window: the main menu with the screens the program offers. The screens find it by reflection on
''' Application.Current.MainWindow (the "Menu_3" name, Menu_Principal, the SubMenu_* items, Fechar_Todas_Janelas).
''' Nothing opens before the licence checks have passed.
''' </summary>
Public Class Menu_3_Principal

    Public ReadOnly Property SubMenu_Movimento_Entradas As New JaltaRioMenu_Principal_Item With {.Name = "SubMenu_Movimento_Entradas", .Header = "Entradas"}
    Public ReadOnly Property SubMenu_Movimento_Encomendas_Encomendas As New JaltaRioMenu_Principal_Item With {.Name = "SubMenu_Movimento_Encomendas_Encomendas", .Header = "Encomendas"}
    Public ReadOnly Property SubMenu_Cad_ProdServ As New JaltaRioMenu_Principal_Item With {.Name = "SubMenu_Cad_ProdServ", .Header = "Produtos e Serviços"}
    Public ReadOnly Property SubMenu_Cad_Relatorios_CliFor_Cred_Cli As New JaltaRioMenu_Principal_Item With {.Name = "SubMenu_Cad_Relatorios_CliFor_Cred_Cli", .Header = "Créditos de Clientes"}
    Public ReadOnly Property SubMenu_Relatorios As New JaltaRioMenu_Principal_Item With {.Name = "SubMenu_Relatorios", .Header = "Relatórios"}
    Public ReadOnly Property SubMenu_Fiscal_SAT As New JaltaRioMenu_Principal_Item With {.Name = "SubMenu_Fiscal_SAT", .Header = "SAT"}
    Public ReadOnly Property SubMenu_Escritorio_Bridge As New JaltaRioMenu_Principal_Item With {.Name = "SubMenu_Escritorio_Bridge", .Header = "Bridge"}

    Private Sub Menu_3_Principal_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Menu_Principal.Conteudo_Inicial = New Menu_UC_Boas_Vindas

        ' A check that cannot be made (the licence data unreadable ...) counts as not met.
        Dim Liberado As Boolean
        Try
            Liberado = Verificacao_Licenca.Verificar(Menu_Principal)
        Catch ex As Exception
            MessageBox.Show(Me, "Não foi possível verificar a licença do sistema." & vbNewLine & ex.Message, "Atenção", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        If Not Liberado Then
            Application.Current.Shutdown()
            Exit Sub
        End If

        Montar_Menu()
        ' The notice board opens first, docked under Escritório.
        Abrir(Menu_Principal.Escritorio, "Quadro de Avisos", "Quadro_Avisos", Function() New CountSearchScreen)
    End Sub

    ''' <summary>
    ''' The menu: one line per screen (the item it sits under, its title, its security name, how it is built). A screen
    ''' joins the menu when its files come into the build.
    ''' </summary>
    Private Sub Montar_Menu()
        Menu_Principal.Movimento.Items.Add(SubMenu_Movimento_Entradas)
        Menu_Principal.Movimento.Items.Add(SubMenu_Movimento_Encomendas_Encomendas)
        Menu_Principal.Cadastros.Items.Add(SubMenu_Cad_ProdServ)
        Menu_Principal.Cadastros.Items.Add(SubMenu_Cad_Relatorios_CliFor_Cred_Cli)
        Entrada(Menu_Principal.Escritorio, "Quadro de Avisos", "Quadro_Avisos", Function() New CountSearchScreen)
        Entrada(Menu_Principal.Movimento, "Saídas", "Saidas", Function() If(Ambiente.Fiscal.Geral.Executando_Fiscal, New Tela_Movimento_Saida_Fiscal(S9_Ambiente.Enumerador.Movimento.Telas.Telas_Movimento.Saida_Fiscal), New Tela_Movimento_Saida))
        Entrada(Menu_Principal.Movimento, "Saídas - NFC-e", "Saidas", Function() New Tela_Movimento_Saida_NFCe_Fiscal)
        Entrada(Menu_Principal.Movimento, "Cotação de Compra - Busca", "Cotacao_Compra", Function() New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Movimento_Cotacao_Compra, S9_Classe_Dados.Movimento_Cotacao_Compra, S9_Classes.Classe_Movimento_Cotacao_Compra, Tela_Cotacao_Compra)("Cotação de Compra - Busca", {"Busca_Simples_Cotacao_Compra"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Descricao"))
        Entrada(Menu_Principal.Movimento, "Frente de Caixa", "Saidas", Function() If(Ambiente.Fiscal.Geral.Executando_Fiscal, New Tela_Movimento_Layout_Saida_Mercado_Fiscal(S9_Ambiente.Enumerador.Movimento.Telas.Telas_Movimento.Saida_ECF), New Tela_Movimento_Layout_Saida_Mercado(True, S9_Ambiente.Enumerador.Movimento.Telas.Telas_Movimento.Movimento_Saida)))
        Entrada(Menu_Principal.Movimento, "Acerto de Consignação - Saídas", "Consignacao_Acerto_Saida", Function() New DockableScreen3(S9_Ambiente.Enumerador.Tipos_Operacao.Saida))
        Entrada(Menu_Principal.Movimento, "Acerto de Consignação - Entradas", "Consignacao_Acerto_Entrada", Function() New DockableScreen3(S9_Ambiente.Enumerador.Tipos_Operacao.Entrada))
        Entrada(Menu_Principal.Movimento, "Correção de Consignações", "Correcao_Consignacao", Function() New CorrecaoConsignacaoScreen)
        Entrada(Menu_Principal.Movimento, "FCI: Gerar Arquivo e Retorno", "Arquivo_FCI", Function() New FciFileScreen)
        Entrada(Menu_Principal.Movimento, "FCI: Manutenção", "Manutencao_FCI", Function() New AttachableScreen)
        Entrada(Menu_Principal.Movimento, "Exportar Saídas", "Exportar_Saidas", Function() New Tela_Exportar_Saidas)
        Entrada(Menu_Principal.Movimento, "Importar Saídas", "Importar_Saidas", Function() New Tela_Importacao_Saidas)
        Entrada(SubMenu_Movimento_Entradas, "Entradas", "Entradas", Function() New Tela_Movimento_Entrada)
        Entrada(SubMenu_Movimento_Encomendas_Encomendas, "Encomendas", "Encomendas", Function() New Tela_Movimento_Encomendas)
        Entrada(SubMenu_Movimento_Encomendas_Encomendas, "Verificação de Estoque", "Encomendas_Valida_Estoque", Function() New Tela_Encomenda_Valida_Estoque)
        Entrada(SubMenu_Movimento_Encomendas_Encomendas, "Pedido de Compra", "Encomendas_Pedido_Compra", Function() New Tela_Encomenda_Pedido_Compra)
        Entrada(Menu_Principal.Movimento, "Transferência entre Filiais - Busca", "Transferencia_Filiais", Function() New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Movimento, S9_Classe_Dados.Movimento_Transferencia_Detalhes, S9_Classes.Classe_Saida_Tela_Transferencia, Tela_Transferencia_Entre_Filiais)("Transferência entre Filiais - Busca", {"Busca_Simples_Transferencia_Filiais", "Busca_Completa_Transferencia_Filiais"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New Tela_Transferencia_Entre_Filiais_Busca_Filtro_Completo(), Nothing, Nothing, False, False, New Tela_Transferencia_Entre_Filiais_Busca_Filtro_Simples(), "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Todas, New S9_Classes.Classe_Saida_Tela_Transferencia(False), Nothing, Nothing, "Movimento_Transferencia", Nothing))
        Entrada(Menu_Principal.Movimento, "Contas a Pagar", "Lancamento_Contas_Pagar", Function() New AccountEntryScreen(S9_Ambiente.Enumerador.Financeiro.Pagar_Receber.Pagar))
        Entrada(Menu_Principal.Movimento, "Contas a Receber", "Lancamento_Contas_Receber", Function() New AccountEntryScreen(S9_Ambiente.Enumerador.Financeiro.Pagar_Receber.Receber))
        Entrada(Menu_Principal.Movimento, "Recebimento Avulso", "Saidas", Function() New Tela_Recebimento_Avulso(True))
        Entrada(Menu_Principal.Movimento, "Movimento de Caixa", "Caixa_Movimento", Function() If(Ambiente.Fiscal.Geral.Executando_Fiscal, New Tela_Caixa_Movimento_Fiscal, New Tela_Caixa_Movimento_v2))
        Entrada(Menu_Principal.Movimento, "Crédito de Clientes e Fornecedores", "Credito_Cli_For", Function() New DockedScreen)
        Entrada(SubMenu_Cad_ProdServ, "Produtos e Serviços - Busca", "Prod_Serv", Function() New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Prod_Serv, S9_Classe_Dados.Prod_Serv_Busca, S9_Classes.Classe_ProdServ, Tela_ProdServ)("Produtos - Busca", {"Busca_Simples_ProdServ", "Busca_Media_ProdServ", "Busca_Completa_ProdServ"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", If(Ambiente.Fiscal.Geral.Executando_Fiscal, New Tela_ProdServ_Busca_Filtro_Fiscal, New Tela_ProdServ_Busca_Filtro), Nothing, Function() If(Ambiente.Fiscal.Geral.Executando_Fiscal, New Tela_ProdServ_Fiscal, New Tela_ProdServ), False, False, New UC_ProdServ_Filtro_Texto_Adicional, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Todos, New S9_Classes.Classe_ProdServ(False, False), Nothing, Nothing, "", Nothing))
        Entrada(SubMenu_Cad_ProdServ, "Remarcação de Preços - Busca", "Remarcacao_Precos", Function() New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Remarcacao_Precos, S9_Classe_Dados.Remarcacao_Precos, S9_Classes.Classe_Remarcacao_Preco, Tela_Remarcacao_Preco)("Remarcação de Preços - Busca", {"Busca_Simples"}, "", "Estilo_Borda_Externa_Cadastro", "Nome", UserControl_Botoes_Adicionais:=New UC_Remarcacao_Preco_Botoes_Adicionais))
        Entrada(SubMenu_Cad_ProdServ, "Validar EAN", "Validar_EAN", Function() New ValidateEanScreen)
        Entrada(Menu_Principal.Escritorio, "Mala Direta - Seleção por E-mail", "Mala_Direta_Selecao", Function() New Tela_MalaDireta_Email_Selecao)
        Entrada(Menu_Principal.Cadastros, "Cidades", "Cidades", Function() New Tela_Cidades)
        Entrada(Menu_Principal.Cadastros, "Cotações", "Cotacoes", Function() New Tela_Cotacoes)
        Entrada(Menu_Principal.Cadastros, "Tabelas de Preço - Busca", "Configurar_Tabelas_Precos", Function() New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Tabelas_Preco, S9_Classe_Dados.Tabelas_Preco, S9_Classes.Classe_Tabelas_Preco, Tela_Configura_Preco)("Tabelas de Preço - Busca", {"Busca_Simples"}, "", "Estilo_Borda_Externa_Cadastro", "Nome", Nothing, Nothing, Function() If(Ambiente.Fiscal.Geral.Executando_Fiscal, New Tela_Configura_Preco_Fiscal, New Tela_Configura_Preco), False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Todas))
        Entrada(Menu_Principal.Cadastros, "Apagar Tabela de Preço", "Apagar_Tabela_Preco", Function() New Tela_Apagar_Tabela_Preco)
        Entrada(Menu_Principal.Cadastros, "Inativar Clientes", "Inativar_Clientes", Function() New Tela_Rotina_Inativar_Cliente)
        Entrada(Menu_Principal.Cadastros, "Análise de Crédito Pendente", "Analise_Credito_Pendente", Function() New Tela_Analise_Credito_Pendente)
        Entrada(Menu_Principal.Cadastros, "Plano de Contas Nível 1", "Plano_Contas1", Function() New Tela_Plano_Contas_Nivel1_Basico)
        Entrada(Menu_Principal.Cadastros, "Plano de Contas Nível 2", "Plano_Contas2", Function() New Tela_Plano_Contas_Nivel2_Basico)
        Entrada(Menu_Principal.Cadastros, "Plano de Contas Nível 1 - Busca", "Plano_Contas1", Function() New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Plano_Contas1, S9_Classe_Dados.Plano_Contas1, S9_Classes.Classe_Plano_Contas1, Tela_Plano_Contas_Nivel1)("Plano de Contas Nível 1 - Busca", {"Busca_Simples"}, "", "Estilo_Borda_Externa_Financeiro", "Nome", Nothing, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Normal))
        Entrada(Menu_Principal.Cadastros, "Plano de Contas Nível 2 - Busca", "Plano_Contas2", Function() New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Plano_Contas2, S9_Classe_Dados.Plano_Contas2, S9_Classes.Classe_Plano_Contas2, Tela_Plano_Contas_Nivel2)("Plano de Contas Nível 2 - Busca", {"Busca_Simples"}, "", "Estilo_Borda_Externa_Financeiro", "Nome", Nothing, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Normal))
        Entrada(Menu_Principal.Cadastros, "Ver Plano de Contas", "Plano_Contas1", Function() New Tela_Ver_Plano_Contas)
        Entrada(Menu_Principal.Cadastros, "Plano de Contas Nível 3 - Busca", "Plano_Contas3", Function() New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Plano_Contas3, S9_Classe_Dados.Plano_Contas3, S9_Classes.Classe_Plano_Contas3, Tela_Plano_Contas_Nivel3)("Plano de Contas Nível 3 - Busca", {"Busca_Simples"}, "", "Estilo_Borda_Externa_Financeiro", "Nome", Nothing, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Normal))
        Entrada(Menu_Principal.Cadastros, "Administradoras de Cartões - Busca", "Cartoes", Function() New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Administradoras_Cartao, S9_Classe_Dados.Administradoras_Cartao, S9_Classes.Classe_Administradora_Cartoes, Tela_Cartoes)("Administradoras de Cartões - Busca", {"Busca_Simples"}, "", "Estilo_Borda_Externa_Financeiro", "Nome", New Tela_Cartoes_Busca_Filtro, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Normal))
        Entrada(Menu_Principal.Cadastros, "Metas de Vendas - Busca", "Meta_Vendas_Cadastro", Function() New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Meta_Venda, S9_Classe_Dados.Meta_Venda, S9_Classes.Classe_Meta_Vendas, Tela_Meta_Vendas)("Metas de Vendas - Busca", {"Busca_Simples_Meta_Vendas"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New MetaVendasBuscaFiltro, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, True))
        Entrada(Menu_Principal.Cadastros, "Centro de Custos - Busca", "Centro_Custo", Function() New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Centro_Custo, S9_Classe_Dados.Centro_Custo, S9_Classes.Classe_Centro_Custo, CostCenterScreen)("Centro de Custos - Busca", {"Busca_Simples_Centro_Custos", "Busca_Completa_Centro_Custos"}, "", "Estilo_Borda_Externa_Financeiro", "Nome", Nothing, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Normal))
        Entrada(Menu_Principal.Cadastros, "Operações de Entrada - Busca", "Operacoes_Entrada", Function() Busca_Operacoes("Operações de Entrada - Busca", S9_Ambiente.Enumerador.Tipos_Operacao.Entrada, If(Ambiente.Fiscal.Geral.Executando_Fiscal, New Tela_Operacoes_Entrada_Busca_Filtro_Fiscal, New Tela_Operacoes_Entrada_Busca_Filtro)))
        Entrada(Menu_Principal.Cadastros, "Operações de Saída - Busca", "Operacoes_Saida", Function() Busca_Operacoes("Operações de Saída - Busca", S9_Ambiente.Enumerador.Tipos_Operacao.Saida, If(Ambiente.Fiscal.Geral.Executando_Fiscal, New Tela_Operacoes_Saida_Busca_Filtro_Fiscal, New Tela_Operacoes_Saida_Busca_Filtro)))
        Entrada(Menu_Principal.Cadastros, "Classes de Impostos de Entrada - Busca", "Classes_Impostos_Entrada", Function() Busca_Classes_Impostos("Classes de Impostos de Entrada - Busca", S9_Ambiente.Enumerador.Tipos_Operacao.Entrada))
        Entrada(Menu_Principal.Cadastros, "Classes de Impostos de Saída - Busca", "Classes_Impostos_Saida", Function() Busca_Classes_Impostos("Classes de Impostos de Saída - Busca", S9_Ambiente.Enumerador.Tipos_Operacao.Saida))
        Entrada(Menu_Principal.Cadastros, "Clientes / Fornecedores - Busca", "Cli_For", Function() New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Cli_For, S9_Classe_Dados.Cli_For_Movimento, S9_Classes.Classe_Cli_For, Tela_Cli_For)("Clientes / Fornecedores - Busca", {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "", "", "Nome", New CustomerSupplierSearchFilterView, Nothing, Function() If(Ambiente.Fiscal.Geral.Executando_Fiscal, New Tela_Cli_For_Fiscal, New Tela_Cli_For), False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Todas, New S9_Classes.Classe_Cli_For(False, False)))
        Entrada(Menu_Principal.Cadastros, "Funcionários - Busca", "Funcionarios", Function() New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Funcionarios, S9_Classe_Dados.Funcionarios, S9_Classes.Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca", {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"}, "", "", "Nome", New Tela_Funcionarios_Busca_Filtro, Nothing, Function() If(Ambiente.Fiscal.Geral.Executando_Fiscal, New Tela_Funcionarios_Fiscal, New Tela_Funcionarios), False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Todas, New S9_Classes.Classe_Funcionarios(False, False)))
        Entrada(Menu_Principal.Cadastros, "Grupos de Funcionários", "Funcionarios", Function() New Tela_Pessoas_Funcionarios)
        Entrada(Menu_Principal.Cadastros, "Contas Bancárias - Busca", "Contas_Bancarias", Function() New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Contas_Bancarias, S9_Classe_Dados.Contas_Bancarias, S9_Classes.Classe_Contas_Bancarias, Tela_Contas_Bancarias)("Contas Bancárias - Busca", {"Busca_Simples"}, "", "Estilo_Borda_Externa_Financeiro", "Nome", Nothing, Nothing, Function() If(Ambiente.Fiscal.Geral.Executando_Fiscal, New Tela_Contas_Bancarias_Fiscal, New Tela_Contas_Bancarias), False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Todas))
        Entrada(Menu_Principal.Cadastros, "Transportadoras - Busca", "Transportadoras", Function() New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Frete, S9_Classe_Dados.Frete_Transportadora_Busca, S9_Classes.Classe_Frete_Transportadora, UC_Tela_Transportadora)("Transportadoras - Busca", {"Busca_Simples_Transporte"}, "", "", "Nome", New UC_Frete_Busca_Filtro_Transportadora, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Todas, New S9_Classes.Classe_Frete_Transportadora))
        Entrada(Menu_Principal.Cadastros, "Fretes Próprios - Busca", "Fretes", Function() New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Frete, S9_Classe_Dados.View_Frete_Proprio_Busca, S9_Classes.Classe_Frete_Transporte_Proprio, UC_Tela_Frete)("Fretes Próprios - Busca", {"Busca_Simples_Frete"}, "", "", "Nome", New UC_Frete_Busca_Filtro_Transporte_Proprio))
        Entrada(Menu_Principal.Cadastros, "Caixas - Busca", "Caixas", Function() New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Caixas, S9_Classe_Dados.Caixas, S9_Classes.Classe_Caixas, Tela_Caixas)("Caixas - Busca", {"Busca_Simples"}, "", "Estilo_Borda_Externa_Financeiro", "Nome", Nothing, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Todas))
        Entrada(Menu_Principal.Cadastros, "Funcionários - Consulta", "Funcionarios", Function() New Tela_Funcionarios_Selecao)
        Entrada(Menu_Principal.Cadastros, "Contas de Consumo - Busca", "Contas_Consumo", Function() New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Contas_Consumo, S9_Classe_Dados.Contas_Consumo_Detalhe, S9_Classes.Classe_Contas_Consumo, ConsumptionItemsScreen)("Contas de Consumo - Busca", {"Busca_Simples"}, "", "Estilo_Borda_Externa_Financeiro", "NF_Numero", New TelaContasConsumoBuscaFiltro, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Todas))
        Entrada(Menu_Principal.Cadastros, "Parâmetros da Filial - Busca", "Parametros_Filial", Function() New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Filiais, S9_Classe_Dados.Filiais, S9_Classes.Classe_Filial, Tela_Parametros_Filial)("Parâmetros da Filial - Busca", {"Busca_Simples"}, "", "Estilo_Borda_Externa_Cadastro", "Nome", Nothing, Nothing, Function() If(Ambiente.Fiscal.Geral.Executando_Fiscal, New Tela_Parametros_Filial_Fiscal, New Tela_Parametros_Filial), False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Normal))
        Entrada(Menu_Principal.Cadastros, "Assistente para Nova Filial", "Parametros_Filial", Function() New Tela_Assistente_Nova_Filial)
        Entrada(Menu_Principal.Cadastros, "Passos de Cobrança", "Config_Passos_Cobranca", Function() New Tela_Passos_De_Cobranca)
        Entrada(Menu_Principal.Escritorio, "Mensagens - Painel", "Mensagens", Function() New MessagesPanel)
        Entrada(Menu_Principal.Escritorio, "Calculadora", "Calculadora", Function() New UC_Calculadora)
        Entrada(SubMenu_Cad_ProdServ, "Alterar Dados", "Alterar_Dados", Function() New Tela_ProdServ_Alteracoes)
        Entrada(SubMenu_Cad_ProdServ, "Lançar Promoções", "Lancar_Promocoes", Function() New Tela_ProdServ_Lancar_Promocao)
        Entrada(SubMenu_Cad_ProdServ, "Lançamento de Preços", "Lancamento_Precos", Function() New Tela_Lanca_Preco)
        Entrada(SubMenu_Cad_ProdServ, "Produtos e Serviços - Busca Rápida", "Prod_Serv", Function() New Tela_ProdServ_Busca)
        Entrada(SubMenu_Cad_ProdServ, "Manutenção de Séries", "Prod_Serv", Function() New Tela_Manutencao_Series)
        Entrada(SubMenu_Cad_ProdServ, "Recuperar Remarcação de Preços (XML)", "Remarcacao_Precos", Function() New Tela_Recuperar_Remarcacao_Preco_XML)
        Entrada(SubMenu_Cad_ProdServ, "Cálculo do Preço de Venda - Simplificado", "Calcula_Preco_Venda_Simplificado", Function() New Tela_Calculo_Preco_Venda_Simplificado)
        Entrada(SubMenu_Cad_ProdServ, "Cálculo do Preço de Venda - Completo", "Calcula_Preco_Venda_Completo", Function() New Tela_Calculo_Preco_Venda_Completo)
        Entrada(SubMenu_Cad_ProdServ, "Alteração de Preços", "Alteracao_Preco", Function() New Tela_Alteracao_Preco)
        Entrada(SubMenu_Cad_ProdServ, "Impressão de Etiquetas", "Etiquetas_Prod_Serv", Function() New Tela_Impressao_Etiquetas_Prod_Serv)
        Entrada(Menu_Principal.Movimento, "Fracionamento de Produtos", "Fracionamento_Produtos", Function() New Tela_Movimento_Prod_Serv_Fracionamento)

        Dim Item_Informacoes As New JaltaRioMenu_Principal_Item With {.Header = "Informações"}
        AddHandler Item_Informacoes.Click, Sub() Menu_Principal.Exibindo_Informacoes = True
        Menu_Principal.Escritorio.Items.Add(Item_Informacoes)

        Entrada(Menu_Principal.Escritorio, "Número de Série", "Numero_Serie", Function() New Tela_Informar_Numero_Serie(Controlador_Geral(), True))
        Entrada(Menu_Principal.Escritorio, "Licenças", "Licencas", Function() If(Ambiente.Fiscal.Geral.Executando_Fiscal, New Tela_Licencas_Fiscal, New Tela_Licencas))
        Entrada(Menu_Principal.Escritorio, "Liberação Corporate Plus", "Liberacao_Corporate_Plus", Function() If(Ambiente.Fiscal.Geral.Executando_Fiscal, New Tela_Informar_Codigo_Liberacao_Corporate_Plus_Fiscal, New Tela_Informar_Codigo_Liberacao_Corporate_Plus))
        Entrada(Menu_Principal.Escritorio, "Configurações Gerais", "Configuracoes_Gerais", Function() New Tela_Configuracoes_Gerais)
        Entrada(Menu_Principal.Escritorio, "Livro de Ponto", "Livro_Ponto", Function() New Tela_Livro_Ponto)
        Entrada(Menu_Principal.Escritorio, "Usuários Ativos", "Usuarios_Ativos", Function() If(Ambiente.Fiscal.Geral.Executando_Fiscal, New Tela_Usuarios_Ativos_Fiscal, New Tela_Usuarios_Ativos))
        Entrada(Menu_Principal.Movimento, "NF-e: Contingência SVC-AN", "NFe_Contingencia", Function() New Tela_NFe_Contingencia(S9_Ambiente.Enumerador.Movimento.NFe.NFe_Tipo_Emissao.SVC_AN, S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFe))
        Entrada(Menu_Principal.Movimento, "NF-e: Emissão Normal", "NFe_Contingencia", Function() New Tela_NFe_Contingencia(S9_Ambiente.Enumerador.Movimento.NFe.NFe_Tipo_Emissao.Normal, S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFe))
        Entrada(Menu_Principal.Movimento, "NF-e: Inutilizar Numeração", "NFe_Inutilizacao", Function() If(Ambiente.Fiscal.Geral.Executando_Fiscal, New Tela_NFe_Inutilizacao_Fiscal(S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFe), New Tela_NFe_Inutilizacao(S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFe)))
        Entrada(Menu_Principal.Movimento, "NFC-e: Inutilizar Numeração", "NFCe_Inutilizacao", Function() If(Ambiente.Fiscal.Geral.Executando_Fiscal, New Tela_NFe_Inutilizacao_Fiscal(S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFC_e), New Tela_NFe_Inutilizacao(S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFC_e)))
        Entrada(Menu_Principal.Movimento, "NF-e: Destinadas", "NFe_Destinadas", Function() New NfeDestinadasScreen)
        Entrada(Menu_Principal.Movimento, "NF-e: Destinadas - Consulta e Manifestação", "NFe_Destinadas", Function() New Tela_NFe_Destinadas)
        Entrada(Menu_Principal.Movimento, "NF-e: Configurações", "Parametros_Filial", Function() New Tela_NFe_Configurar)
        Entrada(Menu_Principal.Movimento, "NFS-e: Enviar Várias", "NFSe_Enviar_Varias", Function() New Tela_NFSe_Enviar_Varias)
        Entrada(Menu_Principal.Movimento, "NF-e: Situação do Serviço", "NFe_Consulta_Situacao_Servico", Function() If(Ambiente.Fiscal.Geral.Executando_Fiscal, New Tela_NFe_Consulta_Situacao_Servico_Fiscal(S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFe), New Tela_NFe_Consulta_Situacao_Servico(S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFe)))
        Entrada(Menu_Principal.Movimento, "NFC-e: Situação do Serviço", "NFCe_Consulta_Situacao_Servico", Function() If(Ambiente.Fiscal.Geral.Executando_Fiscal, New Tela_NFe_Consulta_Situacao_Servico_Fiscal(S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFCe), New Tela_NFe_Consulta_Situacao_Servico(S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFCe)))
        Entrada(Menu_Principal.Movimento, "NF-e: Endereços dos WebServices", "NFe_WebServices", Function() If(Ambiente.Fiscal.Geral.Executando_Fiscal, New Tela_NFe_WebServices_Fiscal(S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFe), New Tela_NFe_Webservices(S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFe)))
        Entrada(Menu_Principal.Movimento, "NF-e: Exportar XML", "NFe_Exportar_XML", Function() If(Ambiente.Fiscal.Geral.Executando_Fiscal, New Tela_NFe_Exportar_XML_Fiscal(S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFe), New Tela_NFe_Exportar_XML(S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFe)))
        Entrada(Menu_Principal.Movimento, "NFC-e: Exportar XML", "NFCe_Exportar_XML", Function() If(Ambiente.Fiscal.Geral.Executando_Fiscal, New Tela_NFe_Exportar_XML_Fiscal(S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFCe), New Tela_NFe_Exportar_XML(S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFCe)))
        Entrada(Menu_Principal.Movimento, "Vendas Pendentes para Entrega Futura", "Saidas", Function() New Tela_Movimento_Prod_Serv_VEF_Visualizacao)
        Entrada(Menu_Principal.Movimento, "NF-e: Enviar Várias (Saídas)", "NFe_Enviar_Varias", Function() New Tela_NFe_Enviar_Varias(S9_Ambiente.Enumerador.Movimento.Tipo_Movimento.Saida))
        Entrada(Menu_Principal.Movimento, "NF-e: Enviar Várias (Entradas)", "NFe_Enviar_Varias", Function() New Tela_NFe_Enviar_Varias(S9_Ambiente.Enumerador.Movimento.Tipo_Movimento.Entrada))
        Entrada(Menu_Principal.Movimento, "Receber Transferência entre Filiais", "Transferencia_Filiais", Function() New ReceberTransferenciaFiliaisTela)
        Entrada(Menu_Principal.Movimento, "NF-e Complementar: Enviar Várias", "NFe_Enviar_Varias", Function() New Tela_NFe_Complementar_Enviar_Varias)
        Entrada(Menu_Principal.Movimento, "Despacho de Entregas", "Fretes", Function() New DispatchScreen)
        Entrada(Menu_Principal.Movimento, "Entregas por Fretes Próprios - Busca", "Fretes", Function() New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Frete, S9_Classe_Dados.View_Frete_Proprio_Busca, S9_Classes.Classe_Frete_Transporte_Proprio, DeliveryScreen)("Entregas por Fretes Próprios - Busca", {"Busca_Simples_Frete"}, "", "", "Nome", New UC_Entrega_Filtro))
        Entrada(Menu_Principal.Movimento, "Expedição", "Expedicao", Function() New DockedScreen2)
        Entrada(Menu_Principal.Movimento, "Nota ao Consumidor", "Saidas", Function() If(Ambiente.Fiscal.Geral.Executando_Fiscal, New Tela_Movimento_Saida_Nota_Ao_Consumidor_Fiscal, New Tela_Movimento_Saida_Nota_Ao_Consumidor))
        Entrada(Menu_Principal.Movimento, "Saídas em Aberto", "Saidas", Function() New UC_Movimentos_Pendentes_Sair)
        Entrada(Menu_Principal.Movimento, "Saída Especial", "Saidas", Function() New TelaSaidaEspecial)
        Entrada(Menu_Principal.Movimento, "Recibo de Várias Contas", "Recibo_Varias_Contas", Function() New Tela_Financeiro_Recibo_Varias_Contas)
        Entrada(Menu_Principal.Movimento, "Baixa de Faturas e Cheques Descontados", "Lancamento_Contas_Receber", Function() New Tela_Minha_Lista_Baixa_Descontados(New S9_Classes.Classe_Financeiro_Contas_Baixa_Descontados_v2))
        Entrada(Menu_Principal.Movimento, "Custódia de Cheques", "Lancamento_Contas_Receber", Function() New Tela_Financeiro_Minha_Lista_Custodia_Cheques(New S9_Classes.Classe_Financeiro_Contas_Manutencao_Custodia_Cheques_v2(S9_Ambiente.Enumerador.Financeiro.Pagar_Receber.Receber, S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Custodia)))
        Entrada(Menu_Principal.Movimento, "Desconto de Faturas e Cheques", "Lancamento_Contas_Receber", Function() New Tela_Financeiro_Minha_Lista_Desconto_Cheques_Duplicatas(New S9_Classes.Classe_Financeiro_Contas_Manutencao_Desconto_Cheques_Duplicatas_v2(S9_Ambiente.Enumerador.Financeiro.Pagar_Receber.Receber, S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Contas_A_Receber)))
        Entrada(Menu_Principal.Movimento, "Devolução de Cheques", "Lancamento_Contas_Receber", Function() New Tela_Financeiro_Minha_Lista_Devolucao_Depositados(New S9_Classes.Classe_Financeiro_Contas_Manutencao_Devolucoes_Depositados_v2(S9_Ambiente.Enumerador.Financeiro.Pagar_Receber.Receber, S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Devolucao_Recebimento)))
        Entrada(Menu_Principal.Movimento, "Devolução de Faturas e Cheques Descontados", "Lancamento_Contas_Receber", Function() New Tela_Financeiro_Minha_Lista_Devolucao_Descontados(New S9_Classes.Classe_Financeiro_Contas_Manutencao_Devolucoes_Descontados_v2(S9_Ambiente.Enumerador.Financeiro.Pagar_Receber.Receber, S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Devolucao_Recebimento)))
        Entrada(Menu_Principal.Movimento, "Manutenção de Contas a Receber", "Lancamento_Contas_Receber", Function() If(Ambiente.Fiscal.Geral.Executando_Fiscal, New Tela_Financeiro_Minha_Lista_Manutencao_Fiscal(New S9_Classes.Classe_Financeiro_Contas_Manutencao_v2_Fiscal(S9_Ambiente.Enumerador.Financeiro.Pagar_Receber.Receber, S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Manutencao_Contas), Nothing, Nothing, New MaintenanceSidePanel, New MyListMaintenanceSidePanel), New Tela_Financeiro_Minha_Lista_Manutencao(S9_Ambiente.Enumerador.Tela_Origem_Logs.Financeiro_Manutencao_Receber, New S9_Classes.Classe_Financeiro_Contas_Manutencao_v2(S9_Ambiente.Enumerador.Financeiro.Pagar_Receber.Receber, S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Manutencao_Contas), Nothing, Nothing, New MaintenanceSidePanel, New MyListMaintenanceSidePanel, Nothing)))
        Entrada(Menu_Principal.Movimento, "Manutenção de Contas a Pagar", "Lancamento_Contas_Pagar", Function() New Tela_Financeiro_Minha_Lista_Manutencao(S9_Ambiente.Enumerador.Tela_Origem_Logs.Contas_Pagar_Manutencao, New S9_Classes.Classe_Financeiro_Contas_Manutencao_v2(S9_Ambiente.Enumerador.Financeiro.Pagar_Receber.Pagar, S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Manutencao_Contas), Nothing, Nothing, New MaintenanceSidePanel, New MyListMaintenanceSidePanel, Nothing))
        Entrada(Menu_Principal.Movimento, "Vales de Funcionários", "Lancamento_Baixa_Vales_Funcionarios", Function() New DockableScreen2)
        Entrada(Menu_Principal.Movimento, "Cartões - Junta em Lote", "Lancamento_Contas_Receber", Function() New Tela_Financeiro_Minha_Lista_Junta_Lote(New S9_Classes.Classe_Financeiro_Contas_Manutencao_Cartao_Lote_v2(S9_Ambiente.Enumerador.Financeiro.Pagar_Receber.Receber, S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Cartao)))
        Entrada(Menu_Principal.Movimento, "Identificação de Lançamentos Bancários", "Lancamento_Contas_Receber", Function() New BankAccountIdentificationScreen)
        Entrada(Menu_Principal.Movimento, "Emissão de Carnês com Código de Barras", "Lancamento_Contas_Receber", Function() New Tela_Emissao_Carne_Codigo_Barras)
        Entrada(Menu_Principal.Movimento, "Emissão de Boletos", "Lancamento_Contas_Receber", Function() New Tela_Emissao_Boletos_Carnes(S9_Classes.Tipo_Tela_Emissao_Boleto_Carne.Tela_Boletos_Contas))
        Entrada(Menu_Principal.Movimento, "Emissão de Carnês", "Lancamento_Contas_Receber", Function() New Tela_Emissao_Boletos_Carnes(S9_Classes.Tipo_Tela_Emissao_Boleto_Carne.Tela_Carne_Parcelas_Receber))
        Entrada(Menu_Principal.Movimento, "Cobrança", "Lancamento_Contas_Receber", Function() New BuscaCobrancaAgrupada)
        Entrada(Menu_Principal.Movimento, "Retirar Títulos do Protesto", "Lancamento_Contas_Receber", Function() New TelaAcoplavelAuxiliar)
        Entrada(Menu_Principal.Movimento, "Conciliação Bancária", "Contas_Bancarias", Function() New Tela_Financeiro_Conciliacao_Bancaria)
        Entrada(Menu_Principal.Movimento, "Reimpressão de Recibos", "Recibo_Reimpressao", Function() New Tela_Financeiro_Recibo_Reimpressao)
        Entrada(Menu_Principal.Movimento, "Transferir Crédito entre Clientes", "Transferir_Credito_Cliente", Function() New Tela_Transferir_Credito_Cli_For(S9_Ambiente.Enumerador.Financeiro.Tipo_Tela_Lancamento_Credito.Cliente))
        Entrada(Menu_Principal.Movimento, "Transferir Crédito entre Fornecedores", "Transferir_Credito_Fornecedor", Function() New Tela_Transferir_Credito_Cli_For(S9_Ambiente.Enumerador.Financeiro.Tipo_Tela_Lancamento_Credito.Fornecedor))
        Entrada(Menu_Principal.Movimento, "Sequências Efetivadas sem Financeiro", "Sequencias_Efetivadas_Sem_Financeiro", Function() New Tela_Exibir_Sequencias_Efetivadas_Sem_Financeiro(S9_Classes.Classe_Verificacao_Logica_Banco_Dados_Erros_Existentes.Listar_Sequencias_Efetivadas_Sem_Financeiro()))
        Entrada(Menu_Principal.Movimento, "Geração de Contas a Pagar", "Geracao_Contas_Pagar", Function() New Tela_Geracao_Contas_Pagar_v2)
        Entrada(Menu_Principal.Movimento, "Sangria de Caixa", "Sangria_Caixa", Function() New Tela_Caixa_Sangria_v2(S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Caixa, Ambiente.Filial_Atual.Instancia.Ordem, Ambiente.Caixa_Atual.Ordem))
        Entrada(Menu_Principal.Movimento, "Ordem de Serviço: Lançamento", "Ordem_Servico_Lancamento", Function() New Tela_Movimento_Ordem_Servico_Lancamento(S9_Classes.Classe_Saida_Tela_Ordem_Servico_Lancamento.Enumerador_Tela_Ordem_Servico_Lancamento.Serviços))
        Entrada(Menu_Principal.Movimento, "Ordem de Serviço: Manutenção - Busca", "Manutencao_OS", Function() New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Movimento, S9_Classe_Dados.Movimento, S9_Classes.Classe_Saida_Tela_Ordem_Servico_Manutencao, Tela_Movimento_Ordem_Servico_Manutencao)("Ordem de Serviço: Manutenção - Busca", {"Busca_Simples_Movimento"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New MovimentoOrdemServicoManutencaoFiltroControl))
        Entrada(Menu_Principal.Movimento, "Ordem de Serviço: Configurações Gerais", "Configuracoes_Gerais_OS", Function() If(Ambiente.Fiscal.Geral.Executando_Fiscal, New Tela_Movimento_Ordem_Servico_Configuracoes_Gerais_Fiscal, New Tela_Movimento_Ordem_Servico_Configuracoes_Gerais))
        Entrada(Menu_Principal.Movimento, "Entrega Futura: Entregar Itens", "Saidas", Function() New Tela_Movimento_Prod_Serv_VEF(True))
        Entrada(Menu_Principal.Movimento, "Entrega Futura: Cancelamento", "Saidas", Function() New Tela_Movimento_Prod_Serv_VEF(False))
        Entrada(Menu_Principal.Movimento, "Conta Caderno - Atualizar Valores", "Lancamento_Conta_Caderno", Function() New Tela_Conta_Caderno_Atualizar_Valores)
        Entrada(Menu_Principal.Movimento, "Conta Caderno - Lançamento", "Lancamento_Conta_Caderno", Function() New Tela_Conta_Caderno_Lancamento)
        Entrada(Menu_Principal.Movimento, "Conta Caderno - Manutenção", "Lancamento_Conta_Caderno", Function() New Tela_Conta_Caderno_Manutencao)
        Entrada(Menu_Principal.Movimento, "Conta Caderno - Fechar Contas", "Lancamento_Conta_Caderno", Function() New Tela_Conta_Caderno_Fecha_Conta)
        Entrada(Menu_Principal.Movimento, "Conta Caderno - Cartas", "Lancamento_Conta_Caderno", Function() New Tela_Carta_Cliente_Conta_Caderno)
        Entrada(Menu_Principal.Escritorio, "Documentos - Busca", "Cadastro_Documentos", Function() New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.View_Documentos, S9_Classe_Dados.View_Documentos, S9_Classes.Classe_Documentos, DocumentRegistrationScreen)("Documentos - Busca", {"Busca_Simples"}, "", "Estilo_Borda_Externa_Escritorio", "Titulo", New Tela_Documento_Cadastro_Busca_Filtro, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Normal))
        Entrada(Menu_Principal.Escritorio, "Configuração de Impressoras", "Configuracao_Impressoras", Function() If(Ambiente.Fiscal.Geral.Executando_Fiscal, New Tela_Configuracao_Impressoras_Fiscal, New Tela_Configuracao_Impressoras))
        Entrada(Menu_Principal.Escritorio, "Parâmetros Fiscais da Filial", "Parametros_Fiscais_Filial", Function() New Tela_Fiscal_Configurar_Filial)
        Entrada(Menu_Principal.Escritorio, "Mala Direta - Manutenção", "Mala_Direta_Manutencao", Function() New Tela_MalaDireta_Manutencao)
        Entrada(Menu_Principal.Escritorio, "Agenda - Busca", "Agenda", Function() New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Agenda, S9_Classe_Dados.Agenda_Detalhes, S9_Classes.Classe_Agenda, Tela_Agenda)("Agenda - Busca", {"Busca_Simples_Agenda", "Busca_Media_Agenda", "Busca_Completa_Agenda"}, "Estilo_Expander_Busca_Escritorio", "Estilo_Borda_Externa_Escritorio", "Nome", New AgendaFilterSearchScreen, New Tela_Agenda_Busca_Contatos, Nothing, True, False, Nothing, "Outros Telefones", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Normal))
        Entrada(Menu_Principal.Escritorio, "Agenda - Lista", "Agenda", Function() New DockableScreen)
        Entrada(Menu_Principal.Escritorio, "Compromissos", "Compromissos", Function() New Tela_Compromissos)
        Entrada(Menu_Principal.Escritorio, "A Fazer - Busca", "A_Fazer", Function() New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.A_Fazer, S9_Classe_Dados.A_Fazer_Pesquisa_Detalhe, S9_Classes.Classe_A_Fazer, ControleEdicaoLocal)("A Fazer - Busca", {"Busca_Simples_A_Fazer", "Busca_Completa_A_Fazer"}, "Estilo_Expander_Busca_Escritorio", "Estilo_Borda_Externa_Escritorio", "Titulo", New Tela_A_Fazer_Busca_Filtro, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", New UC_A_Fazer_Botao_Concluido, True, Nothing, False, Ambiente.Versao_Shop.Normal))
        Entrada(Menu_Principal.Escritorio, "Anotações - Busca", "Anotacoes", Function() New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Anotacoes, S9_Classe_Dados.Anotacoes, S9_Classes.Classe_Anotacoes, Tela_Anotacoes)("Anotações - Busca", {"Busca_Simples"}, "Estilo_Expander_Busca_Escritorio", "Estilo_Borda_Externa_Escritorio", "Titulo", Nothing, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Normal))
        Entrada(Menu_Principal.Escritorio, "Mensagens", "Mensagens", Function() New TelaProcessosAcoplavel)
        Entrada(Menu_Principal.Escritorio, "Mensagens por Pastas", "Mensagens", Function() New EscritorioMensagensView)
        Entrada(Menu_Principal.Escritorio, "Administração do Chat", "Administracao_Chat", Function() New Tela_Administracao_Chat)
        Entrada(Menu_Principal.Escritorio, "Documentos - Manutenção", "Cadastro_Documentos", Function() New DocumentosManutencaoScreen)
        Entrada(Menu_Principal.Escritorio, "Layouts de E-mail", "Configuracoes_Layout_Email", Function() If(Ambiente.Fiscal.Geral.Executando_Fiscal, New Tela_Configuracao_Layout_Email_Fiscal, New Tela_Configuracao_Layout_Email))
        Entrada(Menu_Principal.Escritorio, "Servidores de E-mail - Busca", "Configuracoes_Servidor_Email", Function() New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Configuracoes_Email, S9_Classe_Dados.Configuracoes_Email, S9_Classes.Classe_Configuracoes_Email, Tela_Configuracoes_Email)("Servidores de E-mail - Busca", {"Busca_Simples"}, "Estilo_Expander_Busca_Escritorio", "Estilo_Borda_Externa_Escritorio", "Configuracao", Nothing, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Normal))
        Entrada(Menu_Principal.Escritorio, "E-mails Enviados - Manutenção", "Email_Manutencao", Function() New EmailMaintenanceScreen)
        Entrada(Menu_Principal.Escritorio, "Imagens de Telas", "Imagens_Telas", Function() New Tela_Imagens_Telas)
        Entrada(Menu_Principal.Escritorio, "Abrir / Fechar Dias", "Abrir_Fechar_Dias", Function() New Tela_Abrir_Fechar_Dias)
        Entrada(Menu_Principal.Escritorio, "Configuração da Balança", "Configuracoes_Balanca", Function() If(Ambiente.Fiscal.Geral.Executando_Fiscal, New Tela_Configuracao_Balanca_Fiscal, New Tela_Configuracao_Balanca))
        Entrada(Menu_Principal.Escritorio, "Configuração de Fontes", "Configuracao_Fontes", Function() New Tela_Configuracao_Fontes)
        Entrada(Menu_Principal.Escritorio, "Informações do Sistema e Banco de Dados", "Informacoes_Sistema_BD", Function() If(Ambiente.Fiscal.Geral.Executando_Fiscal, New Tela_Informacoes_Sistema_BD_Fiscal, New Tela_Informacoes_Sistema_BD))
        Entrada(Menu_Principal.Escritorio, "Configuração Expressa", "Configuracao_Expressa", Function() New Tela_Configuracao_Expressa)
        Entrada(Menu_Principal.Escritorio, "Verificação Lógica do Banco de Dados", "Verificacao_Logica_Banco_Dados", Function() New Tela_Verificacao_Logica_Banco_Dados)
        Entrada(Menu_Principal.Escritorio, "Exportação Web", "Exportacao_Web", Function() New Tela_Exportacao_Web)
        Entrada(Menu_Principal.Escritorio, "Layouts de Impressão - Busca", "Layout_Configuravel", Function() New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Layout_Impressao, S9_Classe_Dados.Layout_Impressao, S9_Classes.Classe_Layout_Impressao, PrintLayoutScreen)("Layouts de Impressão - Busca", {"Busca_Simples"}, "Estilo_Expander_Busca_Escritorio", "Estilo_Borda_Externa_Escritorio", "Nome", New Tela_Impressao_Configuravel_Busca_Filtro, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Normal))

        Menu_Principal.Items.Add(SubMenu_Relatorios)
        Entrada(SubMenu_Relatorios, "Livro de Ponto", "Livro_Ponto", Function() New Tela_Rel_Livro_Ponto)
        Entrada(SubMenu_Relatorios, "Funcionários", "Relatorio_Funcionarios", Function() New Tela_Rel_Funcionarios)
        Entrada(SubMenu_Relatorios, "Vales de Funcionários", "Relatorio_Vales_Funcionarios", Function() New Tela_Rel_Vales_De_Funcionarios)
        Entrada(SubMenu_Relatorios, "Última Compra dos Produtos", "Relatorio_Ultima_Compra_Produtos", Function() New Tela_Rel_Ultima_Compra_Produtos)
        Entrada(SubMenu_Relatorios, "Crédito de Clientes", "Relatorio_Credito_Clientes", Function() New Tela_Rel_Credito_Cliente_Empresa(S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Relatorio_Credito_Cliente_Faturado))
        Entrada(SubMenu_Relatorios, "Crédito com Fornecedores", "Relatorio_Credito_Fornecedores", Function() New Tela_Rel_Credito_Cliente_Empresa(S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Entradas))
        Entrada(SubMenu_Relatorios, "Lançamentos Bancários e Cheques", "Relatorio_Lancamentos_Bancarios", Function() New Tela_Rel_Lancamentos_Cheques)
        Entrada(SubMenu_Relatorios, "Plano de Contas", "Relatorio_Plano_Contas", Function() New Tela_Rel_Plano_Contas)
        Entrada(SubMenu_Relatorios, "Resumo Geral", "Relatorio_Resumo_Geral", Function() New Tela_Rel_Resumo_Geral)
        Entrada(SubMenu_Relatorios, "Vendas em Várias Filiais", "Relatorio_Vendas_Varias_Filiais", Function() New Tela_Rel_Vendas_Varias_Filiais)
        Entrada(SubMenu_Relatorios, "Vendas Diárias em Várias Filiais", "Relatorio_Vendas_Diarias_Varias_Filiais", Function() New Tela_Rel_Vendas_Diarias_Varias_Filiais)
        Entrada(SubMenu_Relatorios, "Vendas por Área", "Relatorio_Vendas_Por_Area", Function() New Tela_Rel_Vendas_por_Area)
        Entrada(SubMenu_Relatorios, "Caixa", "Relatorio_Caixa", Function() New Tela_Rel_Caixa)
        Entrada(SubMenu_Relatorios, "Vendas com Desconto", "Relatorio_Vendas_Desconto", Function() New Tela_Rel_Vendas_Com_Desconto)
        Entrada(SubMenu_Relatorios, "Vendas para Entrega Futura", "Relatorio_Vendas_Entrega_Futura", Function() New Tela_Rel_Venda_Entrega_Futura)
        Entrada(SubMenu_Relatorios, "Comparativo de Vendas x Compras", "Relatorio_Comparativo_Vendas_Compras", Function() New AsyncScreenHost)
        Entrada(SubMenu_Relatorios, "Pedidos de Venda", "Relatorio_Pedidos_Venda", Function() New Tela_Rel_Pedido_de_Venda)
        Entrada(SubMenu_Relatorios, "Cobrança de Contas a Receber", "Relatorio_Cobranca", Function() New Tela_Rel_Contas_Receber_Cobranca)
        Entrada(SubMenu_Relatorios, "Lucratividade por Venda", "Relatorio_Lucratividade_Venda", Function() New Tela_Rel_Lucratividade_Venda)
        Entrada(SubMenu_Relatorios, "Comissões", "Relatorio_Comissoes", Function() New CommissionReportScreen)
        Entrada(SubMenu_Relatorios, "Comissões por Lucro", "Relatorio_Comissoes_Por_Lucro", Function() New Tela_Rel_Comissoes_Por_Lucro)
        Entrada(SubMenu_Relatorios, "Ordem de Coleta", "Relatorio_Ordem_Coleta", Function() New CollectionOrderReportScreen)
        Entrada(SubMenu_Relatorios, "OS - Cliente", "Relatorio_OS_Cliente", Function() New Tela_Rel_OS_Cliente)
        Entrada(SubMenu_Relatorios, "OS - Técnico", "Relatorio_OS_Tecnico", Function() New Tela_Rel_OS_Tecnico)
        Entrada(SubMenu_Relatorios, "Acompanhamento de Vendas", "Relatorio_Acompanhamento_Vendas", Function() New Tela_Rel_Acompanhamento_Venda)
        Entrada(SubMenu_Relatorios, "Contas a Pagar e Pagas", "Relatorio_Contas_Pagar_Pagas", Function() New Tela_Rel_Contas_A_Pagar_Pagas(S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorios_Contas.Analitico))
        Entrada(SubMenu_Relatorios, "Contas a Pagar e Pagas por Fornecedor", "Relatorio_Contas_Pagar_Pagas", Function() New Tela_Rel_Contas_A_Pagar_Pagas(S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorios_Contas.Sintetico))
        Entrada(SubMenu_Relatorios, "Contas a Receber", "Relatorio_Contas_Receber_Recebidas", Function() New Tela_Rel_Contas_A_Receber_Recebidas(S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorios_Contas.Contas_A_Receber))
        Entrada(SubMenu_Relatorios, "Contas Recebidas", "Relatorio_Contas_Receber_Recebidas", Function() New Tela_Rel_Contas_A_Receber_Recebidas(S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorios_Contas.Detalhado))
        Entrada(SubMenu_Relatorios, "Análise de Contas a Receber e Recebidas", "Relatorio_Analise_Contas_Receber", Function() New Tela_Rel_Analise_Contas_Recebidas_Receber)
        Entrada(SubMenu_Relatorios, "Metas de Vendas", "Relatorio_Metas_Vendas", Function() New Tela_Rel_Metas_Vendas(False))
        Entrada(SubMenu_Relatorios, "Acompanhar Minha Meta", "Relatorio_Metas_Vendas", Function() New Tela_Rel_Metas_Vendas(True))
        Entrada(SubMenu_Relatorios, "Saldos dos Caixas", "Relatorio_Saldos_Caixas", Function() New Tela_Rel_Saldo_Caixas)
        Entrada(SubMenu_Relatorios, "Aniversariantes", "Relatorio_Cli_For_Aniversario", Function() New Tela_Rel_Cli_For_Aniversario)
        Entrada(SubMenu_Relatorios, "Análise de Validade de Crédito", "Relatorio_Analise_Validade_Credito", Function() New Tela_Rel_Cli_For_Analise_Validade_Credito)
        Entrada(SubMenu_Relatorios, "Fretes de Transportadoras", "Relatorio_Frete", Function() New Tela_Rel_Frete)
        Entrada(SubMenu_Relatorios, "Fretes Próprios", "Relatorio_Frete_Proprio", Function() New Tela_Rel_Frete_Proprio)
        Entrada(SubMenu_Relatorios, "Cheques Devolvidos a Receber", "Relatorio_Cheques_Devolvidos", Function() New Tela_Rel_Contas_Receber_Devolvidos_Receber)
        Entrada(SubMenu_Relatorios, "Cheques e Parcelas Descontados", "Relatorio_Cheques_Descontados", Function() New Tela_Rel_Faturas_Cheques_Descontados)
        Entrada(SubMenu_Relatorios, "Cheques Custodiados", "Relatorio_Cheques_Custodiados", Function() New Tela_Rel_Faturas_Cheques_Descontados(True))
        Entrada(SubMenu_Relatorios, "Vendas por Tipo de Recebimento", "Relatorio_Vendas_Tipo_Recebimento", Function() New Tela_Rel_Vendas_Tipo_Recebimento)
        Entrada(SubMenu_Relatorios, "Vendas por Tipo de Recebimento por Vendedor", "Relatorio_Tipo_Recebimento_Vendedor", Function() New Tela_Rel_Tipo_Recebimento_Vendedor)
        Entrada(SubMenu_Relatorios, "CF-e Emitidos (SAT)", "Relatorio_SAT_CFe_Emitidos", Function() New Tela_Relatorio_SAT_CFe_Emitidos)
        Entrada(SubMenu_Relatorios, "Comparativo de Vendas entre Filiais", "Relatorio_Comparativo_Vendas", Function() New Tela_Rel_Comparativo_Vendas)
        Entrada(SubMenu_Relatorios, "Demonstrativo de Resultados", "Relatorio_Demonstrativo_Resultado", Function() New Tela_Rel_Demonstrativo_Resultado)
        Entrada(SubMenu_Relatorios, "Saldos de Crédito", "Relatorio_Saldos_Credito", Function() New Tela_Rel_Saldos_Credito("Saldos de Crédito", S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Clientes))
        Entrada(SubMenu_Relatorios, "Log do SAT", "Relatorio_SAT_Log", Function() New Tela_Relatorio_SAT_Log)
        Entrada(SubMenu_Relatorios, "NF-e Emitidas", "Relatorio_NFe_Emitidas", Function() New Tela_Relatorio_Nfe_Emitidas)
        Entrada(SubMenu_Relatorios, "NFC-e Emitidas", "Relatorio_NFCe_Emitidas", Function() New Tela_Relatorio_NFCe_Emitidas)
        Entrada(SubMenu_Relatorios, "Demonstrativo de Resultados por Períodos", "Relatorio_Demonstrativo_Resultado_Periodo", Function() New Tela_Rel_Demonstrativo_Resultado_Periodo)
        Entrada(SubMenu_Relatorios, "Produtos em Promoção", "Relatorio_Prod_Serv_Promocao", Function() New Tela_Rel_Prod_Serv_Promocao)
        Entrada(SubMenu_Relatorios, "Saldos das Contas Bancárias", "Relatorio_Saldos_Contas", Function() New Tela_Rel_Saldos_Contas("Saldos das Contas Bancárias", False))
        Entrada(SubMenu_Relatorios, "Saldos Liberados e Bloqueados", "Relatorio_Saldos_Contas_Bloqueados", Function() New Tela_Rel_Saldos_Contas("Saldos Liberados e Bloqueados", True))
        Entrada(SubMenu_Relatorios, "Consumo por Centro de Custo", "Relatorio_Centro_De_Custo", Function() New Tela_Rel_Centro_De_Custo)
        Entrada(SubMenu_Relatorios, "Compromissos", "Relatorio_Compromissos", Function() New Tela_Rel_Compromissos)
        Entrada(SubMenu_Relatorios, "A Fazer", "Relatorio_A_Fazer", Function() New Tela_Rel_A_Fazer)
        Entrada(SubMenu_Relatorios, "Agenda", "Relatorio_Agenda", Function() New Tela_Rel_Agenda)
        Entrada(SubMenu_Relatorios, "Mensagens", "Relatorio_Mensagens", Function() New Tela_Rel_Mensagens)
        Entrada(SubMenu_Relatorios, "Contas a Receber em Cartões", "Relatorio_Contas_Receber_Cartoes", Function() New Tela_Relatorio_Contas_Receber_Cartao_Credito)
        Entrada(SubMenu_Relatorios, "Produtos Reservados", "Relatorio_Produtos_Reservados", Function() New Tela_Rel_Produtos_Reservados)
        Entrada(SubMenu_Relatorios, "Financeiro Geral", "Relatorio_Financeiro_Geral", Function() New Tela_Rel_Financeiro_Geral)
        Entrada(SubMenu_Relatorios, "Resumo Diário de Contas a Pagar e Receber", "Relatorio_Resumo_Contas_Pagar_Receber", Function() New Tela_Rel_Resumo_Contas_Pagar_Receber)
        Entrada(SubMenu_Relatorios, "Cotações", "Relatorio_Cotacoes", Function() New Tela_Rel_Cotacoes)
        Entrada(SubMenu_Relatorios, "Estatística de Orçamentos", "Relatorio_Estatistica_Orcamentos", Function() New Tela_Rel_Estatistica_Orcamentos)
        Entrada(SubMenu_Relatorios, "Trocas", "Relatorio_Trocas", Function() New Tela_Rel_Trocas)
        Entrada(SubMenu_Relatorios, "Estoque", "Relatorio_Estoque", Function() New Tela_Rel_Estoque)
        Entrada(SubMenu_Relatorios, "Lotes", "Relatorio_Lotes", Function() New Tela_Rel_Lotes)
        Entrada(SubMenu_Relatorios, "Movimentação de Produtos com Série", "Relatorio_Movimentacao_Produto_Serie", Function() New Tela_Rel_Movimentacao_Produto_Serie)
        Entrada(SubMenu_Relatorios, "Movimentação de Produtos", "Relatorio_Movimentacao_Produto", Function() New Tela_Rel_Movimentacao_Produto)
        Entrada(SubMenu_Relatorios, "Encomendas Pendentes", "Relatorio_Encomendas_Pendentes", Function() New Tela_Rel_Encomendas_Pendentes)
        Entrada(SubMenu_Relatorios, "Estoque Analítico", "Relatorio_Estoque_Analitico", Function() New Tela_Rel_Estoque_Analitico)
        Entrada(SubMenu_Relatorios, "Análise de Fornecedores", "Relatorio_Analise_Fornecedor", Function() New Tela_Rel_Analise_Fornecedor)
        Entrada(SubMenu_Relatorios, "Aviso aos Clientes", "Relatorio_Aviso_Clientes", Function() New Tela_Rel_Aviso_Clientes)
        Entrada(SubMenu_Relatorios, "Pedido ao Fornecedor", "Relatorio_Pedido_Fornecedor", Function() New Tela_Rel_Pedido_Fornecedor)
        Entrada(SubMenu_Relatorios, "Clientes e Fornecedores", "Relatorio_Clientes_Fornecedores", Function() New Tela_Rel_Cli_For_Normal)
        Entrada(SubMenu_Relatorios, "Distribuição de Mercadorias", "Relatorio_Distribuicao", Function() New Tela_Rel_Distribuicao)
        Entrada(SubMenu_Relatorios, "Vendas por Cliente", "Relatorio_Vendas_Por_Cliente", Function() New Tela_Relatorio_Vendas_Por_Cliente)
        Entrada(SubMenu_Relatorios, "Tipos de Venda", "Relatorio_Vendas", Function() New Tela_Rel_Vendas(S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorio_Venda_Compra.Vendas))
        Entrada(SubMenu_Relatorios, "Vendas de Séries", "Relatorio_Vendas_Series", Function() New Tela_Rel_Vendas(S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorio_Venda_Compra.Series))
        Entrada(SubMenu_Relatorios, "Entradas", "Relatorio_Entradas", Function() New Tela_Rel_Entradas_Saidas(S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorio_Movimento_Tipo_Movimento.Entrada))
        Entrada(SubMenu_Relatorios, "Saídas", "Relatorio_Saidas", Function() New Tela_Rel_Entradas_Saidas(S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorio_Movimento_Tipo_Movimento.Saida))
        Entrada(SubMenu_Relatorios, "Curva ABC de Clientes", "Relatorio_Venda_Cliente_ABC", Function() New Tela_Rel_Venda_Cliente_ABC)
        Entrada(SubMenu_Relatorios, "Curva ABC de Produtos", "Relatorio_Venda_Produtos_ABC", Function() New Tela_Rel_Venda_Produtos_ABC)
        Entrada(SubMenu_Relatorios, "Compras por Fornecedor", "Relatorio_Compras_Fornecedor", Function() New Tela_Rel_Compras_Fornecedor)
        Entrada(SubMenu_Relatorios, "Estoque em Várias Filiais", "Relatorio_Estoque_Varias_Filiais", Function() New Tela_Rel_Varias_Filiais)
        Entrada(SubMenu_Relatorios, "Histórico de Contatos", "Relatorio_Historico_Contatos", Function() New Tela_Rel_Cli_For_Contatos)
        Entrada(SubMenu_Relatorios, "Cheques por Emissão", "Relatorio_Cheques_Emissao", Function() New Tela_Rel_Contas_Receber_Cheques_Emissao)
        Entrada(SubMenu_Relatorios, "Cartões por Vendedor", "Relatorio_Cartoes_Vendedor", Function() New Tela_Relatorio_Contas_Receber_Cartao_Credito_Vendedor)
        Entrada(SubMenu_Relatorios, "Lucratividade Agrupada", "Relatorio_Lucratividade_Agrupada", Function() New Tela_Rel_Lucratividade_Agrupada)
        Entrada(SubMenu_Relatorios, "Lucratividade por Produto", "Relatorio_Lucratividade_Produto", Function() New Tela_Rel_Lucratividade_Produto)
        Entrada(SubMenu_Relatorios, "Logs", "Relatorio_Logs", Function() New Tela_Rel_Logs)
        Entrada(SubMenu_Relatorios, "Movimentação de Lotes", "Relatorio_Movimentacao_Lote", Function() New Tela_Rel_Movimentacao_Lote)
        Entrada(SubMenu_Relatorios, "Estoque de Produtos com Série", "Relatorio_Estoque_Serie", Function() New Tela_Rel_Estoque_Serie)
        Entrada(SubMenu_Relatorios, "Vendas de Produtos por Cliente", "Relatorio_Vendas_Produtos_Cliente", Function() New Tela_Rel_Vendas_De_Produtos_Por_Cliente)
        Entrada(SubMenu_Relatorios, "Encomendas", "Relatorio_Encomendas", Function() New Tela_Rel_Encomendas)
        Entrada(SubMenu_Relatorios, "Extratos de Clientes e Fornecedores", "Relatorio_Documentos", Function() New Tela_Rel_Documentos)
        Entrada(SubMenu_Relatorios, "Produtos a Comprar", "Relatorio_Produtos_Comprar", Function() New Tela_Rel_Produtos_Comprar)
        Entrada(SubMenu_Relatorios, "Produtos a Comprar por Demanda", "Relatorio_Produtos_Comprar_Demanda", Function() New Tela_Rel_Produtos_Comprar_Demanda)
        Entrada(SubMenu_Relatorios, "Pontos de Fidelidade por Cliente", "Relatorio_Pontos_Cliente", Function() New S9_Telas.View.Tela_Rel_Pontos_Cliente.Tela_Rel_Pontos_Cliente)
        Entrada(SubMenu_Relatorios, "Saldo de Pontos de Fidelidade", "Relatorio_Saldo_Pontos", Function() New S9_Telas.View.Tela_Rel_Saldo_Pontos.Tela_Rel_Saldo_Pontos)
        Entrada(SubMenu_Relatorios, "Produtos sem Movimentação", "Relatorio_Produtos_Sem_Movimentacao", Function() New Tela_Rel_Produtos_Sem_Movimentacao)
        Entrada(SubMenu_Relatorios, "Catálogo de Produtos", "Relatorio_Catalogo", Function() New Tela_Rel_Prod_Serv_Catalogo)
        Entrada(SubMenu_Relatorios, "Acompanhamento de Estoque de Terceiros", "Relatorio_Acompanhamento_Estoque", Function() New Tela_Rel_Acompanhamento_Estoque)
        Entrada(SubMenu_Relatorios, "Pedidos de Compra", "Relatorio_Pedidos_Compra", Function() New Tela_Rel_Pedidos)
        Entrada(SubMenu_Relatorios, "Relatório Geral", "Relatorio_Geral", Function() New Tela_Rel_Geral)
        Entrada(SubMenu_Relatorios, "Conferência de Cartões do Caixa", "Relatorio_Conferencia_Cartoes_Caixa", Function() New Tela_Rel_Conferencia_Cartoes_Caixa(S9_Ambiente.Enumerador.Relatorios.Tipo_Relacionamentos_Cheques_Caixa_Cartoes.Cartoes))
        Entrada(SubMenu_Relatorios, "Clientes em Atraso", "Relatorio_Contas_Receber_Cliente_Atraso", Function() New ReceivableOverdueReportScreen)
        Entrada(SubMenu_Relatorios, "Lista de Preços - Busca", "Imprimir_Precos", Function() New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Configuracao_Imprimir_Precos, S9_Classe_Dados.Configuracao_Imprimir_Precos, S9_Classes.Classe_Imprime_Preco_Relatorio, Tela_Imprime_Preco)("Lista de Preços - Busca", {"Busca_Simples"}, "", "Estilo_Borda_Externa_Cadastro", "Nome", Nothing, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Todas))
        Entrada(SubMenu_Relatorios, "OS - Concluído x Não Concluído", "Relatorio_OS_Concluido_N_Concluido", Function() New Tela_Rel_OS_Concluido_N_Concluido)
        Entrada(SubMenu_Relatorios, "Serviços Executados", "Relatorio_Servicos_Executados", Function() New Tela_Rel_Servicos_Executados)
        Entrada(SubMenu_Relatorios, "Limite de Crédito", "Relatorio_Limite_Credito", Function() New Tela_Rel_Limite_Credito)
        Entrada(SubMenu_Relatorios, "Conta Cliente", "Relatorio_Conta_Cliente", Function() New Tela_Rel_Conta_Cliente)
        Entrada(SubMenu_Relatorios, "Produtos e Serviços", "Relatorio_Prod_Serv", Function() If(Ambiente.Fiscal.Geral.Executando_Fiscal, New Tela_Rel_Prod_Serv_Fiscal, New Tela_Rel_Prod_Serv))
        Entrada(SubMenu_Relatorios, "Consignações - Saídas", "Relatorio_Consignacao_Saida", Function() New Tela_Rel_Consignacao(S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorio_Movimento_Tipo_Movimento.Saida))
        Entrada(SubMenu_Relatorios, "Consignações - Entradas", "Relatorio_Consignacao_Entrada", Function() New Tela_Rel_Consignacao(S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorio_Movimento_Tipo_Movimento.Entrada_Normal))
        Entrada(SubMenu_Relatorios, "Entradas por CFOP", "Relatorio_Entradas_CFOP", Function() New Tela_Rel_Vendas_Entradas_CFOP(S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorio_Movimento_Tipo_Movimento.Entrada))
        Entrada(SubMenu_Relatorios, "Vendas por CFOP", "Relatorio_Vendas_CFOP", Function() New Tela_Rel_Vendas_Entradas_CFOP(S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorio_Movimento_Tipo_Movimento.Saida))
        Entrada(SubMenu_Relatorios, "Movimentação por Operação", "Relatorio_Movimentacao_Por_Operacao", Function() New Tela_Rel_Movimentacao_Por_Operacao)
        Entrada(SubMenu_Relatorios, "Vendas em Vários Períodos - Sintético", "Relatorio_Vendas_Varios_Periodos_Sintetico", Function() New Tela_Rel_Vendas_Varios_Periodos_Sintetico)
        Entrada(SubMenu_Relatorios, "Vendas em Vários Períodos - Analítico", "Relatorio_Vendas_Varios_Periodos", Function() New Tela_Rel_Vendas_Varios_Periodos)
        Entrada(SubMenu_Relatorios, "Fluxo de Caixa Futuro", "Relatorio_Fluxo_Caixa_Futuro", Function() New FluxoCaixaFuturoScreen With {.Controlador = New S9_Classes.Classe_Fluxo_Caixa_Relatorio, .DataContext = .Controlador})
        Entrada(SubMenu_Relatorios, "Markup", "Relatorio_Markup", Function() New Tela_Rel_Markup)
        Entrada(SubMenu_Relatorios, "Inventário", "Relatorio_Inventario", Function() New Tela_Rel_Inventário)
        Entrada(SubMenu_Relatorios, "Estoque e Vendas por Grade", "Relatorio_Estoque_Vendas_Grade", Function() New Tela_Rel_Estoque_Vendas_Grade)
        Entrada(SubMenu_Relatorios, "Comissões por Venda", "Relatorio_Comissoes_Por_Venda", Function() New Tela_Rel_Comissoes_Por_Venda)
        Entrada(SubMenu_Relatorios, "Comissões - Resumo por Vendedor", "Relatorio_Comissoes_Resumo_Vendedor", Function() New Tela_Rel_Comissoes_Resumo_Vendedor)
        Entrada(SubMenu_Relatorios, "Financeiro Diário", "Relatorio_Financeiro_Diario", Function() New Rel_Financeiro_Diario)
        Menu_Principal.Movimento.Items.Add(SubMenu_Fiscal_SAT)
        Entrada(SubMenu_Fiscal_SAT, "Exportar XML do SAT", "SAT_Exportar_XML", Function() New Tela_SAT_Exportar_XML)
        Entrada(SubMenu_Fiscal_SAT, "Extrair Log", "SAT_Log", Function() New Tela_SAT_Log)
        Entrada(SubMenu_Fiscal_SAT, "Teste Fim a Fim", "SAT_Teste_Fim_Fim", Function() New Tela_SAT_Teste_Fim_Fim)
        Entrada(SubMenu_Fiscal_SAT, "Configuração de Rede", "SAT_Configuracao_Rede", Function() New Tela_SAT_Configuracao_Rede)
        Entrada(SubMenu_Fiscal_SAT, "Trocar Código de Ativação", "SAT_Trocar_Codigo_Ativacao", Function() New Tela_SAT_Trocar_Codigo_Ativacao)
        Entrada(SubMenu_Fiscal_SAT, "Consultar Status", "SAT_Consultar_Status", Function() New Tela_SAT_Consultar_Status)
        Entrada(SubMenu_Fiscal_SAT, "Configurações do SAT", "SAT_Configuracoes", Function() New Tela_SAT_Configuracoes)
        Entrada(Menu_Principal.Escritorio, "Parâmetros da Impressora Fiscal", "Parametros_Impressora", Function() New Tela_Parametros_Impressora)
        Entrada(Menu_Principal.Escritorio, "Configuração TEF", "Parametros_Impressora", Function() New Tela_Configuracao_TEF)
        Entrada(Menu_Principal.Escritorio, "Gerar Arquivo de Configuração da Impressora", "Parametros_Fiscais_Filial", Function() New UC_Fiscal_Gerar_Arq_Config_Impressora)
        Entrada(Menu_Principal.Escritorio, "Configuração da Fidelidade", "Lancamento_Pontos_Cliente", Function() New Tela_Fidelidade_Configuracao)
        Entrada(Menu_Principal.Escritorio, "Lançamento Manual de Pontos", "Lancamento_Pontos_Cliente", Function() New LoyaltyPointsScreen)
        Entrada(Menu_Principal.Escritorio, "Converter Pontos em Crédito", "Lancamento_Pontos_Cliente", Function() New Tela_Converter_Pontos_Credito)
        Entrada(Menu_Principal.Escritorio, "Lançamento Manual de Pontos - Saldo", "Lancamento_Pontos_Cliente", Function() New Tela_Lancamento_Manual_Pontos)
        Entrada(SubMenu_Fiscal_SAT, "Atualizar SAT", "SAT_Atualizar", Function() New Tela_SAT_Atualizar)
        Entrada(Menu_Principal.Cadastros, "Mensagens por Cidade / Estado - Busca", "Mensagens_Cidade_Estado", Function() New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Mensagem_Cidade_Estado, S9_Classe_Dados.Mensagem_Cidade_Estado, S9_Classes.Classe_Mensagem_Cidade_Estado, Tela_Mensagem_Cidade_Estado)("Mensagens por Cidade / Estado - Busca", {"Busca_Simples_Mensagem_Cidade_Estado"}, "", "Estilo_Borda_Externa_Cadastro", "Mensagem", Nothing, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Todas))
        Entrada(Menu_Principal.Movimento, "Contagem de Estoque - Busca", "Contagem_Estoque", Function() New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Contagem_Estoque, S9_Classe_Dados.Contagem_Estoque_Detalhe, S9_Classes.Classe_Contagem_Estoque, Tela_Contagem_Estoque)("Contagem de Estoque - Busca", {"Busca_Simples_Contagem_Estoque"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Descricao", New StockCountFilterScreen, Nothing, Nothing, False, False, New Tela_Contagem_Estoque_Busca_Filtro_Simples, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Todas))
        Entrada(SubMenu_Cad_ProdServ, "Composição de Produtos", "Composicao_Produtos", Function() New Tela_Industria_Composicao_Produtos)
        Entrada(SubMenu_Cad_ProdServ, "Classificação ABC de Produtos", "Classificacao_Produtos_ABC", Function() New ClassificacaoAbcScreen)
        Entrada(SubMenu_Cad_ProdServ, "Atualizar Carga Tributária", "Prod_Serv", Function() New Tela_Atualizar_Carga_Tributaria)
        Dim Item_Nova_Carga As New JaltaRioMenu_Principal_Item With {.Header = "Atualizar Nova Carga Tributária (Estados)"}
        AddHandler Item_Nova_Carga.Click, Sub(s, a)
                                              a.Handled = True
                                              If Not Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Prod_Serv", Classe_Segurancas.Tipo_Funcao.Acessar, Menu_Principal, "", True) Then Exit Sub
                                              Dim Tela As New Tela_Atualizar_Nova_Carga_Tributaria With {.Owner = Me}
                                              Tela.ShowDialog()
                                          End Sub
        SubMenu_Cad_ProdServ.Items.Add(Item_Nova_Carga)
        Entrada(Menu_Principal.Movimento, "Agrupamento de Sequências", "Agrupamento_Sequencias", Function() New Tela_Agrupamento_Sequencias)
        Entrada(Menu_Principal.Movimento, "NFC-e: Endereços dos WebServices", "NFCe_WebServices", Function() If(Ambiente.Fiscal.Geral.Executando_Fiscal, New Tela_NFe_WebServices_Fiscal(S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFCe), New Tela_NFe_Webservices(S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFCe)))
        Entrada(SubMenu_Fiscal_SAT, "Consultar SAT", "SAT_Consultar", Function() New Tela_SAT_Consultar)
        Entrada(SubMenu_Fiscal_SAT, "Bloquear SAT", "SAT_Bloquear", Function() New Tela_SAT_Bloquear)
        Entrada(SubMenu_Fiscal_SAT, "Desbloquear SAT", "SAT_Desbloquear", Function() New Tela_SAT_Desbloquear)
        Entrada(Menu_Principal.Escritorio, "Mala Direta - Impressão de Etiquetas", "Mala_Direta_Etiquetas", Function() New Tela_MalaDireta_Impressao_Etiquetas)
        Entrada(Menu_Principal.Escritorio, "Mala Direta - Etiquetas por Layout", "Mala_Direta_Etiquetas_Layout", Function() New Tela_Rel_Imprimir_Etiqueta)
        Entrada(Menu_Principal.Escritorio, "Envio de E-mails e Impressão de Cartas", "Envio_Email_Impressao_Cartas", Function() New Tela_Envio_Email_Impressao_Cartas)
        Entrada(Menu_Principal.Escritorio, "Envio Avulso", "Dados_Envio", Function() New Tela_Envio_Avulson)
        Menu_Principal.Escritorio.Items.Add(SubMenu_Escritorio_Bridge)
        Entrada(SubMenu_Escritorio_Bridge, "Exportar Movimentação", "Bridge_Exportar_Movimentacao", Function() New Tela_Bridge_Exportar_Movimentacao)
        Entrada(SubMenu_Escritorio_Bridge, "Importar Cadastros", "Bridge_Importar_Cadastro", Function() New Tela_Bridge_Importar_Cadastro)
        Entrada(SubMenu_Escritorio_Bridge, "Importar Estoque", "Bridge_Importar_Estoque", Function() New Tela_Bridge_Importar_Estoque)
        Entrada(SubMenu_Escritorio_Bridge, "Importar Movimentação", "Bridge_Importar_Movimentacao", Function() New Tela_Bridge_Importar_Movimentacao)
        Entrada(SubMenu_Escritorio_Bridge, "Parâmetros", "Bridge_Parametros", Function() New Tela_Bridge_Parametros)
        Entrada(SubMenu_Escritorio_Bridge, "Séries das Filiais", "Bridge_Series_Filiais", Function() New Tela_Bridge_Series_Filiais)

        ' Changing one's own password: the password screen in its voluntary mode, for the user of this session.
        Dim Item_Trocar_Senha As New JaltaRioMenu_Principal_Item With {.Header = "Trocar Senha"}
        AddHandler Item_Trocar_Senha.Click, Sub(s, a)
                                                a.Handled = True
                                                Dim Tela As New Tela_Redefinir_Senha(Menu_Principal, Nothing, Tela_Redefinir_Senha.Tipo_Tela_Senha.Trocar_Senha, Ambiente.Usuario_Atual.Instancia.Ordem) With {.Owner = Me}
                                                Tela.ShowDialog()
                                            End Sub
        Menu_Principal.Escritorio.Items.Add(Item_Trocar_Senha)
    End Sub

    ''' <summary>The operations search of one direction with its filter, as the screens that search operations build it.</summary>
    Private Shared Function Busca_Operacoes(Titulo As String, Operacao As S9_Ambiente.Enumerador.Tipos_Operacao, Filtro As UserControl) As JaltaRioTela_Acoplavel
        Dim Tela = New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Operacoes, S9_Classe_Dados.Operacoes, S9_Classes.Classe_Operacoes, Tela_Operacoes)(Titulo, {"Busca_Simples"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", Filtro, Nothing, Function() If(Ambiente.Fiscal.Geral.Executando_Fiscal, New Tela_Operacoes_Fiscal, New Tela_Operacoes), False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Shop9)
        Tela.Controlador.Atualiza_Permissoes_Configuracoes(Operacao)
        Return Tela
    End Function

    ''' <summary>The search of the tax classes of one direction (entries or exits), which opens the tax class register.</summary>
    Private Shared Function Busca_Classes_Impostos(Titulo As String, Operacao As S9_Ambiente.Enumerador.Tipos_Operacao) As JaltaRioTela_Acoplavel
        Dim Tela = New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Classe_Imposto, S9_Classe_Dados.Classe_Imposto, S9_Classes.Classe_Classe_Imposto, Tela_Classes_Impostos)(Titulo, {"Busca_Simples"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", Nothing, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", If(Ambiente.Fiscal.Geral.Executando_Fiscal, New UC_Classes_Impostos_Busca_Menu_Fiscal, Nothing), True, Nothing, False, Ambiente.Versao_Shop.Todas)
        Tela.Controlador.Tipo_Operacao = Operacao
        Return Tela
    End Function

    Private Shared Function Controlador_Geral() As S9_Classes.Classe_Geral
        Dim Controlador As New S9_Classes.Classe_Geral
        Controlador.Acha_Ordem1()
        Return Controlador
    End Function

    ''' <summary>Adds a menu entry under Item that opens the screen Criar builds.</summary>
    Private Sub Entrada(Item As JaltaRioMenu_Principal_Item, Titulo As String, Seguranca As String, Criar As Func(Of JaltaRioTela_Acoplavel))
        Dim Sub_Item As New JaltaRioMenu_Principal_Item With {.Header = Titulo}
        AddHandler Sub_Item.Click, Sub(s, a)
                                       a.Handled = True
                                       Abrir(Item, Titulo, Seguranca, Criar)
                                   End Sub
        Item.Items.Add(Sub_Item)
    End Sub

    ''' <summary>
    ''' Opens a screen as the screens open each other: the user's permission for it, the screen, Configurar with the
    ''' menu and the item it came from, docked in the work area. A screen of that title already open comes back.
    ''' </summary>
    Public Sub Abrir(Item As JaltaRioMenu_Principal_Item, Titulo As String, Seguranca As String, Criar As Func(Of JaltaRioTela_Acoplavel))
        If Not Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, Seguranca, Classe_Segurancas.Tipo_Funcao.Acessar, Menu_Principal, "", True) Then Exit Sub

        Dim Aberta = Item.Miniaturas.FirstOrDefault(Function(M) M.Tela.Titulo = Titulo)
        If Aberta IsNot Nothing Then
            Aberta.Exibir()
            Exit Sub
        End If

        Dim Tela = Criar()
        Tela.Configurar(Menu_Principal, Item, Titulo, False)
        Menu_Principal.Acoplar(Tela)
    End Sub

    ''' <summary>
    ''' Closes the open screens before the user is switched (Shift+F6 on the movement screens): the docked ones
    ''' (Acopladas), the undocked ones (Desacopladas) and, with Movimento, the movement screens too. Returns whether
    ''' the user switch is now shown: this program has no login screen, so it never is.
    ''' </summary>
    Public Function Fechar_Todas_Janelas(Acopladas As Boolean, Desacopladas As Boolean, Movimento As Boolean, Tipo_Tela As Telas_Movimento) As Boolean
        Dim Itens = {Menu_Principal.Escritorio, Menu_Principal.Movimento, Menu_Principal.Cadastros}
        Dim Telas = Todas_Miniaturas(Itens).Select(Function(M) M.Tela).Distinct().ToList()
        For Each Tela In Telas
            If Tela.Acoplado AndAlso Not Acopladas Then Continue For
            If Not Tela.Acoplado AndAlso Not Desacopladas Then Continue For
            If Not Movimento AndAlso Tela.GetType().Name.StartsWith("Tela_Movimento") Then Continue For
            Tela.Fechar()
        Next
        Return False
    End Function

    Private Shared Iterator Function Todas_Miniaturas(Itens As IEnumerable) As IEnumerable(Of JaltaRioMiniatura)
        For Each Item In Itens.OfType(Of JaltaRioMenu_Principal_Item)()
            For Each Miniatura In Item.Miniaturas.ToList()
                Yield Miniatura
            Next
            For Each Miniatura In Todas_Miniaturas(Item.Items)
                Yield Miniatura
            Next
        Next
    End Function

End Class
