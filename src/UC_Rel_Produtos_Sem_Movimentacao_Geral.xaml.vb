' A filter panel hosted inside a Tela_Rel_Produtos_Sem_Movimentacao screen, where the user picks a
' branch and a supplier through lookup screens. Every lookup reads the root screen, the controller
' and the responsible window from the parent screen, which is found lazily in the visual tree. A
' click on the supplier magnifier builds a new simple search, presets its filter and animates this
' control to 510 by 900. Only when the width animation completes is the search opened. When the
' search ends, the control animates back to the root screen's minimum size, and a chosen
' supplier's Ordem is written to the controller's supplier detail.
Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Public Class UC_Rel_Produtos_Sem_Movimentacao_Geral

    ''' <summary>
    ''' Declared WithEvents so the Terminou_Pesquisa handler below is attached to it. Each supplier
    ''' click assigns a new instance, and the assignment moves that handler from the old instance to
    ''' the new one.
    ''' </summary>
    Private WithEvents _Pesquisa_Fornecedor As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
    Private _Tela_Pai As Tela_Rel_Produtos_Sem_Movimentacao
    Public Property Tela_Pai() As Tela_Rel_Produtos_Sem_Movimentacao
        Get
            ' The parent is looked up only while the field is Nothing, so a found parent is
            ' cached. A lookup that leaves it Nothing is simply retried on the next read.
            If _Tela_Pai Is Nothing Then

                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Rel_Produtos_Sem_Movimentacao)(Me)

            End If
            Return _Tela_Pai
        End Get
        Set(value As Tela_Rel_Produtos_Sem_Movimentacao)
            ' Setting the parent directly skips the visual-tree search entirely.
            _Tela_Pai = value
        End Set
    End Property

#Region "Ajuda dos componentes"

    Private Sub B_Ajuda_Marcar_Produtos_Como_Inativos_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Marcar_Produtos_Como_Inativos.MouseUp
        ' A Static local in an instance method keeps one popup reference per control instance,
        ' across clicks.
        Static _Ajuda As Ajuda_Marcar_Produtos_Como_Inativos

        ' A new popup is built only when there is none yet or the previous one's Situacao is
        ' Indefinido; otherwise the click does nothing, so repeated clicks do not stack popups.
        If _Ajuda Is Nothing OrElse _Ajuda.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Indefinido Then
            _Ajuda = New Ajuda_Marcar_Produtos_Como_Inativos
            _Ajuda.Mostrar(Me, B_Ajuda_Marcar_Produtos_Como_Inativos)
        End If
    End Sub

#End Region

    Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Filial.Clicou_Lupa
        ' The branch lookup is delegated to the controller's Detalhe_Filial. The text already
        ' typed in Busca_Filial is passed as the starting search text, along with a Thickness of
        ' 200,70,200,70 and the Movimento border style.
        Tela_Pai.Controlador.Detalhe_Filial.Selecionar(Tela_Pai.Tela_Raiz,
                                                       Tela_Pai.Tela_Em_Si,
                                                       "Filiais - Busca",
                                                       Busca_Fornecedor,
                                                       Nothing,
                                                       Busca_Filial.Text,
                                                       Nothing,
                                                       Nothing,
                                                       Nothing,
                                                       "",
                                                       Nothing,
                                                       Nothing,
                                                       New Thickness(200, 70, 200, 70),
                                                       Busca_Filial,
                                                       False,
                                                       False,
                                                       Ambiente.Estilo_Borda_Fundo_Modulos.Movimento,
                                                       Nothing,
                                                       0,
                                                       True,
                                                       True,
                                                       True,
                                                       "")
    End Sub

    Private Sub Busca_Fornecedor_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Fornecedor.Clicou_Lupa

        Dim Janela_Responsavel As Window
        Dim Controle_Situcao As FrameworkElement

        Dim Filtro_Busca_CliFor As CustomerSupplierSearchFilterView

        Dim Controlador_Filtro_CliFor As Classe_Configuracoes_Filtros_Cli_For

        'pesquisa Fornecedor
        '-------------------------------------------------------------------------------------------------
        Filtro_Busca_CliFor = New CustomerSupplierSearchFilterView
        ' The save and clear buttons of the filter view are hidden, so its settings cannot be
        ' saved or cleared from this lookup.
        Filtro_Busca_CliFor.B_Gravar.Visibility = Visibility.Hidden
        Filtro_Busca_CliFor.B_Limpar.Visibility = Visibility.Hidden

        ' A fresh search screen is created on every click. It offers three layout templates and
        ' uses "Nome" and a Classe_Cli_For built with two False flags.
        _Pesquisa_Fornecedor = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Fornecedores - Busca",
                                                                                                                                 New String() {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                                                                                                                                 "Estilo_Expander_Busca_Movimento",
                                                                                                                                 "Estilo_Borda_Externa_Movimento",
                                                                                                                                 "Nome",
                                                                                                                                 Filtro_Busca_CliFor,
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
                                                                                                                                 Ambiente.Versao_Shop.Normal,
                                                                                                                                 New Classe_Cli_For(False, False),
                                                                                                                                 Nothing,
                                                                                                                                 Nothing,
                                                                                                                                 "",
                                                                                                                                 Nothing)

        ' Photo searching follows the active template: it is on only for "Busca_Completa_CliFor"
        ' and off for the simple and medium layouts.
        AddHandler _Pesquisa_Fornecedor.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                              _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = If(Nome_Template = "Busca_Completa_CliFor", True, False)
                                                          End Sub

        ' The handler above covers later template switches, and this line covers the starting
        ' layout. For example, a Layout_Inicial of "Busca_Media_CliFor" leaves photos off until
        ' the user switches to the complete layout.
        _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = If(_Pesquisa_Fornecedor.Layout_Inicial = "Busca_Completa_CliFor", True, False)

        ' These two sizes drive both animations below and the resizing of a host window.
        _Pesquisa_Fornecedor.Altura_Minima = 510
        _Pesquisa_Fornecedor.Largura_Minima = 900

        'esconde os filtros de cliente
        Controlador_Filtro_CliFor = _Pesquisa_Fornecedor.Controlador.Controlador_Filtro

        With Controlador_Filtro_CliFor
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

        ' Only the local reference is dropped; the filter object stays reachable through the
        ' search controller.
        Controlador_Filtro_CliFor = Nothing

        ' Captured into locals so the completion lambdas below use the same window and control.
        Janela_Responsavel = Tela_Pai.Janela_Responsavel

        Controle_Situcao = Me

        ' Animates this control's height from its current ActualHeight, truncated by CInt, to
        ' Altura_Minima (for example 300 to 510). The callback then sets Height to 510 explicitly
        ' and widens a host window to 900. The height callback sizes the window's width, and the
        ' width callback further down sizes its height.
        Modulo_Animacoes.Animar_Altura(Controle_Situcao, CInt(Controle_Situcao.ActualHeight), CInt(_Pesquisa_Fornecedor.Altura_Minima), Nothing, 100, 0,
                                       Sub()
                                           Controle_Situcao.Height = _Pesquisa_Fornecedor.Altura_Minima
                                           If TypeOf Janela_Responsavel Is JaltaRioControls.JaltaRioJanela_Host Then
                                               Janela_Responsavel.Width = _Pesquisa_Fornecedor.Largura_Minima
                                           End If
                                       End Sub, False)
        ' The selection is opened only when the width animation completes, after the panel has
        ' begun growing to 900 wide. The host window is resized only when it is a
        ' JaltaRioJanela_Host; any other window keeps its size.
        Modulo_Animacoes.Animar_Largura(Controle_Situcao, CInt(Controle_Situcao.ActualWidth), CInt(_Pesquisa_Fornecedor.Largura_Minima), Nothing, 100, 0,
                                        Sub()
                                            ' The search is made fully transparent before it is
                                            ' opened. Exibir then makes it visible, so it does not
                                            ' appear half laid out.
                                            _Pesquisa_Fornecedor.Opacity = 0
                                            ' The search is opened inside the parent's root
                                            ' screen. It receives DatePicker_Data_Inicial, the
                                            ' current Busca_Fornecedor text as the initial query,
                                            ' a margin of 30,25,30,25, and Busca_Fornecedor
                                            ' itself.
                                            _Pesquisa_Fornecedor.Abrir_Selecao(Tela_Pai.Tela_Raiz,
                                                                               Tela_Pai.Tela_Em_Si,
                                                                               DatePicker_Data_Inicial,
                                                                               Busca_Fornecedor.Text,
                                                                               New Thickness(30, 25, 30, 25),
                                                                               Busca_Fornecedor,
                                                                               False,
                                                                               True,
                                                                               True,
                                                                               True,
                                                                               True)
                                            _Pesquisa_Fornecedor.Exibir(100, 0, Nothing, True)
                                            ' Width is pinned to 900 after the search is shown. A
                                            ' host window then gets its height of 510, which
                                            ' completes the window resize started in the height
                                            ' callback.
                                            Controle_Situcao.Width = _Pesquisa_Fornecedor.Largura_Minima
                                            If TypeOf Janela_Responsavel Is JaltaRioControls.JaltaRioJanela_Host Then
                                                Janela_Responsavel.Height = _Pesquisa_Fornecedor.Altura_Minima
                                            End If
                                        End Sub, False)
    End Sub

    ''' <summary>
    ''' Runs whenever the search ends, including on cancel. The shrink animations below therefore
    ''' always run before the result is checked.
    ''' </summary>
    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor.Terminou_Pesquisa

        Dim Janela_Responsavel As Window
        Dim Controle_Situcao As FrameworkElement

        Janela_Responsavel = Tela_Pai.Janela_Responsavel

        Controle_Situcao = Me

        ' Height animates back to the root screen's MinHeight and is then set to it. The final
        ' argument is True here, while the growing animations used False.
        Modulo_Animacoes.Animar_Altura(Controle_Situcao, CInt(Controle_Situcao.ActualHeight), CInt(Tela_Pai.Tela_Raiz.MinHeight), Nothing, 100, 0,
                                       Sub()
                                           Controle_Situcao.Height = Tela_Pai.Tela_Raiz.MinHeight
                                       End Sub, True)
        ' Width returns to the root screen's MinWidth in the same way. The host window's size is
        ' not restored here.
        Modulo_Animacoes.Animar_Largura(Controle_Situcao, CInt(Controle_Situcao.ActualWidth), CInt(Tela_Pai.Tela_Raiz.MinWidth), Nothing, 100, 0,
                                        Sub()
                                            Controle_Situcao.Width = Tela_Pai.Tela_Raiz.MinWidth
                                        End Sub, True)

        'carrega o cliente automatico
        If Entidade_Selecionada IsNot Nothing Then

            ' A cancelled search stores nothing, and so does a search with no selected entity.
            ' Otherwise the selected entity is cast with DirectCast to Cli_For, which throws if
            ' the runtime object is not a Cli_For. Its Ordem then becomes the supplier detail's
            ' Valor_Salvar.
            If Cancelado Then
                Exit Sub
            End If

            'move a ordem da entidade para o detalhe_sub_tabela
            Tela_Pai.Controlador.Detalhe_Fornecedor.Valor_Salvar = DirectCast(Entidade_Selecionada, Cli_For).Ordem
        End If

    End Sub

End Class
