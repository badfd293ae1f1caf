' Provides the filter options panel of the price-printing screen. Each magnifier click on a lookup
' field opens a selection search through the parent screen's controller. That field is passed as
' the target and its current text as the starting search. The supplier lookup instead builds its
' own simple-search window limited to active suppliers, and its Terminou_Pesquisa event writes the
' chosen record into the controller's Detalhe_Cliente. On load, the three optional search fields
' are hidden according to product configuration, and every handler reaches the parent screen
' through Tela_Pai.
Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes

Public Class UC_Imprime_Preco_Opcoes

    ''' <summary>
    ''' Declared WithEvents so the Handles clause on the Terminou_Pesquisa handler follows whichever
    ''' instance is currently assigned; a new instance is created on every supplier magnifier click.
    ''' </summary>
    Private WithEvents _Pesquisa_Fornecedor_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
    ''' <summary>
    ''' Backing cache for Tela_Pai, filled on first access from the visual tree unless set
    ''' explicitly.
    ''' </summary>
    Private _Tela_Pai As Tela_Imprime_Preco

    Sub New()
        InitializeComponent()

    End Sub

    Private Sub Classe_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Classe_Busca.Clicou_Lupa
        ' Opens the class selection with the root and current screen as hosts, this field as the
        ' target that receives the choice and its typed text as the initial search; the subclass,
        ' group, family, manufacturer and Pesquisa handlers below follow the same call shape with
        ' their own detail and field.
        Tela_Pai.Controlador.Detalhe_Classe.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Classes - Busca", Classe_Busca, Nothing, Classe_Busca.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Nenhum, Nothing, 0, True, True, True, "")
    End Sub
    Private Sub Subclasse_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Subclasse_Busca.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Subclasse.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Subclasses - Busca", Subclasse_Busca, Nothing, Subclasse_Busca.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Nenhum, Nothing, 0, True, True, True, "")
    End Sub
    Private Sub Grupo_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Grupo_Busca.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Grupo.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Grupos - Busca", Grupo_Busca, Nothing, Grupo_Busca.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Nenhum, Nothing, 0, True, True, True, "")

    End Sub
    Private Sub Familia_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Familia_Busca.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Familia.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Famílias - Busca", Familia_Busca, Nothing, Familia_Busca.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Nenhum, Nothing, 0, True, True, True, "")

    End Sub
    Private Sub Fornecedor_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Fornecedor_Busca.Clicou_Lupa
        Prepara_Fornecedor_Cliente()
    End Sub

    Private Sub Prepara_Fornecedor_Cliente()

        ' Built fresh on each click, so filter and layout state from a previous search never
        ' carries over. The three strings are the layouts the window can switch between.
        _Pesquisa_Fornecedor_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Fornecedores - Busca",
            {"Busca_Simples_CliFor",
             "Busca_Media_CliFor",
             "Busca_Completa_CliFor"},
            "Estilo_Expander_Busca_Cadastro", "Estilo_Borda_Externa_Cadastro",
            "Nome",
            New CustomerSupplierSearchFilterView(), Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False,
            Ambiente.Versao_Shop.Todas, New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)

        ' Any template change from the user turns photo searching on, whatever layout was chosen.
        AddHandler _Pesquisa_Fornecedor_Cliente.Alterou_Template,
            Sub()
                _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = True
            End Sub

        ' Photos are searched at first only when the window opens in the complete layout; for
        ' example, opening in "Busca_Simples_CliFor" gives False until the template changes.
        _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos =
            _Pesquisa_Fornecedor_Cliente.Layout_Inicial = "Busca_Completa_CliFor"

        With _Pesquisa_Fornecedor_Cliente.Controlador.Controlador_Filtro

            ' The filter is cleared first so only the properties set below apply. Every type flag
            ' is False except Tipo_Fornecedor, which restricts results to suppliers.
            .Limpar_Propriedades()

            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Funcionario = False
            .Tipo_Cliente = False
            .Tipo_Fornecedor = True

            ' Only active registrations are listed.
            .Ativo = True

            ' Three records are shown per page.
            .Registros_Pagina = 3

        End With

        ' The search window is made at least as large as this panel's current rendered size;
        ' ActualHeight and ActualWidth are zero until the panel has been laid out.
        _Pesquisa_Fornecedor_Cliente.MinHeight = Me.ActualHeight
        _Pesquisa_Fornecedor_Cliente.MinWidth = Me.ActualWidth

        _Pesquisa_Fornecedor_Cliente.Abrir_Selecao(Tela_Pai.Tela_Raiz,
            Tela_Pai.Tela_Em_Si, Fabricante_Busca, "", New Thickness(30, 25, 30, 25), Nothing, False, True, True, True, True)

    End Sub

    Private Sub Fabricante_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Fabricante_Busca.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Fabricante.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Fabricantes - Busca", Fabricante_Busca, Nothing, Fabricante_Busca.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Nenhum, Nothing, 0, True, True, True, "")

    End Sub
    Private Sub Pesquisa1_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Pesquisa1.Clicou_Lupa
        ' The window title comes from the controller's configurable Pesquisa1 label rather than a
        ' fixed text.
        Tela_Pai.Controlador.Detalhe_Pesquisa1.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Tela_Pai.Controlador.Pesquisa1 & " - Busca", Text_Pesquisa1, Nothing, Text_Pesquisa1.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Nenhum, Nothing, 0, True, True, True, "")
    End Sub
    Private Sub Pesquisa2_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Pesquisa2.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Pesquisa2.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Tela_Pai.Controlador.Pesquisa2 & " - Busca", Text_Pesquisa2, Nothing, Text_Pesquisa2.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Nenhum, Nothing, 0, True, True, True, "")
    End Sub
    Private Sub Pesquisa3_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Pesquisa3.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Pesquisa3.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Tela_Pai.Controlador.Pesquisa3 & " - Busca", Text_Pesquisa3, Nothing, Text_Pesquisa3.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Nenhum, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub _Pesquisa_Fornecedor_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor_Cliente.Terminou_Pesquisa

        ' A cancelled search leaves Detalhe_Cliente untouched, and Entidade_Selecionada is not
        ' read.
        If Cancelado Then
            Exit Sub
        End If

        ' Desabilita_Buscas is True only while the three values below are written and is set back
        ' to False right after, so its effect covers just these assignments.
        Tela_Pai.Controlador.Detalhe_Cliente.Desabilita_Buscas = True
        ' The record's Codigo becomes the key, Ordem the value to save and Nome the displayed
        ' description.
        Tela_Pai.Controlador.Detalhe_Cliente.Valor_Chave = Entidade_Selecionada.Codigo
        Tela_Pai.Controlador.Detalhe_Cliente.Valor_Salvar = Entidade_Selecionada.Ordem
        Tela_Pai.Controlador.Detalhe_Cliente.Valor_Detalhe = Entidade_Selecionada.Nome
        Tela_Pai.Controlador.Detalhe_Cliente.Desabilita_Buscas = False

    End Sub

    ''' <summary>
    ''' Each optional search is hidden as a set of three elements: the text field, its description
    ''' and its detail.
    ''' </summary>
    Private Sub UC_Imprime_Preco_Opcoes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        If Not Ambiente.Configuracao_Produto.USAR_PESQUISA1 Then
            Text_Pesquisa1.Visibility = Visibility.Collapsed
            Descricao_Pesquisa1.Visibility = Visibility.Collapsed
            Detalhe_Pesquisa1.Visibility = Visibility.Collapsed
        End If

        If Not Ambiente.Configuracao_Produto.USAR_PESQUISA2 Then
            Text_Pesquisa2.Visibility = Visibility.Collapsed
            Descricao_Pesquisa2.Visibility = Visibility.Collapsed
            Detalhe_Pesquisa2.Visibility = Visibility.Collapsed
        End If

        If Not Ambiente.Configuracao_Produto.USAR_PESQUISA3 Then
            Text_Pesquisa3.Visibility = Visibility.Collapsed
            Descricao_Pesquisa3.Visibility = Visibility.Collapsed
            Detalhe_Pesquisa3.Visibility = Visibility.Collapsed
        End If

        ' The surrounding group is collapsed only when all three searches are switched off. If any
        ' one is enabled, the group stays visible with only its enabled rows showing.
        If Not Ambiente.Configuracao_Produto.USAR_PESQUISA1 _
        And Not Ambiente.Configuracao_Produto.USAR_PESQUISA2 _
        And Not Ambiente.Configuracao_Produto.USAR_PESQUISA3 Then
            Grupo_Pesquisas.Visibility = Visibility.Collapsed
        End If

    End Sub

    Public Property Tela_Pai As Tela_Imprime_Preco
        Get
            ' Walks up the visual tree for the nearest Tela_Imprime_Preco and caches it. If none
            ' is found, the field stays Nothing and the search is repeated on the next access.
            If _Tela_Pai Is Nothing Then _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Imprime_Preco)(Me, Nothing)
            Return _Tela_Pai
        End Get
        Set(value As Tela_Imprime_Preco)
            ' An explicit assignment replaces the visual-tree lookup for later accesses.
            _Tela_Pai = value
        End Set
    End Property
End Class
