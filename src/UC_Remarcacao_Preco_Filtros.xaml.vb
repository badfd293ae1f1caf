' Implements the filter panel that Tela_Remarcacao_Preco hosts through Tela_Pai: each lookup
' field's magnifier click opens a selection dialog, and the chosen record is written into a detail
' object that belongs to the parent's Controlador. Most lookups call a Detalhe_X.Selecionar method
' on that controller. Each passes the parent's Tela_Raiz and Tela_Em_Si, a title, the field's
' current text as the starting search and another field of the panel. The supplier and product
' searches are built here instead, held in WithEvents fields, and their Terminou_Pesquisa handlers
' copy Ordem, Codigo and Nome back into the controller. Tela_Pai must be assigned before any
' lookup is clicked, because every handler dereferences it.
Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Input
Imports S9_Selecao.Shell
Imports S9_Utilitarios
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

Partial Public Class UC_Remarcacao_Preco_Filtros

#Region " Enumeradores - Constantes "

#End Region

#Region "Classes"

#End Region

#Region " Variveis "

    ''' <summary>
    ''' Holds the supplier search dialog. A new instance is assigned on each supplier magnifier
    ''' click. Because the field is WithEvents, assigning it detaches the Handles clause from the
    ''' old instance and attaches it to the new one, so only the latest dialog's Terminou_Pesquisa
    ''' reaches this control.
    ''' </summary>
    Private WithEvents _Pesquisa_Fornecedor As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For, Classe_Cli_For, Tela_Cli_For)
    ''' <summary>
    ''' Holds the product search dialog, replaced on each click in the same way as the supplier
    ''' field, so its Terminou_Pesquisa handler follows the newest instance.
    ''' </summary>
    Private WithEvents _Pesquisa_Prod_Serv As Tela_Busca_ProdServ_Avancada
    'E aqui sao as variaveis locais do modulo:


    Public Property Tela_Pai As Tela_Remarcacao_Preco
    ''' <summary>
    ''' Keeps only the most recent help popup, so the Mostrando check in the click handler refers to
    ''' the last one created.
    ''' </summary>
    Private Popup_Ajuda_Filtros As Ajuda_Gravar_Filtros_Preco_Remarcacao
#End Region

#Region " Metodos "
    Private Sub B_Ajuda_Gravar_Filtros_Preco_Remarcacao_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Gravar_Filtros_Preco_Remarcacao.MouseUp
        ' The help popup is built anew when none exists or when its Situacao is no longer
        ' Mostrando. While it shows, the click does nothing.
        If Me.Popup_Ajuda_Filtros Is Nothing OrElse Me.Popup_Ajuda_Filtros.Situacao <> JaltaRioControls.JaltaRioPopup_Situacao.Mostrando Then
            Me.Popup_Ajuda_Filtros = New Ajuda_Gravar_Filtros_Preco_Remarcacao
            Popup_Ajuda_Filtros.Mostrar(Me, B_Ajuda_Gravar_Filtros_Preco_Remarcacao)
        End If
    End Sub


    ''' <summary>
    ''' Filters keystrokes in the invoice-number box. Only the first character of e.Text is checked.
    ''' When Verifica_Tecla_Integer returns an empty string, marking the event handled stops that
    ''' character from reaching the box.
    ''' </summary>
    Private Sub Nota_Fiscal_Entrada_PreviewTextInput(sender As Object, e As System.Windows.Input.TextCompositionEventArgs) Handles Nota_Fiscal_Entrada.PreviewTextInput
        If Funcoes.Verifica_Tecla_Integer(CChar(e.Text), False) = "" Then
            e.Handled = True
        End If

    End Sub


    ''' <summary>
    ''' WPF raises Loaded each time the control enters a loaded visual tree, so the visibility is
    ''' recomputed from Configuracao_Produto on every reload, not just once.
    ''' </summary>
    Private Sub UC_Remarcacao_Preco_Filtros_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' The block shows if any USAR_PESQUISA flag is on. A row whose flag is off stays hidden.
        Grid_Pesquisas.Visibility = If(Ambiente.Configuracao_Produto.USAR_PESQUISA1 Or Ambiente.Configuracao_Produto.USAR_PESQUISA2 Or Ambiente.Configuracao_Produto.USAR_PESQUISA3, Visibility.Visible, Visibility.Collapsed)

        ' Each row shows only when its USAR_PESQUISA flag is on.
        Stack_Pesquisa1.Visibility = If(Ambiente.Configuracao_Produto.USAR_PESQUISA1, Visibility.Visible, Visibility.Collapsed)
        Stack_Pesquisa2.Visibility = If(Ambiente.Configuracao_Produto.USAR_PESQUISA2, Visibility.Visible, Visibility.Collapsed)
        Stack_Pesquisa3.Visibility = If(Ambiente.Configuracao_Produto.USAR_PESQUISA3, Visibility.Visible, Visibility.Collapsed)

    End Sub

    ''' <summary>
    ''' Passes Busca_Classe as the second control, following the field order Moeda, Classe,
    ''' SubClasse, Grupo, Familia, Fornecedor. The same margin Thickness(200, 70, 200, 70) and the
    ''' same trailing flags are used by every Selecionar call here except the Filial one.
    ''' </summary>
    Private Sub Busca_Moeda_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Moeda.Clicou_Lupa


        Me.Tela_Pai.Controlador.Detalhe_Moeda.Selecionar(
            Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Moedas - Busca",
            Busca_Classe,
            Nothing,
            CType(Busca_Moeda, TextBox).Text,
            Nothing, Nothing, Nothing, "",
            Nothing, Nothing,
            New Windows.Thickness(200, 70, 200, 70),
            Busca_Moeda,
            False, False, Nothing, Nothing, 0, True, True, True, ""
           )

    End Sub

    ''' <summary>
    ''' Same pattern as the currency lookup, with Busca_SubClasse as the following field and the
    ''' text typed in Busca_Classe as the initial search.
    ''' </summary>
    Private Sub Busca_Classe_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Classe.Clicou_Lupa

        Me.Tela_Pai.Controlador.Detalhe_Classe.Selecionar(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si,
                                                                           "Classes - Busca",
                                                                 Busca_SubClasse, Nothing,
                                                                 CType(Busca_Classe, TextBox).Text,
                                                                 Nothing, Nothing, Nothing, "",
                                                                 Nothing, Nothing,
                                                                 New Windows.Thickness(200, 70, 200, 70),
                                                                 Busca_Classe,
                                                                 False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub

    ''' <summary>
    ''' Passes Busca_Grupo as the following field.
    ''' </summary>
    Private Sub Busca_SubClasse_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_SubClasse.Clicou_Lupa
        Me.Tela_Pai.Controlador.Detalhe_SubClasse.Selecionar(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si,
                                                                           "Subclasses - Busca",
                                                                 Busca_Grupo, Nothing,
                                                                 CType(Busca_SubClasse, TextBox).Text,
                                                                 Nothing, Nothing, Nothing, "",
                                                                 Nothing, Nothing,
                                                                 New Windows.Thickness(200, 70, 200, 70),
                                                                 Busca_SubClasse,
                                                                 False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub

    ''' <summary>
    ''' Passes Busca_Familia as the following field.
    ''' </summary>
    Private Sub Busca_Grupo_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Grupo.Clicou_Lupa
        Me.Tela_Pai.Controlador.Detalhe_Grupo.Selecionar(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si,
                                                                           "Grupos - Busca",
                                                                 Busca_Familia, Nothing,
                                                                  CType(Busca_Grupo, TextBox).Text,
                                                                 Nothing, Nothing, Nothing, "",
                                                                 Nothing, Nothing,
                                                                 New Windows.Thickness(200, 70, 200, 70),
                                                                 Busca_Grupo,
                                                                 False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub

    ''' <summary>
    ''' Passes Busca_Fornecedor as the following field, which leads into the supplier search built
    ''' locally below.
    ''' </summary>
    Private Sub Busca_Familia_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Familia.Clicou_Lupa
        Me.Tela_Pai.Controlador.Detalhe_Familia.Selecionar(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si,
                                                                           "Famílias - Busca",
                                                                 Busca_Fornecedor, Nothing,
                                                                 CType(Busca_Familia, TextBox).Text,
                                                                 Nothing, Nothing, Nothing, "",
                                                                 Nothing, Nothing,
                                                                 New Windows.Thickness(200, 70, 200, 70),
                                                                 Busca_Familia,
                                                                 False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub


    ''' <summary>
    ''' Builds a fresh three-layout supplier search on every click instead of reusing one. The
    ''' selection does not come back from this method; it arrives later in
    ''' _Pesquisa_Fornecedor_Terminou_Pesquisa.
    ''' </summary>
    Private Sub Busca_Fornecedor_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Fornecedor.Clicou_Lupa

        Me._Pesquisa_Fornecedor = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For, Classe_Cli_For, Tela_Cli_For)("Fornecedores - Busca",
                                                                {"Busca_Simples_CliFor",
                                                                "Busca_Media_CliFor",
                                                                "Busca_Completa_CliFor"}, "", "", "Nome")
        ' Photo searching is tied to the layout: switching to Busca_Completa_CliFor turns
        ' Pesquisar_Fotos on, and any other layout turns it off. The lambda reads the field at
        ' call time, so it acts on whatever dialog the field holds then.
        AddHandler Me._Pesquisa_Fornecedor.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                                 Me._Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")
                                                             End Sub
        ' Sets the initial photo flag from the starting layout, because Alterou_Template only
        ' fires on later changes.
        Me._Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = (Me._Pesquisa_Fornecedor.Layout_Inicial = "Busca_Completa_CliFor")


        ' The filter is cleared first so no state left in the controller carries into this search.
        ' Then only the supplier type is enabled, inactive records are excluded, and results are
        ' paged three at a time.
        Dim Controlador_Filtro As Classe_Configuracoes_Filtros_Cli_For = Me._Pesquisa_Fornecedor.Controlador.Controlador_Filtro
        With Controlador_Filtro
            .Limpar_Propriedades()
            .Tipo_Cliente = False
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = True
            .Tipo_Funcionario = False
            .Ativo = True
            .Todos_Ativo_Inativo = False
            .Registros_Pagina = 3
        End With

        ' Data_Compra is passed as the control after the supplier field. The omitted argument
        ' keeps that parameter's default.
        Me._Pesquisa_Fornecedor.Abrir_Selecao(
           Me.Tela_Pai.Tela_Raiz,
           Me.Tela_Pai.Tela_Em_Si,
           Data_Compra,
           CType(Busca_Fornecedor, TextBox).Text, , Busca_Fornecedor)

    End Sub

    ''' <summary>
    ''' The title comes from the configured field label; with Campo_Pesquisa1 = "Cor", the dialog is
    ''' titled "Cor - Busca". Busca_Pesquisa2 is passed as the following field.
    ''' </summary>
    Private Sub Busca_Pesquisa1_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Pesquisa1.Clicou_Lupa

        Me.Tela_Pai.Controlador.Detalhe_Pesquisa1.Selecionar(
           Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, Me.Tela_Pai.Controlador.Campo_Pesquisa1 & " - Busca",
           Busca_Pesquisa2,
           Nothing,
           CType(Busca_Pesquisa1, TextBox).Text,
           Nothing, Nothing, Nothing, "",
           Nothing, Nothing,
           New Windows.Thickness(200, 70, 200, 70),
           Busca_Pesquisa1,
           False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub
    ''' <summary>
    ''' Same as Pesquisa1, using Campo_Pesquisa2 for the title and Busca_Pesquisa3 as the following
    ''' field.
    ''' </summary>
    Private Sub Busca_Pesquisa2_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Pesquisa2.Clicou_Lupa
        Me.Tela_Pai.Controlador.Detalhe_Pesquisa2.Selecionar(
           Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, Me.Tela_Pai.Controlador.Campo_Pesquisa2 & " - Busca",
           Busca_Pesquisa3,
           Nothing,
           CType(Busca_Pesquisa2, TextBox).Text,
           Nothing, Nothing, Nothing, "",
           Nothing, Nothing,
           New Windows.Thickness(200, 70, 200, 70),
           Busca_Pesquisa2,
           False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub

    ''' <summary>
    ''' Uses Campo_Pesquisa3 for the title and passes Busca_Pesquisa3 itself in the following-field
    ''' position.
    ''' </summary>
    Private Sub Busca_Pesquisa3_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Pesquisa3.Clicou_Lupa
        Me.Tela_Pai.Controlador.Detalhe_Pesquisa3.Selecionar(
           Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, Me.Tela_Pai.Controlador.Campo_Pesquisa3 & " - Busca",
           Busca_Pesquisa3,
           Nothing,
           CType(Busca_Pesquisa3, TextBox).Text,
           Nothing, Nothing, Nothing, "",
           Nothing, Nothing,
           New Windows.Thickness(200, 70, 200, 70),
           Busca_Pesquisa3,
           False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub


    ''' <summary>
    ''' Passes Nota_Fiscal_Entrada as the following field.
    ''' </summary>
    Private Sub Busca_Fabricante_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Fabricante.Clicou_Lupa
        Me.Tela_Pai.Controlador.Detalhe_Fabricante.Selecionar(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si,
                                                              "Fabricantes - Busca",
                                                      Nota_Fiscal_Entrada, Nothing,
                                                     CType(Busca_Fabricante, TextBox).Text,
                                                      Nothing, Nothing, Nothing, "",
                                                      Nothing, Nothing,
                                                      New Windows.Thickness(200, 70, 200, 70),
                                                      Busca_Fabricante,
                                                      False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub

    ''' <summary>
    ''' Nothing is written when the search was cancelled or returned no entity. Otherwise the three
    ''' values are assigned in order Valor_Salvar, Valor_Chave, Valor_Detalhe, all while
    ''' Desabilita_Buscas is True.
    ''' </summary>
    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For) Handles _Pesquisa_Fornecedor.Terminou_Pesquisa
        If Cancelado Then
            Exit Sub
        End If

        If Entidade_Selecionada Is Nothing Then
            Exit Sub
        End If

        ' Desabilita_Buscas is raised before and lowered after the assignments, so the writes to
        ' the detail object happen with that flag on. Changing it back to False last matters for
        ' any later search on that detail.
        With Me.Tela_Pai.Controlador.Detalhe_Fornecedor
            .Desabilita_Buscas = True
            .Valor_Salvar = Entidade_Selecionada.Ordem
            .Valor_Chave = Entidade_Selecionada.Codigo
            .Valor_Detalhe = Entidade_Selecionada.Nome
            .Desabilita_Buscas = False
        End With
    End Sub

    ''' <summary>
    ''' Configures a product-only advanced search. The item-type filter is set to the Produto code
    ''' and the Tipo_Item selector is disabled, so the user cannot widen it. The CType requires
    ''' UserControl_Filtro to be a UC_ProdServ_Busca_Avancada_Filtro_Consulta_2.
    ''' </summary>
    Private Sub Produto_Clicou_Lupa() Handles Busca_Prod_Serv.Clicou_Lupa
        Me._Pesquisa_Prod_Serv = New Tela_Busca_ProdServ_Avancada(Tipo_Busca_Avancada_Prod_Serv.Prod_Serv_Livre, True,
                                                                       "Estilo_Borda_Externa_Cadastro",
                                                                       "Estilo_Expander_Busca_Cadastro")
        Me._Pesquisa_Prod_Serv.UC_Botoes_Adicionais.Visibility = Visibility.Collapsed
        ' The filter is cleared before Tipo_Prod_Serv and the Tipo_ flags are set. Reversing this
        ' order would wipe those settings.
        Me._Pesquisa_Prod_Serv.Controlador.Controlador_Filtro.Limpar_Propriedades()
        Me._Pesquisa_Prod_Serv.Controlador.Controlador_Filtro_Busca_Avancada.Tipo_Prod_Serv = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Classe_ProdServ_Filtros_Avancados.Tipo_Item.Produto)
        CType(Me._Pesquisa_Prod_Serv.UserControl_Filtro, UC_ProdServ_Busca_Avancada_Filtro_Consulta_2).Tipo_Item.IsEnabled = False
        Me._Pesquisa_Prod_Serv.MinHeight = 432
        Me._Pesquisa_Prod_Serv.MinWidth = 800
        ' Every product kind (edition, normal, lot, serial, service, grid) is enabled, all
        ' quantities are shown and the industry type is Mista, so only the Produto restriction
        ' narrows the results.
        With Me._Pesquisa_Prod_Serv.Controlador.Controlador_Filtro_Busca_Avancada
            .Tipo_Edicao = True
            .Tipo_Normal = True
            .Tipo_Lote = True
            .Tipo_Serie = True
            .Tipo_Servico = True
            .Tipo_Grade = True
            .Quantidade_Exibicao = Classe_ProdServ_Filtros_Avancados.Quantidades_Exibicao.Todos
            .Industria = Classe_ProdServ_Filtros_Avancados.Tipos_Industria.Mista
        End With

        Me._Pesquisa_Prod_Serv.Label_Titulo.Text = "Produtos - Consulta 2"


        ' Busca_Moeda is passed after the product field, and False is passed as the final
        ' argument.
        Me._Pesquisa_Prod_Serv.Abrir_Selecao(
             Me.Tela_Pai.Tela_Raiz,
             Me.Tela_Pai.Tela_Em_Si,
             Busca_Moeda,
             CType(Busca_Prod_Serv, TextBox).Text, , Busca_Prod_Serv, False)

    End Sub

    ''' <summary>
    ''' Reads Ordem, Codigo and Nome from Linha_Banco_Dados of the selected row. It skips cancelled
    ''' or empty results, and brackets the writes with Desabilita_Buscas like the supplier handler.
    ''' </summary>
    Private Sub _Pesquisa_Prod_Serv_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Linha_Pesquisa_Avancada_Prod_Serv) Handles _Pesquisa_Prod_Serv.Terminou_Pesquisa
        If Cancelado Then
            Exit Sub
        End If

        If Entidade_Selecionada Is Nothing Then
            Exit Sub
        End If

        Me.Tela_Pai.Controlador.Detalhe_Produto.Desabilita_Buscas = True

        With Me.Tela_Pai.Controlador.Detalhe_Produto
            .Valor_Salvar = Entidade_Selecionada.Linha_Banco_Dados.Ordem
            .Valor_Chave = Entidade_Selecionada.Linha_Banco_Dados.Codigo
            .Valor_Detalhe = Entidade_Selecionada.Linha_Banco_Dados.Nome
        End With

        Me.Tela_Pai.Controlador.Detalhe_Produto.Desabilita_Buscas = False

    End Sub

    ''' <summary>
    ''' Unlike the other Selecionar calls, this one passes Nothing instead of a margin and gives
    ''' Busca_Filial in both control positions. It is also the only lookup handler that takes
    ''' Clicou_LupaEventArgs.
    ''' </summary>
    Private Sub Busca_Filial_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Busca_Filial.Clicou_Lupa

        Me.Tela_Pai.Controlador.Detalhe_Filial_Classificacao.Selecionar(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si,
                                                             "Filiais - Busca",
                                                             Busca_Filial, Nothing,
                                                             CType(Busca_Filial, TextBox).Text, Nothing, Nothing, Nothing, "", Nothing, Nothing,
                                                             Nothing, Busca_Filial, False, False, Nothing, Nothing, 0, True, True, True, "")

    End Sub

#End Region
End Class
