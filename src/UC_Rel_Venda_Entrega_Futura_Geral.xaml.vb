' Code-behind for a report filter panel in which the user picks a branch, a customer and a product
' through lookup buttons, and each choice is written into a detail field on the parent screen's
' controller. The branch lookup is handed to the controller's branch detail. The customer and
' product lookups build a new search screen on each click, and that screen's Terminou_Pesquisa
' event returns the chosen entity. The product lookup also resizes this panel, and possibly the
' host window, to the search screen's minimum size before opening it, then shrinks the panel back
' to the root screen's minimum size when the search ends. Every path reaches the parent screen
' through Tela_Pai, which is looked up lazily in the visual tree.
Imports System.Windows

Imports S9_Classe_Dados
Imports S9_Classes
Imports JaltaRio_Funcoes
Imports S9_Utilitarios_Dados

Imports S9_Funcoes

Imports S9_Ambiente

Imports JaltaRioControls


Partial Public Class UC_Rel_Venda_Entrega_Futura_Geral

#Region "Variáveis"

    ''' <summary>
    ''' Declared WithEvents, so the Handles clause follows whichever instance is currently assigned,
    ''' and reassigning it on each click moves Terminou_Pesquisa to the new search.
    ''' </summary>
    Private WithEvents _Pesquisa_Cli_For As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For, Classe_Cli_For, Tela_Cli_For)

    Private WithEvents _Pesquisa_Prod_Serv As Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)

    ''' <summary>
    ''' Cache behind Tela_Pai; it stays Nothing until the property is first read or explicitly set.
    ''' </summary>
    Private _Tela_Pai As Tela_Rel_Venda_Entrega_Futura

#End Region


#Region "Propriedades"

    Public Property Tela_Pai As Tela_Rel_Venda_Entrega_Futura
        Get
            ' The visual tree is searched only while the cache is empty; if the lookup yields
            ' Nothing, the next read searches again.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Rel_Venda_Entrega_Futura)(Me, Nothing)
            End If

            Return _Tela_Pai
        End Get
        Set(value As Tela_Rel_Venda_Entrega_Futura)
            _Tela_Pai = value
        End Set
    End Property

#End Region

#Region "Filiais, Cliente E Produto"

    Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Filial.Clicou_Lupa

        ' The lookups pass the next filter control along a chain: branch to Busca_Cliente,
        ' customer to Busca_Produto, product to DatePicker_Data_Inicial. Here the current
        ' Busca_Filial text seeds the branch search.
        Tela_Pai.Controlador.Detalhe_Filial.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Filiais - Busca", Busca_Cliente, Nothing, Busca_Filial.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Busca_Filial, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Mais_Um_Tres, Nothing, 0, False, True, True, "")

    End Sub

    Private Sub Busca_Cliente_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Cliente.Clicou_Lupa

        ' A new search screen is built on every click and replaces the previous one, so only the
        ' newest instance reports back to the handler below.
        _Pesquisa_Cli_For = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For, Classe_Cli_For, Tela_Cli_For)(
            "Clientes - Busca",
            New String() {"Busca_Simples_CliFor",
                          "Busca_Media_CliFor",
                          "Busca_Completa_CliFor"},
            "Estilo_Expander_Busca_Movimento",
            "Estilo_Borda_Externa_Movimento",
            "Nome",
            New CustomerSupplierSearchFilterView,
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
            Ambiente.Versao_Shop.Todas,
            New Classe_Cli_For(False, False),
            Nothing,
            Nothing,
            "",
            Nothing)

        ' Photos are searched only while the full template, Busca_Completa_CliFor, is active;
        ' switching to the simple or medium template turns the flag off again.
        AddHandler _Pesquisa_Cli_For.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                           _Pesquisa_Cli_For.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")
                                                       End Sub

        With _Pesquisa_Cli_For
            ' The typed text in Busca_Cliente becomes the initial search term.
            .Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Busca_Produto, Busca_Cliente.Text, New Thickness(10, 40, 10, 10), Busca_Cliente, False, True, True, True, True)
        End With

    End Sub

    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For) Handles _Pesquisa_Cli_For.Terminou_Pesquisa

        If Cancelado = False Then
            ' A confirmed search that returns no entity leaves the customer detail unchanged.
            If Entidade_Selecionada Is Nothing = True Then Exit Sub

            With Tela_Pai.Controlador.Detalhe_Cliente

                ' Ordem, Codigo and Nome are written into Valor_Salvar, Valor_Chave and
                ' Valor_Detalhe while Desabilita_Buscas is True; it is set back to False
                ' afterwards so the detail accepts searches again.
                .Desabilita_Buscas = True

                .Valor_Salvar = Entidade_Selecionada.Ordem
                .Valor_Chave = Entidade_Selecionada.Codigo
                .Valor_Detalhe = Entidade_Selecionada.Nome

                .Desabilita_Buscas = False

            End With
        End If


    End Sub

    Private Sub Busca_Produto_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Produto.Clicou_Lupa

        _Pesquisa_Prod_Serv = New Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)(
            "Produtos - Busca",
            New String() {"Busca_Simples_ProdServ",
                          "Busca_Media_ProdServ",
                          "Busca_Completa_ProdServ"},
            "Estilo_Expander_Busca_Movimento",
            "Estilo_Borda_Externa_Movimento",
            "Nome",
            New Tela_ProdServ_Busca_Filtro,
            Nothing,
            Nothing,
            False,
            False,
            New UC_ProdServ_Filtro_Texto_Adicional,
            "",
            "Últimos Acessados",
            Nothing,
            True,
            Nothing,
            False,
            Ambiente.Versao_Shop.Todas,
            New Classe_ProdServ(False, False),
            Nothing,
            Nothing,
            "",
            Nothing)

        ' Limits the product filter to edition, grid, lot, normal and serial items and excludes
        ' services.
        With _Pesquisa_Prod_Serv.Controlador.Controlador_Filtro

            .Tipo_Edicao = True
            .Tipo_Grade = True
            .Tipo_Lote = True
            .Tipo_Normal = True
            .Tipo_Serie = True
            .Tipo_Servico = False

        End With

        ' Captured once so that the animation callbacks below use the same window and element
        ' after the animations finish.
        Dim Janela_Pai As Window = Tela_Pai.Janela_Responsavel
        Dim Elemento As FrameworkElement = Me

        ' The panel is animated in both directions to the search screen's minimum size. The host
        ' window is resized only when it is a JaltaRioJanela_Host.
        Modulo_Animacoes.Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(_Pesquisa_Prod_Serv.Altura_Minima), Nothing, 100, 0,
                                       Sub()
                                           Elemento.Height = _Pesquisa_Prod_Serv.Altura_Minima
                                           If TypeOf Janela_Pai Is JaltaRioJanela_Host Then
                                               Janela_Pai.Width = _Pesquisa_Prod_Serv.Largura_Minima
                                           End If
                                       End Sub, False)

        ' The search screen is opened only in this width animation's completion callback, after
        ' the panel has reached the search's minimum width. Its opacity is zeroed first so that it
        ' stays invisible until Exibir shows it.
        Modulo_Animacoes.Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(_Pesquisa_Prod_Serv.Largura_Minima), Nothing, 100, 0,
                                        Sub()
                                            _Pesquisa_Prod_Serv.Opacity = 0
                                            _Pesquisa_Prod_Serv.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, DatePicker_Data_Inicial, Busca_Produto.Text, New Thickness(10, 40, 10, 10), Busca_Produto, False, Tela_Pai.Botoes_Controle_Tela.Mostrar_Chanfro, True, True, True)
                                            _Pesquisa_Prod_Serv.Exibir(100, 0, Nothing, True)
                                            Elemento.Width = _Pesquisa_Prod_Serv.Largura_Minima
                                            If TypeOf Janela_Pai Is JaltaRioJanela_Host Then
                                                Janela_Pai.Height = _Pesquisa_Prod_Serv.Altura_Minima
                                            End If
                                        End Sub, False)

    End Sub

    Private Sub _Pesquisa_Prod_Serv_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Prod_Serv_Busca) Handles _Pesquisa_Prod_Serv.Terminou_Pesquisa

        With Me

            ' Matches the 100 used by the opening animations, so the panel shrinks at the same
            ' pace it grew.
            Dim Duracao_Animacao As Decimal = 100

            Dim Janela_Pai As Window = .Tela_Pai.Janela_Responsavel

            Dim Elemento As FrameworkElement = Me

            ' Shrinking starts before the cancel check, so the panel returns to the root screen's
            ' minimum size whether the search was cancelled or confirmed. The host window's size
            ' is not restored here.
            MODULO_ANIMACOES.Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(Tela_Pai.Tela_Raiz.MinHeight), Nothing, CInt(Duracao_Animacao), 0,
                                           Sub()
                                               Elemento.Height = Tela_Pai.Tela_Raiz.MinHeight
                                           End Sub, True)

            MODULO_ANIMACOES.Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(Tela_Pai.Tela_Raiz.MinWidth), Nothing, CInt(Duracao_Animacao), 0,
                                            Sub()
                                                Elemento.Width = Tela_Pai.Tela_Raiz.MinWidth
                                            End Sub, True)

            ' Leaves only after the resize animations have been started, so a cancelled or empty
            ' result changes nothing but the panel's size.
            If Cancelado = True Or Entidade_Selecionada Is Nothing = True Then Exit Sub

            ' Same guarded write as for the customer: Desabilita_Buscas wraps the assignment of
            ' Ordem, Codigo and Nome to the product detail.
            With Tela_Pai.Controlador.Detalhe_Produto

                .Desabilita_Buscas = True

                .Valor_Salvar = Entidade_Selecionada.Ordem
                .Valor_Chave = Entidade_Selecionada.Codigo
                .Valor_Detalhe = Entidade_Selecionada.Nome

                .Desabilita_Buscas = False

            End With

        End With

    End Sub

#End Region

End Class
