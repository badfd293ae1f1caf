' A user control that collects selection filters and hands lookups to the controller of the
' enclosing Tela_Rel_Varias_Filiais screen. Each lookup button on a text box calls Selecionar on
' the matching Detalhe_* object of that controller. The supplier lookup instead builds its own
' search window, restricted to supplier records, and writes the chosen code into
' Detalhe_Fornecedor. On load, the three optional search fields are hidden according to product
' configuration flags.
Imports System.Windows
Imports S9_Utilitarios_Dados
Imports S9_Classe_Dados
Imports System.Data.Entity
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Funcoes
Imports JaltaRioControls


Public Class UC_Rel_Varias_Filiais_Selecoes

    ''' <summary>
    ''' Declared WithEvents so the Alterou_Template and Terminou_Pesquisa handlers attach to
    ''' whatever instance is assigned; each supplier lookup click assigns a new one, moving the
    ''' handlers to it.
    ''' </summary>
    Private WithEvents _Pesquisa_Fornecedor As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

    Dim _Tela_Pai As Tela_Rel_Varias_Filiais

    ''' <summary>
    ''' Every lookup handler dereferences this property without a check, so the control must sit
    ''' inside a Tela_Rel_Varias_Filiais when a button is clicked.
    ''' </summary>
    Public Property Tela_Pai As Tela_Rel_Varias_Filiais
        Get
            ' Looked up lazily and cached in _Tela_Pai; while the lookup yields Nothing, each
            ' access repeats it.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Rel_Varias_Filiais)(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get
        Set(value As Tela_Rel_Varias_Filiais)
            _Tela_Pai = value
        End Set
    End Property

#Region "Lupas"

    Private Sub Text_Classe_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Classe.Clicou_Lupa

        ' Each lookup handler passes the same root and screen pair, a window title, the text box
        ' as target, Nothing, and the box's current text.
        Tela_Pai.Controlador.Detalhe_Classe.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Classes - Busca",
                                                                   Text_Classe, Nothing, Text_Classe.Text)

    End Sub

    Private Sub Text_Fabricante_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Fabricante.Clicou_Lupa

        Tela_Pai.Controlador.Detalhe_Fabricante.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Fabricantes - Busca",
                                                   Text_Fabricante, Nothing, Text_Fabricante.Text)

    End Sub

    Private Sub Text_Familia_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Familia.Clicou_Lupa

        Tela_Pai.Controlador.Detalhe_Familia.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Famílias - Busca",
                                                   Text_Familia, Nothing, Text_Familia.Text)

    End Sub

    Private Sub Text_Grupo_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Grupo.Clicou_Lupa

        Tela_Pai.Controlador.Detalhe_Grupo.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Grupos - Busca",
                                                   Text_Grupo, Nothing, Text_Grupo.Text)

    End Sub

    Private Sub Text_Pesquisa1_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Pesquisa1.Clicou_Lupa

        ' The title comes from the controller's label, so a Pesquisa1 of "Cor" yields "Cor -
        ' Busca".
        Tela_Pai.Controlador.Detalhe_Pesquisa1.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Tela_Pai.Controlador.Pesquisa1 + " - Busca",
                                                   Text_Pesquisa1, Nothing, Text_Pesquisa1.Text)


    End Sub

    Private Sub Text_Pesquisa2_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Pesquisa2.Clicou_Lupa

        Tela_Pai.Controlador.Detalhe_Pesquisa2.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Tela_Pai.Controlador.Pesquisa2 + " - Busca",
                                               Text_Pesquisa2, Nothing, Text_Pesquisa2.Text)

    End Sub

    Private Sub Text_Pesquisa3_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Pesquisa3.Clicou_Lupa

        Tela_Pai.Controlador.Detalhe_Pesquisa3.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Tela_Pai.Controlador.Pesquisa3 + " - Busca",
                                                   Text_Pesquisa3, Nothing, Text_Pesquisa3.Text)
    End Sub


    Private Sub Text_SubClasse_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_SubClasse.Clicou_Lupa

        Tela_Pai.Controlador.Detalhe_SubClasse.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Subclasses - Busca",
                                                  Text_SubClasse, Nothing, Text_SubClasse.Text)

    End Sub


    Private Sub Text_Fornecedor_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Fornecedor.Clicou_Lupa

        ' The filter panel is passed to the search window with its save and clear buttons hidden.
        Dim _estilo_expander As New CustomerSupplierSearchFilterView

        _estilo_expander.B_Gravar.Visibility = Visibility.Hidden
        _estilo_expander.B_Limpar.Visibility = Visibility.Hidden

        _Pesquisa_Fornecedor = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Fornecedores - Busca",
                                                                                                               {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", _estilo_expander)

        ' Photo search is on only when the window starts in the full layout; the same rule is
        ' reapplied when the template changes.
        _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = (_Pesquisa_Fornecedor.Layout_Inicial = "Busca_Completa_CliFor")

        With _Pesquisa_Fornecedor.Controlador.Controlador_Filtro

            ' Clearing first resets filter state before the type flags are set, leaving
            ' Tipo_Fornecedor as the only type enabled.
            .Limpar_Propriedades()

            .Tipo_Cliente = False
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = True
            .Tipo_Funcionario = False
            .Todos_Ativo_Inativo = True
            .Ativo = True

        End With

        ' The search window is at least as large as this control's current rendered size.
        _Pesquisa_Fornecedor.MinHeight = ActualHeight
        _Pesquisa_Fornecedor.MinWidth = ActualWidth

        ' The Thickness is the left, top, right and bottom margin (30, 25, 30, 25).
        _Pesquisa_Fornecedor.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Text_Fornecedor, Text_Fornecedor.Text, New Thickness(30, 25, 30, 25), Text_Fornecedor)

    End Sub

    Private Sub _Pesquisa_Fornecedor_Alterou_Template(Sender As Object, Nome_Template As String) Handles _Pesquisa_Fornecedor.Alterou_Template

        ' Keeps Pesquisar_Fotos in step with the layout chosen by the user after the window opens.
        _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")

    End Sub

    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor.Terminou_Pesquisa

        ' A cancelled search leaves the current supplier key unchanged.
        If Cancelado = False Then
            ' Reads the _Tela_Pai field directly; it is already set because the lookup click that
            ' opened this search went through Tela_Pai.
            _Tela_Pai.Controlador.Detalhe_Fornecedor.Valor_Chave = Entidade_Selecionada.Codigo
        End If

    End Sub

#End Region


    Private Sub UC_Rel_Varias_Filiais_Selecoes_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded

        ' Each disabled search hides its text box, description and detail together, and Collapsed
        ' frees their layout space.
        If Ambiente.Configuracao_Produto.USAR_PESQUISA1 = False Then
            Text_Pesquisa1.Visibility = Windows.Visibility.Collapsed
            Descricao_Pesquisa1.Visibility = Windows.Visibility.Collapsed
            Detalhe_Pesquisa1.Visibility = Windows.Visibility.Collapsed
        End If

        If Ambiente.Configuracao_Produto.USAR_PESQUISA2 = False Then
            Text_Pesquisa2.Visibility = Windows.Visibility.Collapsed
            Descricao_Pesquisa2.Visibility = Windows.Visibility.Collapsed
            Detalhe_Pesquisa2.Visibility = Windows.Visibility.Collapsed
        End If

        If Ambiente.Configuracao_Produto.USAR_PESQUISA3 = False Then
            Text_Pesquisa3.Visibility = Windows.Visibility.Collapsed
            Descricao_Pesquisa3.Visibility = Windows.Visibility.Collapsed
            Detalhe_Pesquisa3.Visibility = Windows.Visibility.Collapsed
        End If

        ' The surrounding group is hidden only when all three searches are disabled; if any one is
        ' enabled, the group stays visible.
        If Ambiente.Configuracao_Produto.USAR_PESQUISA1 = False And
            Ambiente.Configuracao_Produto.USAR_PESQUISA2 = False And
            Ambiente.Configuracao_Produto.USAR_PESQUISA3 = False Then
            Grupo_Pesquisas.Visibility = Windows.Visibility.Collapsed
        End If

    End Sub


End Class
