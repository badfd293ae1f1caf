' A WPF user control for default entry settings, where each lookup button opens a search screen
' and feeds the choice back into the parent configuration screen's controller. Plans of accounts,
' operation and cash box searches go through the matching detail objects on
' Tela_Pai.Controlador_Configuracoes. The supplier search is built here and kept in a WithEvents
' field. When it finishes, the Terminou_Pesquisa handler writes the chosen record's Ordem into
' Detalhe_Cli_For.
Imports System.Windows
Imports JaltaRio_Funcoes.Arvore_Visual
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes.Funcoes
Public Class UC_Entradas_Configuracoes_Padroes
    ''' <summary>
    ''' Resolved again on every read, not cached, so every lookup handler needs this control to
    ''' already sit inside a Tela_Entradas_Configuracoes.
    ''' </summary>
    Public ReadOnly Property Tela_Pai As Tela_Entradas_Configuracoes
        Get
            Return Localiza_Visual_Parent(Of Tela_Entradas_Configuracoes)(Me, Nothing)
        End Get
    End Property
    ''' <summary>
    ''' Declared WithEvents so the Handles clause on Terminou_Pesquisa attaches to whichever
    ''' instance the latest click assigned.
    ''' </summary>
    Private WithEvents _Pesquisa_Fornecedor As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
    ''' <summary>
    ''' Opens the level 3 plan search for the default entry account, using the box as both the
    ''' anchor and the result target.
    ''' </summary>
    Private Sub Plano3_Entrada_Padrao_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Plano3_Entrada_Padrao.Clicou_Lupa
        Tela_Pai.Controlador_Configuracoes.Detalhe_Plano_Contas3.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Planos de Contas Nível 3 - Busca", [Plano3_Entrada_Padrao], Nothing, [Plano3_Entrada_Padrao].Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness, [Plano3_Entrada_Padrao],,,, Nothing)
    End Sub
    ''' <summary>
    ''' Same as the default plan lookup, but it fills the freight account through
    ''' Detalhe_Plano_Contas3_Frete.
    ''' </summary>
    Private Sub Plano3_Entrada_Frete_Padrao_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Plano3_Entrada_Frete_Padrao.Clicou_Lupa
        Tela_Pai.Controlador_Configuracoes.Detalhe_Plano_Contas3_Frete.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Planos de Contas Nível 3 - Busca", [Plano3_Entrada_Frete_Padrao], Nothing, [Plano3_Entrada_Frete_Padrao].Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness, [Plano3_Entrada_Frete_Padrao],,,, Nothing)
    End Sub
    Sub New()

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()
        ' Adicione quaisquer inicializações após a chamada InitializeComponent().
        Tabela_Preco.ItemsSource = Dados.Retorna_Tabelas_Preco
    End Sub
    Private Sub Operacao_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Operacao_Busca.Clicou_Lupa
        ' This is the only lookup with a fixed 200/70 margin.
        Tela_Pai.Controlador_Configuracoes.Detalhe_Operacao.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Operações de Entrada - Busca", Operacao_Busca, Nothing, Operacao_Busca.Text, Nothing, Nothing, Nothing, "",,, New Thickness(200, 70, 200, 70))
    End Sub
    Private Sub Caixa_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Caixa_Busca.Clicou_Lupa
        Tela_Pai.Controlador_Configuracoes.Detalhe_Caixa.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Caixas - Busca", [Caixa_Busca], Nothing, Caixa_Busca.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Nothing)
    End Sub
    Private Sub Fornecedor_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Fornecedor_Busca.Clicou_Lupa
        Dim Tela_Cli_For As New CustomerSupplierSearchFilterView

        ' Save and clear are hidden because the filter view serves only as a search filter here.
        Tela_Cli_For.B_Gravar.Visibility = Visibility.Hidden
        Tela_Cli_For.B_Limpar.Visibility = Visibility.Hidden

        ' A new search object is built on each click, so filter settings from earlier searches do
        ' not carry over.
        _Pesquisa_Fornecedor = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Fornecedores - Busca",
                                           {"Busca_Simples_CliFor",
                                            "Busca_Media_CliFor",
                                            "Busca_Completa_CliFor"},
                                            "Estilo_Expander_Busca_Movimento",
                                            "Estilo_Borda_Externa_Movimento",
                                            "Nome",
                                            Tela_Cli_For,, Nothing, False, False,, "",,, True,,, Ambiente.Versao_Shop.Shop9,
                                            New Classe_Cli_For(False, False))
        ' Photos are searched only in the complete layout, for example switching to
        ' "Busca_Media_CliFor" sets it False.
        AddHandler _Pesquisa_Fornecedor.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                              _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")
                                                          End Sub
        ' The event fires only on change, so the starting layout must set the flag here.
        _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = (_Pesquisa_Fornecedor.Layout_Inicial = "Busca_Completa_CliFor")
        With _Pesquisa_Fornecedor.Controlador.Controlador_Filtro
            .Limpar_Propriedades()
            .Tipo_Cliente = False
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = True
            .Tipo_Funcionario = False
            .Todos_Ativo_Inativo = False
            .Ativo = True
            .Registros_Pagina = 3
        End With
        _Pesquisa_Fornecedor.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Fornecedor_Busca, Fornecedor_Busca.Text, New Thickness(30, 25, 30, 25),
                                          Fornecedor_Busca, False, True, True, True, True)
    End Sub
    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor.Terminou_Pesquisa
        ' A cancelled or empty result leaves the previously saved supplier unchanged.
        If Cancelado Or Entidade_Selecionada Is Nothing Then Exit Sub
        ' Only the record's Ordem is stored, not the entity itself.
        Tela_Pai.Controlador_Configuracoes.Detalhe_Cli_For.Valor_Salvar = Entidade_Selecionada.Ordem
    End Sub
End Class
