' A WPF user control, hosted by a Tela_Saidas_Configuracoes parent, lets the user pick default
' values for outgoing movements: an operation, a cash register, a client, two salespeople and a
' price table. The constructor fills the price-table list. The Loaded handler hides the
' cash-register and required-operation sections depending on the fiscal state. The operation and
' cash-register lookups hand the whole selection to the parent's Configuracao detail objects,
' while the client and salesperson lookups build search screens here whose Terminou_Pesquisa
' events write the chosen record's Ordem into the matching Detalhe_*.Valor_Salvar. _Tela_Pai must
' be assigned before Loaded fires or any lookup is clicked, because those handlers dereference it
' without a null check.
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Funcoes
Imports S9_Classes
Imports S9_Classe_Dados.S9DbContext

''' <summary>
''' Holds no state of its own besides the parent reference and the three search screens. Every
''' chosen value is stored on the parent's Configuracao, so this control only reads from and writes
''' to that shared object.
''' </summary>
Public Class UC_Saidas_Configuracoes_Padroes_Entrar_Tela
    ''' <summary>
    ''' Public so the owning screen can set it after construction. It supplies Tela_Raiz and
    ''' Tela_Em_Si to every search call and Configuracao, which holds the detail objects that
    ''' receive the results. It is not set here, so a Nothing value raises an exception on the first
    ''' use.
    ''' </summary>
    Public _Tela_Pai As Tela_Saidas_Configuracoes
    ''' <summary>
    ''' Declared WithEvents so the Handles clause on _Pesquisa_Cliente_Terminou_Pesquisa follows
    ''' whatever instance is assigned. Each lupa click assigns a new search screen, and VB moves the
    ''' handler from the old instance to the new one.
    ''' </summary>
    Private WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext,
                                                               S9_Classe_Dados.Cli_For,
                                                               S9_Classe_Dados.Cli_For_Movimento,
                                                               S9_Classes.Classe_Cli_For,
                                                               S9_Telas.Tela_Cli_For)
 
    ''' <summary>
    ''' Kept separate from _Pesquisa_Vendedor2 even though the type is the same, so each finished
    ''' search reaches its own handler and fills Detalhe_Vendedor1 rather than Detalhe_Vendedor2.
    ''' </summary>
    Private WithEvents _Pesquisa_Vendedor1 As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext,
                                                                  S9_Classe_Dados.Funcionarios,
                                                                  S9_Classe_Dados.Funcionarios,
                                                                  S9_Classes.Classe_Funcionarios,
                                                                  S9_Telas.Tela_Funcionarios)

    ''' <summary>
    ''' Second salesperson search. Its completion handler writes to Detalhe_Vendedor2, and that
    ''' separate routing is the only reason it exists beside _Pesquisa_Vendedor1.
    ''' </summary>
    Private WithEvents _Pesquisa_Vendedor2 As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext,
                                                              S9_Classe_Dados.Funcionarios,
                                                              S9_Classe_Dados.Funcionarios,
                                                              S9_Classes.Classe_Funcionarios,
                                                              S9_Telas.Tela_Funcionarios)

    ''' <summary>
    ''' Does not handle the result here. Detalhe_Operacao.Selecionar receives the Operacao_Busca box
    ''' itself and its current text, so whatever the user has typed seeds the operation search. Any
    ''' write-back is done by the detail object, not by a handler in this class.
    ''' </summary>
    Private Sub Operacao_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Operacao_Busca.Clicou_Lupa

        Dim Detalhes_SubTabela As Detalhes_Sub_Tabela(Of Operacoes) =
            _Tela_Pai.Configuracao.Detalhe_Operacao

        ' The fixed Thickness(200, 70, 200, 70) is the only argument that differs from the
        ' cash-register lookup below, which passes Nothing in that position.
        Detalhes_SubTabela.Selecionar(_Tela_Pai.Tela_Raiz,
                                      _Tela_Pai.Tela_Em_Si,
                                      "Operações de Saída - Busca",
                                      Operacao_Busca,
                                      Nothing,
                                      Operacao_Busca.Text,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      "",
                                      Nothing,
                                      Nothing,
                                      New Thickness(200, 70, 200, 70),
                                      Nothing,
                                      False,
                                      False,
                                      Ambiente.Estilo_Borda_Fundo_Modulos.Padrao,
                                      Nothing,
                                      0,
                                      True,
                                      True,
                                      True,
                                      "")

    End Sub

    Private Sub Operacao_Busca_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Operacao_Busca.TextChanged

    End Sub

    ''' <summary>
    ''' When Conexao_Shop9 is the empty string, the method returns before the query runs.
    ''' Tabela_Preco is then left without an ItemsSource, so the price-table list stays empty for
    ''' the life of this instance.
    ''' </summary>
    Sub New()

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Insira qualquer inicialização depois da chamada InitializeComponent().

        If Ambiente.Banco_Dados.Conexao_Shop9 = "" Then Exit Sub


        ' Runs only in the constructor, so the list reflects the price tables that exist when the
        ' control is created and is not refreshed by anything in this class.
        Tabela_Preco.ItemsSource = Funcoes.Dados.Retorna_Tabelas_Preco(True,
                                                                       True,
                                                                       True,
                                                                       False,
                                                                       Nothing,
                                                                       False)

    End Sub

    ''' <summary>
    ''' Only collapses controls and never makes them visible again, so once a section is hidden it
    ''' stays hidden even if Loaded fires again.
    ''' </summary>
    Private Sub UC_Saidas_Configuracoes_Padroes_Entrar_Tela_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Uses And, not AndAlso, so _Tela_Pai.Configuracao.Tipo_Tela is read even when fiscal mode
        ' is off, and a missing parent fails here in every case. With fiscal mode on and Tipo_Tela
        ' equal to Ecf, the three cash-register controls are hidden and the next block also hides
        ' the border, so four elements are collapsed. With fiscal mode on for any other screen
        ' type, only the border is hidden. With fiscal mode off, nothing is hidden.
        If Ambiente.Fiscal.Geral.Executando_Fiscal = True _
            And _Tela_Pai.Configuracao.Tipo_Tela = Enumerador.Movimento.Telas.Telas_Movimento.Ecf Then

            Padroes_Caixa.Visibility = Windows.Visibility.Collapsed
            Padrao_Caixa_Permite_Alterar.Visibility = Windows.Visibility.Collapsed
            Caixa_Mostrar.Visibility = Windows.Visibility.Collapsed

        End If

        ' Depends only on the fiscal flag and not on the screen type, so the required-operation
        ' border is hidden for every fiscal screen, including Ecf.
        If Ambiente.Fiscal.Geral.Executando_Fiscal = True Then

            Borda_Exige_Operacao_Padrao.Visibility = Windows.Visibility.Collapsed

        End If

    End Sub

    ''' <summary>
    ''' Works the same way as the operation lookup but through Detalhe_Caixa. It passes Nothing
    ''' where the operation lookup passes its margin Thickness, and it seeds the search with
    ''' Caixa_Busca's current text.
    ''' </summary>
    Private Sub Caixa_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Caixa_Busca.Clicou_Lupa

        _Tela_Pai.Configuracao.Detalhe_Caixa.Selecionar(_Tela_Pai.Tela_Raiz,
                                                       _Tela_Pai.Tela_Em_Si,
                                                       "Caixas - Busca",
                                                       Caixa_Busca,
                                                       Nothing,
                                                       Caixa_Busca.Text,
                                                       Nothing,
                                                       Nothing,
                                                       Nothing,
                                                       "",
                                                       Nothing,
                                                       Nothing,
                                                       Nothing,
                                                       Nothing,
                                                       False,
                                                       False,
                                                       Ambiente.Estilo_Borda_Fundo_Modulos.Padrao,
                                                       Nothing,
                                                       0,
                                                       True,
                                                       True,
                                                       True,
                                                       "")

    End Sub

    ''' <summary>
    ''' Builds a new client search screen on every click instead of reusing one. The filter,
    ''' template callback and filter values below are therefore set from scratch each time and do
    ''' not carry over from an earlier search.
    ''' </summary>
    Private Sub Cliente_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Cliente_Busca.Clicou_Lupa

        ' A fresh filter view is created per search. Its save and clear buttons are set to Hidden,
        ' which in WPF keeps their layout space while making them invisible and unclickable.
        Dim Novo_Filtro As New CustomerSupplierSearchFilterView

        Novo_Filtro.B_Gravar.Visibility = Windows.Visibility.Hidden

        Novo_Filtro.B_Limpar.Visibility = Windows.Visibility.Hidden

        ' Offers three templates, and the photo logic below recognises only the last one,
        ' Busca_Completa_CliFor. Renaming that entry without changing the two comparisons below
        ' would silently turn photo searching off.
        _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext,
                                                   S9_Classe_Dados.Cli_For,
                                                   S9_Classe_Dados.Cli_For_Movimento,
                                                   S9_Classes.Classe_Cli_For,
                                                   S9_Telas.Tela_Cli_For) _
                                                 ("Clientes - Busca",
                                                  New String() {"Busca_Simples_CliFor",
                                                                "Busca_Media_CliFor",
                                                                "Busca_Completa_CliFor"},
                                                  "Estilo_Expander_Busca_Movimento",
                                                  "Estilo_Borda_Externa_Movimento",
                                                  "Nome",
                                                  Novo_Filtro,
                                                  Nothing,
                                                  Nothing,
                                                  False,
                                                  False,
                                                  Nothing,
                                                  "",
                                                  "Últimos Acessados",
                                                  Nothing,
                                                  True,
                                                  Nothing,
                                                  False,
                                                  Ambiente.Versao_Shop.Shop9,
                                                  New S9_Classes.Classe_Cli_For(False, False),
                                                  Nothing,
                                                  Nothing,
                                                  "",
                                                  Nothing)

        Dim Controlador_Filtro As Classe_Configuracoes_Filtros_Cli_For

        ' The lambda is attached to the instance just created, so each search screen carries
        ' exactly one template-change handler. It captures the field rather than a local, so it
        ' acts on whatever _Pesquisa_Cliente holds when the event fires.
        AddHandler _Pesquisa_Cliente.Alterou_Template,
            Sub(send As Object, Nome_Template As String)

                ' Photo searching is enabled only for the complete template. For example,
                ' switching to Busca_Media_CliFor sets Pesquisar_Fotos to False, and switching
                ' back to Busca_Completa_CliFor sets it to True.
                _Pesquisa_Cliente.Controlador.Pesquisar_Fotos =
                    (Nome_Template = "Busca_Completa_CliFor")

            End Sub

        ' Applies the same rule to the starting layout, so the flag is correct before the user
        ' changes templates.
        _Pesquisa_Cliente.Controlador.Pesquisar_Fotos =
            (_Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor")

        ' Takes the filter object the controller already owns and changes it in place, unlike the
        ' salesperson lookups, which replace theirs with a new instance.
        Controlador_Filtro = _Pesquisa_Cliente.Controlador.Controlador_Filtro

        ' Clears the filter before setting values, so only the settings that follow apply. The end
        ' result is client type only, active records only and three records per page.
        Controlador_Filtro.Limpar_Propriedades()

        Controlador_Filtro.Tipo_Cliente = True

        Controlador_Filtro.Tipo_Comissionado = False

        Controlador_Filtro.Tipo_Outros = False

        Controlador_Filtro.Tipo_Revendedor = False

        Controlador_Filtro.Tipo_Fornecedor = False

        Controlador_Filtro.Tipo_Funcionario = False

        ' Set to False alongside Ativo = True, so the search is limited to active records instead
        ' of listing all of them.
        Controlador_Filtro.Todos_Ativo_Inativo = False

        Controlador_Filtro.Ativo = True

        Controlador_Filtro.Registros_Pagina = 3

        ' Passes Cliente_Busca twice, in the third and sixth positions, along with its current
        ' text as the initial search and a 30/25 margin. The chosen record arrives through
        ' Terminou_Pesquisa, not through a return value.
        _Pesquisa_Cliente.Abrir_Selecao(_Tela_Pai.Tela_Raiz,
                                        _Tela_Pai.Tela_Em_Si,
                                        Cliente_Busca,
                                        Cliente_Busca.Text,
                                        New Thickness(30, 25, 30, 25),
                                        Cliente_Busca,
                                        False,
                                        True,
                                        True,
                                        True,
                                        True)

    End Sub

    ''' <summary>
    ''' Creates a salesperson search with only the simple and medium templates. It has no template
    ''' handler and leaves photo settings untouched, unlike the client lookup.
    ''' </summary>
    Private Sub Vendedor1_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Vendedor1_Busca.Clicou_Lupa

        _Pesquisa_Vendedor1 =
                          New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext,
                                        S9_Classe_Dados.Funcionarios,
                                        S9_Classe_Dados.Funcionarios,
                                        S9_Classes.Classe_Funcionarios,
                                        S9_Telas.Tela_Funcionarios) _
                                      ("Vendedores - Busca",
                                       New String() {"Busca_Simples_Funcionarios",
                                                     "Busca_Media_Funcionarios"},
                                       "Estilo_Expander_Busca_Movimento",
                                       "Estilo_Borda_Externa_Movimento",
                                       "Nome",
                                       New Tela_Funcionarios_Busca_Filtro,
                                       Nothing,
                                       Nothing,
                                       False,
                                       False,
                                       Nothing,
                                       "",
                                       "Últimos Acessados",
                                       Nothing,
                                       True,
                                       Nothing,
                                       False,
                                       Ambiente.Versao_Shop.Shop9,
                                       New S9_Classes.Classe_Funcionarios(True, False),
                                       Nothing,
                                       Nothing,
                                       "",
                                       Nothing)

        ' Replaces the controller's filter with a new object instead of clearing the existing one.
        ' Only Vendedor and Tecnico are then set, so the search lists salespeople and excludes
        ' technicians.
        _Pesquisa_Vendedor1.Controlador.Controlador_Filtro =
        New Classe_Configuracoes_Filtros_Funcionarios(False)


        _Pesquisa_Vendedor1.Controlador.Controlador_Filtro.Vendedor = True

        _Pesquisa_Vendedor1.Controlador.Controlador_Filtro.Tecnico = False

        ' Opens with a uniform margin of 10 and seeds the search with Vendedor1_Busca's text. The
        ' result is handled by _Pesquisa_Vendedor1_Terminou_Pesquisa.
        _Pesquisa_Vendedor1.Abrir_Selecao(_Tela_Pai.Tela_Raiz,
                                    _Tela_Pai.Tela_Em_Si,
                                    Vendedor1_Busca,
                                    Vendedor1_Busca.Text,
                                    New Thickness(10),
                                    Vendedor1_Busca,
                                    False,
                                    True,
                                    True,
                                    True,
                                    True)

    End Sub

    ''' <summary>
    ''' Matches the first salesperson lookup step for step. Only the field, the source box and the
    ''' target detail differ, so a change to one of these two methods usually needs to be made in
    ''' the other.
    ''' </summary>
    Private Sub Vendedor2_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Vendedor2_Busca.Clicou_Lupa

        _Pesquisa_Vendedor2 =
                          New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext,
                                        S9_Classe_Dados.Funcionarios,
                                        S9_Classe_Dados.Funcionarios,
                                        S9_Classes.Classe_Funcionarios,
                                        S9_Telas.Tela_Funcionarios) _
                                      ("Vendedores - Busca",
                                       New String() {"Busca_Simples_Funcionarios",
                                                     "Busca_Media_Funcionarios"},
                                       "Estilo_Expander_Busca_Movimento",
                                       "Estilo_Borda_Externa_Movimento",
                                       "Nome",
                                       New Tela_Funcionarios_Busca_Filtro,
                                       Nothing,
                                       Nothing,
                                       False,
                                       False,
                                       Nothing,
                                       "",
                                       "Últimos Acessados",
                                       Nothing,
                                       True,
                                       Nothing,
                                       False,
                                       Ambiente.Versao_Shop.Shop9,
                                       New S9_Classes.Classe_Funcionarios(True, False),
                                       Nothing,
                                       Nothing,
                                       "",
                                       Nothing)

        ' Replaced for the same reason as in the first salesperson lookup, so this search also
        ' lists salespeople and excludes technicians.
        _Pesquisa_Vendedor2.Controlador.Controlador_Filtro =
        New Classe_Configuracoes_Filtros_Funcionarios(False)


        _Pesquisa_Vendedor2.Controlador.Controlador_Filtro.Vendedor = True

        _Pesquisa_Vendedor2.Controlador.Controlador_Filtro.Tecnico = False

        _Pesquisa_Vendedor2.Abrir_Selecao(_Tela_Pai.Tela_Raiz,
                                    _Tela_Pai.Tela_Em_Si,
                                    Vendedor2_Busca,
                                    Vendedor2_Busca.Text,
                                    New Thickness(10),
                                    Vendedor2_Busca,
                                    False,
                                    True,
                                    True,
                                    True,
                                    True)

    End Sub

    ''' <summary>
    ''' When the search is cancelled or nothing is selected, the method returns and leaves the
    ''' previously saved value unchanged. Only the record's Ordem is stored, not the entity itself.
    ''' </summary>
    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(Cancelado As Boolean,
                                                   Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Cliente.Terminou_Pesquisa
        If Cancelado = True Or Entidade_Selecionada Is Nothing Then Exit Sub
        _Tela_Pai.Configuracao.Detalhe_Cli_For.Valor_Salvar = Entidade_Selecionada.Ordem
    End Sub

    ''' <summary>
    ''' Same guard as the client handler. A selected employee's Ordem becomes
    ''' Detalhe_Vendedor1.Valor_Salvar, and a cancelled search leaves that value as it was.
    ''' </summary>
    Private Sub _Pesquisa_Vendedor1_Terminou_Pesquisa(Cancelado As Boolean,
                                                   Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Vendedor1.Terminou_Pesquisa

        If Cancelado = True Or Entidade_Selecionada Is Nothing Then Exit Sub

        _Tela_Pai.Configuracao.Detalhe_Vendedor1.Valor_Salvar = Entidade_Selecionada.Ordem

    End Sub

    ''' <summary>
    ''' Fills Detalhe_Vendedor2 only. Because the two salesperson fields are separate, finishing one
    ''' search never overwrites the other default.
    ''' </summary>
    Private Sub _Pesquisa_Vendedor2_Terminou_Pesquisa(Cancelado As Boolean,
                                               Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Vendedor2.Terminou_Pesquisa
        If Cancelado = True Or Entidade_Selecionada Is Nothing Then Exit Sub
        _Tela_Pai.Configuracao.Detalhe_Vendedor2.Valor_Salvar = Entidade_Selecionada.Ordem
    End Sub

    Protected Overridable Sub Valida_Operacao_Fiscal()

    End Sub

End Class
