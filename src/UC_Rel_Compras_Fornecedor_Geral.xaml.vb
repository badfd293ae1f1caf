' Backs a supplier-purchases report filter panel with two lookup buttons and a start-date picker.
' The branch button hands its search to the parent screen's controller. The supplier button builds
' a new search window each time and limits its filter to active suppliers. It opens that window
' over the supplier text box. The chosen supplier's key arrives later through the
' Terminou_Pesquisa handler, which stores it on the parent controller. The parent screen is found
' once by searching up the visual tree and then kept in a cache.
Imports JaltaRio_Funcoes
Imports S9_Ambiente.Ambiente
Imports S9_Classe_Dados
Imports S9_Classes


Public Class UC_Rel_Compras_Fornecedor_Geral

    ''' <summary>
    ''' Holds the parent screen once it has been found or set, so the visual tree is searched only
    ''' while this is still Nothing.
    ''' </summary>
    Private _Tela_Pai As Tela_Rel_Compras_Fornecedor

    Public Property Tela_Pai As Tela_Rel_Compras_Fornecedor

        Get
            ' The search can only find the parent after this control has been placed inside it; if
            ' the search returns Nothing, the next read searches again.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Rel_Compras_Fornecedor)(Me, Nothing)
            End If

            Return _Tela_Pai
        End Get

        Set(ByVal value As Tela_Rel_Compras_Fornecedor)
            _Tela_Pai = value
        End Set
    End Property

    ''' <summary>
    ''' Declared WithEvents so the Terminou_Pesquisa handler follows whatever instance is assigned
    ''' here; each supplier lookup replaces it with a new window.
    ''' </summary>
    Private WithEvents _Pesquisa_Fornecedor As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

    Private Sub Text_Filial_Clicou_Lupa(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Text_Filial.Clicou_Lupa
        ' Delegates the branch lookup to the parent controller, anchored on Text_Filial and seeded
        ' with the text already typed there.
        Tela_Pai.Controlador.Detalhe_Filial.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                                                                      "Filiais - Busca",
                                                                       CType(Text_Filial, System.Windows.Controls.Control), Nothing,
                                                                       Text_Filial.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New System.Windows.Thickness, Nothing, False, False,
                                                                       S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Modulo_Principal_Container_Total_Componentes)

    End Sub
    Private Sub Text_Fornecedor_Clicou_Lupa(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Text_Fornecedor.Clicou_Lupa

        'Chamando a tela
        Dim Tela_Cliente_Nova As New CustomerSupplierSearchFilterView

        'devido a ela ser muito grande, não mostrar os botões de gravar, pois no balconista sempre será disparada assim
        Tela_Cliente_Nova.B_Gravar.Visibility = System.Windows.Visibility.Hidden
        Tela_Cliente_Nova.B_Limpar.Visibility = Visibility.Hidden

        ' Builds a supplier search offering three layouts (simple, medium, complete) in the
        ' Balconista mode.
        _Pesquisa_Fornecedor = New Tela_Busca_Simples(Of S9DbContext,
                                             Cli_For, Cli_For_Movimento,
                                             Classe_Cli_For, Tela_Cli_For)("Clientes e Fornecedores - Busca",
                                                                             {"Busca_Simples_CliFor",
                                                                             "Busca_Media_CliFor",
                                                                             "Busca_Completa_CliFor"},
                                                                             "Estilo_Expander_Busca_Movimento",
                                                                             "Estilo_Borda_Externa_Movimento",
                                                                             "Nome",
                                                                             Tela_Cliente_Nova, Nothing, Nothing,
                                                                             False, False, Nothing, "",
                                                                             "Últimos Acessados",
                                                                             Nothing, True,
                                                                             Nothing, False, S9_Ambiente.Ambiente.Versao_Shop.Balconista, New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)

        ' Attached to this new instance only, so photo search is turned on just while the complete
        ' layout is the active template.
        AddHandler _Pesquisa_Fornecedor.Alterou_Template, Sub(send, Nome_Template)
                                                              _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")
                                                          End Sub

        ' The handler above covers later template switches; this sets the same flag for the layout
        ' the window starts with.
        _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = (_Pesquisa_Fornecedor.Layout_Inicial = "Busca_Completa_CliFor")

        ' Clears the filter first so that only these settings apply: supplier type only, active
        ' records only.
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
        End With

        ' Makes the search window at least as large as this panel's current rendered size.
        _Pesquisa_Fornecedor.MinHeight = Me.ActualHeight
        _Pesquisa_Fornecedor.MinWidth = Me.ActualWidth
        ' Opens the search anchored on Text_Fornecedor with margins of 30 left and right and 25
        ' top and bottom.
        _Pesquisa_Fornecedor.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Text_Fornecedor,
                                            "", New System.Windows.Thickness(30, 25, 30, 25), Text_Fornecedor, False,
                                            True, True, True, True)
    End Sub
    Private Sub UC_Rel_Estoque_Vendas_Grade_Geral_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' Puts the cursor on the start date as soon as the panel loads.
        Dtp_Inicio.Focus()
    End Sub

    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor.Terminou_Pesquisa

        ' A cancelled search leaves the previously stored supplier value untouched.
        If Cancelado Then Exit Sub

        ' Stores the selection's Ordem as the supplier value; the cast fails unless the selected
        ' entity is a Cli_For at runtime.
        Tela_Pai.Controlador.Detalhe_Fornecedor.Valor_Salvar = CType(Entidade_Selecionada, Cli_For).Ordem

    End Sub

End Class
