' Code-behind for the selection panel of the complete sale-price calculation, where the user fills
' lookup fields, picks a destination table and a rounding rule, and then builds the price table.
' Each magnifier handler opens a search through a detail object of the parent screen's controller,
' with the current field text as the starting filter. Each handler also passes the field that
' follows it in this sequence: Produto, Classe, SubClasse, Grupo, Familia, Fornecedor, Fabricante,
' Pesquisa1, Pesquisa2, Pesquisa3, B_Montar_Tabela. Supplier and product searches are built here
' as WithEvents windows whose Terminou_Pesquisa results are written into controller details. Every
' handler reaches through Tela_Pai, so it must be assigned before the control is used.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Markup
Imports System.Windows.Media
Imports S9_Ambiente.Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports JaltaRio_Funcoes
Imports JaltaRioControls

''' <summary>
''' Interaction logic for UC_Calculo_Preco_Venda_Completo_Selecoes.xaml
''' </summary>
Partial Public Class UC_Calculo_Preco_Venda_Completo_Selecoes
    Inherits UserControl

    ''' <summary>
    ''' Because the field is declared WithEvents, assigning a new search window on each magnifier
    ''' click moves the Terminou_Pesquisa handler to that new instance.
    ''' </summary>
    Private WithEvents _Pesquisa_Fornecedor As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

    Dim _Espera_Circular As Espera_Circular

    ''' <summary>
    ''' WithEvents for the same reason as the supplier search: a new instance is assigned on every
    ''' product magnifier click, and its Terminou_Pesquisa handler follows it.
    ''' </summary>
    Private WithEvents _Pesquisa_Prod_Serv As Tela_Busca_ProdServ_Avancada

    ''' <summary>
    ''' The parent screen that owns the wait indicator, the slider menu and the controller that all
    ''' handlers here read and write.
    ''' </summary>
    Property Tela_Pai As Tela_Calculo_Preco_Venda_Completo
    ''' <summary>
    ''' Validates the two required fields, runs the product query off the UI thread, and then moves
    ''' the slider from this panel to CompleteSalePriceTable.
    ''' </summary>
    Private Async Sub B_Montar_Tabela_Click(sender As Object, e As RoutedEventArgs) Handles B_Montar_Tabela.Click

        _Espera_Circular = New Espera_Circular
        ' The indicator goes up before validation. On the failure path it is only removed when the
        ' error popup closes.
        Tela_Pai.Insere_Espera_Circular()

        ' Builds one message from up to two parts. If both fields are blank, both phrases are
        ' joined; if only the rounding rule is blank, only its phrase appears; if both are filled,
        ' the result is empty and the method continues.
        Dim Falta_Campos = If(String.IsNullOrWhiteSpace(Tabela_Destino.Text), " - Escolha Tabelas de Destino Para os Preços!", "") &
                            If(String.IsNullOrWhiteSpace(Valores_Arredondar.Text), " - Escolha a Regra de Arredondamento dos Preços!", "")

        If Not String.IsNullOrWhiteSpace(Falta_Campos) Then

            Dim _Dialogo_Popup_Content = New Dialogo_Popup_Content
            Dim _Dialogo_Popup = New Dialogo_Popup.Interface_Usuario
            Dim Titulo = "Ops...Parece que Esqueceu Alguns Campos"
            Dim SubTitulo = "Preencha Campos Faltantes para Calcular os Preços"
            _Dialogo_Popup_Content.Popular(Falta_Campos, _Dialogo_Popup, 230, Nothing, Nothing, "Popup_Erro")
            _Dialogo_Popup.Popular(Tela_Pai.Tela_Raiz, Tela_Em_Si, Titulo, SubTitulo, Nothing, _Dialogo_Popup_Content, 195, Nothing, Nothing, Nothing, Nothing, 426, 1)
            _Dialogo_Popup.B_Confirmar.Focus()
            ' The wait indicator raised above stays visible behind the dialog until the user
            ' closes it.
            AddHandler _Dialogo_Popup.Fechado, Sub() Tela_Pai.Remove_Espera_Circular()

            Exit Sub

        End If

        _Espera_Circular = New Espera_Circular
        ' The indicator raised before validation is removed and raised again, so only one
        ' insertion is pending when the Remove after the query runs.
        Tela_Pai.Remove_Espera_Circular()
        Tela_Pai.Insere_Espera_Circular()

        ' Pesquisa_Produtos runs on a thread-pool thread. The Await resumes on the UI thread,
        ' which lets the slider items below be changed directly.
        Await Task.Run(Sub() Tela_Pai.Controlador.Pesquisa_Produtos())
        Tela_Pai.Remove_Espera_Circular()
        ' Item 1 is enabled before it is selected, and item 0 is disabled only after navigation
        ' has happened.
        CType(Tela_Pai.Slider_Menu.Items(1), JaltaRioSliderItem).IsEnabled = True
        Tela_Pai.Slider_Menu.Seleciona_UserControl(Of CompleteSalePriceTable)(Nothing, Nothing)
        CType(Tela_Pai.Slider_Menu.Items(0), JaltaRioSliderItem).IsEnabled = False
    End Sub

    ''' <summary>
    ''' Opens the class search with the typed text as its filter and Busca_SubClasse as the next
    ''' field in the sequence.
    ''' </summary>
    Private Sub Busca_Classe_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Classe.Clicou_Lupa

        Tela_Pai.Controlador.Detalhe_Classe.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Classes - Busca", Me.Busca_SubClasse, Nothing,
                                                            Me.Busca_Classe.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness,
                                                            Me.Busca_Classe, False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Busca_Familia_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Familia.Clicou_Lupa

        Tela_Pai.Controlador.Detalhe_Familia.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Famílias - Busca", Me.Busca_Fornecedor, Nothing,
                                                            Me.Busca_Familia.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness,
                                                            Me.Busca_Familia, False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub


    Private Sub Busca_Grupo_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Grupo.Clicou_Lupa

        Tela_Pai.Controlador.Detalhe_Grupo.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Grupos - Busca", Me.Busca_Familia, Nothing,
                                                           Me.Busca_Grupo.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness,
                                                           Me.Busca_Grupo, False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Busca_SubClasse_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_SubClasse.Clicou_Lupa

        Tela_Pai.Controlador.Detalhe_SubClasse.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Subclasses - Busca", Me.Busca_Grupo, Nothing,
                                                           Me.Busca_SubClasse.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness,
                                                           Me.Busca_SubClasse, False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Busca_Pesquisa1_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Pesquisa1.Clicou_Lupa

        ' The dialog title comes from the configured label for the first search field rather than
        ' from a fixed string.
        Tela_Pai.Controlador.Detalhe_Pesquisa1.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Configuracao_Produto.PESQUISA_1 & " - Busca",
                                                          Me.Busca_Pesquisa2, Nothing, Me.Busca_Pesquisa1.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness,
                                                          Me.Busca_Pesquisa1, False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Busca_Pesquisa2_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Pesquisa2.Clicou_Lupa

        Tela_Pai.Controlador.Detalhe_Pesquisa2.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Configuracao_Produto.PESQUISA_2 & " - Busca",
                                                          Me.Busca_Pesquisa3, Nothing, Me.Busca_Pesquisa2.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness,
                                                          Me.Busca_Pesquisa2, False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Busca_Pesquisa3_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Pesquisa3.Clicou_Lupa

        ' The last lookup in the sequence hands on to the build button instead of another field.
        Tela_Pai.Controlador.Detalhe_Pesquisa3.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Configuracao_Produto.PESQUISA_3 & " - Busca",
                                                           Me.B_Montar_Tabela, Nothing, Me.Busca_Pesquisa3.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness,
                                                           Me.Busca_Pesquisa3, False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub


    ''' <summary>
    ''' Builds a new supplier search with three layouts. It limits the type filter to suppliers and
    ''' opens with Busca_Fabricante as the next field.
    ''' </summary>
    Private Sub Busca_Fornecedor_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Fornecedor.Clicou_Lupa

        _Pesquisa_Fornecedor = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Fornecedores - Busca",
                                                              {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                                                              "", "", "Nome", New CustomerSupplierSearchFilterView(),
                                                              Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Versao_Shop.Versao,
                                                              New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)


        AddHandler _Pesquisa_Fornecedor.Alterou_Template, AddressOf OnTemplateChanged

        ' Photo loading is on only when the initial layout is the complete one. OnTemplateChanged
        ' keeps this flag in step when the user switches layouts.
        _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = (_Pesquisa_Fornecedor.Layout_Inicial = "Busca_Completa_CliFor")

        ' Only Tipo_Fornecedor is true, so the search lists suppliers and no other partner kind.
        With _Pesquisa_Fornecedor.Controlador.Controlador_Filtro
            .Tipo_Cliente = False
            .Tipo_Comissionado = False
            .Tipo_Fornecedor = True
            .Tipo_Funcionario = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
        End With

        _Pesquisa_Fornecedor.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Me.Busca_Fabricante, Me.Busca_Fornecedor.Text, New Thickness(30, 25, 30, 25), Me.Busca_Fornecedor,
                                           False, False, True, True, True)

    End Sub

    ''' <summary>
    ''' Recomputes the photo flag whenever the layout changes. For example, switching to
    ''' Busca_Media_CliFor turns photo loading off.
    ''' </summary>
    Private Sub OnTemplateChanged(send As Object, Nome_Template As String)
        _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")
    End Sub

    ''' <summary>
    ''' Only the supplier's Ordem reaches the controller. A cancelled search leaves the earlier
    ''' value untouched.
    ''' </summary>
    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor.Terminou_Pesquisa

        If Cancelado Then Exit Sub

        ' The result is typed as Cli_For_Movimento and cast to Cli_For. A result of any other
        ' runtime type raises InvalidCastException here.
        Dim _Cli_For = CType(Entidade_Selecionada, Cli_For)

        Tela_Pai.Controlador.Detalhe_Fornecedor.Valor_Salvar = _Cli_For.Ordem
    End Sub

    Private Sub Busca_Fabricante_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Fabricante.Clicou_Lupa

        Tela_Pai.Controlador.Detalhe_Fabricante.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Fabricantes - Busca",
                Me.Busca_Pesquisa1, Nothing,
                Me.Busca_Fabricante.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness, Me.Busca_Fabricante,
                False, False, Nothing, Nothing, 0, True, True, True, "")

    End Sub

    ''' <summary>
    ''' Tells the controller that Nome_Tabela changed, so anything bound to that name re-reads the
    ''' new destination table.
    ''' </summary>
    Private Sub Tabela_Destino_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Tabela_Destino.SelectionChanged
        Tela_Pai.Controlador.Envia_Propriedade_Alterada("Nome_Tabela")
    End Sub

    ''' <summary>
    ''' Opens the advanced product search in its Consulta_II mode with extra buttons hidden, a
    ''' minimum size of 800 by 432, and Busca_Classe as the next field.
    ''' </summary>
    Private Sub Produto_Clicou_Lupa() Handles Busca_Produto.Clicou_Lupa


        _Pesquisa_Prod_Serv = New Tela_Busca_ProdServ_Avancada(Tipo_Busca_Avancada_Prod_Serv.Consulta_II, True, "Estilo_Borda_Externa_Cadastro", "Estilo_Expander_Busca_Cadastro", "", False,
                                                        New UC_Texto_Adicional_Busca_Avancada_2, False)

        _Pesquisa_Prod_Serv.UC_Botoes_Adicionais.Visibility = Visibility.Collapsed

        ' The filter is cleared first, and then the item type is fixed to Produto. The type
        ' selector in the filter panel is disabled so the user cannot change it.
        _Pesquisa_Prod_Serv.Controlador.Controlador_Filtro.Limpar_Propriedades()


        _Pesquisa_Prod_Serv.Controlador.Controlador_Filtro_Busca_Avancada.Tipo_Prod_Serv = Ex_Enumeradores.Ler_Codigo(Classe_ProdServ_Filtros_Avancados.Tipo_Item.Produto)
        CType(_Pesquisa_Prod_Serv.UserControl_Filtro, UC_ProdServ_Busca_Avancada_Filtro_Consulta_2).Tipo_Item.IsEnabled = False

        _Pesquisa_Prod_Serv.MinHeight = 432
        _Pesquisa_Prod_Serv.MinWidth = 800

        ' Every stock kind is enabled, results come 100 at a time, and the industry is set to
        ' Vestuario.
        With _Pesquisa_Prod_Serv.Controlador.Controlador_Filtro_Busca_Avancada

            .Tipo_Edicao = True
            .Tipo_Normal = True
            .Tipo_Lote = True
            .Tipo_Serie = True
            .Tipo_Servico = True
            .Tipo_Grade = True

            .Quantidade_Exibicao = Classe_ProdServ_Filtros_Avancados.Quantidades_Exibicao.V100

            .Industria = Classe_ProdServ_Filtros_Avancados.Tipos_Industria.Vestuario

        End With

        _Pesquisa_Prod_Serv.Label_Titulo.Text = "Produtos - Consulta 2"

        _Pesquisa_Prod_Serv.Abrir_Selecao(Tela_Pai.Tela_Raiz, Me.Tela_Em_Si, Me.Busca_Classe, Me.Busca_Produto.Text,
                                                              New Thickness(10, 10, 10, 10), Me.Busca_Produto, False, True, True, 0)

    End Sub
    Private Sub _Pesquisa_Prod_Serv_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Linha_Pesquisa_Avancada_Prod_Serv) Handles _Pesquisa_Prod_Serv.Terminou_Pesquisa

        ' Both a cancelled search and a null selection leave the product detail unchanged.
        If Cancelado Or Entidade_Selecionada Is Nothing Then Exit Sub

        ' Valor_Salvar, Valor_Chave and Valor_Detalhe are written while Desabilita_Buscas is
        ' raised. Whatever that flag gates stays off until all three describe the same product
        ' row.
        Tela_Pai.Controlador.Detalhe_Produto.Desabilita_Buscas = True
        Tela_Pai.Controlador.Detalhe_Produto.Valor_Salvar = Entidade_Selecionada.Linha_Banco_Dados.Ordem
        Tela_Pai.Controlador.Detalhe_Produto.Valor_Chave = Entidade_Selecionada.Linha_Banco_Dados.Codigo
        Tela_Pai.Controlador.Detalhe_Produto.Valor_Detalhe = Entidade_Selecionada.Linha_Banco_Dados.Nome
        Tela_Pai.Controlador.Detalhe_Produto.Desabilita_Buscas = False
    End Sub

    ''' <summary>
    ''' Holds the open supplier help popup between clicks.
    ''' </summary>
    Dim _supplierHelpPopup As Ajuda_Calculo_Fornecedor

    Private Sub B_Ajuda_Fornecedor_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Fornecedor.MouseUp

        ' A new popup is created only when none exists or the user closed the last one, so
        ' repeated clicks while it is open do not stack copies.
        If _supplierHelpPopup Is Nothing OrElse _supplierHelpPopup.Situacao = JaltaRioPopup_Situacao.Fechado_Usuario Then
            _supplierHelpPopup = New Ajuda_Calculo_Fornecedor
            _supplierHelpPopup.Mostrar(CType(Me, UserControl), B_Ajuda_Fornecedor, Nothing)
        End If


    End Sub
End Class
