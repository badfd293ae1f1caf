' Provides the filter panel of the price-change screen, where the user narrows which products a
' new price applies to by classe, subclasse, grupo, família, fornecedor, three configurable
' pesquisa fields, fabricante, product and Nota_Fiscal_Entrada. Most lookups go through a Detalhe_
' object held by Tela_Pai.Controlador, passing the field's current text and the following field in
' a fixed chain. The supplier and product lookups instead build their own search screens and write
' the chosen row back into the matching Detalhe_ object when Terminou_Pesquisa fires. On load, the
' pesquisa rows are shown or hidden from product configuration flags.
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Ambiente

''' <summary>
''' Depois de clicar no botão de filtros, vai ensira essa tela para filtrar quais produtos receberão a nova alteração de preço
''' </summary>
Partial Public Class UC_Alteracao_Preco_Filtros
    Inherits UserControl

    ''' <summary>
    ''' Owner screen that supplies Controlador, Tela_Raiz and Tela_Em_Si to every handler below, so
    ''' it must be assigned before the user can click any lookup or a NullReferenceException
    ''' follows.
    ''' </summary>
    Public Property Tela_Pai As Tela_Alteracao_Preco
    ''' <summary>
    ''' Declared WithEvents so Terminou_Pesquisa is handled below; because each supplier click
    ''' assigns a new instance, Visual Basic moves the Handles wiring to that new instance and the
    ''' previous one no longer raises into this control.
    ''' </summary>
    Private WithEvents _Pesquisa_Fornecedor As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Cli_For, S9_Classe_Dados.Cli_For, S9_Classes.Classe_Cli_For, Tela_Cli_For)
    ''' <summary>
    ''' Also WithEvents and replaced on every product click, with the same rewiring of its
    ''' Terminou_Pesquisa handler.
    ''' </summary>
    Private WithEvents _Pesquisa_Prod_Serv As Tela_Busca_ProdServ_Avancada

    ''' <summary>
    ''' Opens the class lookup through Detalhe_Classe, passing Busca_SubClasse as the following
    ''' field, the text already typed, a 200/70 margin and Busca_Classe itself. Every other Detalhe_
    ''' lookup here uses this same argument list and differs only in detail object, title and
    ''' following field. Those following fields form one chain: Produto, Classe, SubClasse, Grupo,
    ''' Familia, Fornecedor, Pesquisa1, Pesquisa2, Pesquisa3, Fabricante, Nota_Fiscal_Entrada.
    ''' </summary>
    Private Sub Busca_Classe_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Classe.Clicou_Lupa
        Dim Detalhe_Classe = Tela_Pai.Controlador.Detalhe_Classe
        Detalhe_Classe.Selecionar(Tela_Pai.Tela_Raiz,
                                     Tela_Pai.Tela_Em_Si,
                                     "Classes - Busca",
                                     Busca_SubClasse,
                                     Nothing,
                                     Busca_Classe.Text,
                                     Nothing,
                                     Nothing,
                                     Nothing,
                                     "",
                                     Nothing,
                                     Nothing,
                                     New Thickness(200, 70, 200, 70),
                                     Busca_Classe,
                                     False,
                                     False,
                                     Nothing,
                                     Nothing,
                                     0,
                                     True,
                                     True,
                                     True,
                                     "")
    End Sub

    ''' <summary>
    ''' Fabricante is the last lookup of the chain, so the control passed after the title is the
    ''' Nota_Fiscal_Entrada box rather than another lookup.
    ''' </summary>
    Private Sub Busca_Fabricante_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Fabricante.Clicou_Lupa
        Dim Detalhe_Fabricante = Tela_Pai.Controlador.Detalhe_Fabricante
        Detalhe_Fabricante.Selecionar(Tela_Pai.Tela_Raiz,
                                     Tela_Pai.Tela_Em_Si,
                                     "Fabricantes - Busca",
                                     Nota_Fiscal_Entrada,
                                     Nothing,
                                     Busca_Fabricante.Text,
                                     Nothing,
                                     Nothing,
                                     Nothing,
                                     "",
                                     Nothing,
                                     Nothing,
                                     New Thickness(200, 70, 200, 70),
                                     Busca_Fabricante,
                                     False,
                                     False,
                                     Nothing,
                                     Nothing,
                                     0,
                                     True,
                                     True,
                                     True,
                                     "")
    End Sub

    ''' <summary>
    ''' Família hands on to Busca_Fornecedor, whose lookup is built inside this control instead of
    ''' through a Detalhe_ object.
    ''' </summary>
    Private Sub Busca_Familia_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Familia.Clicou_Lupa
        Dim Detalhe_Familia = Tela_Pai.Controlador.Detalhe_Familia
        Detalhe_Familia.Selecionar(Tela_Pai.Tela_Raiz,
                                     Tela_Pai.Tela_Em_Si,
                                     "Famílias - Busca",
                                     Busca_Fornecedor,
                                     Nothing,
                                     Busca_Familia.Text,
                                     Nothing,
                                     Nothing,
                                     Nothing,
                                     "",
                                     Nothing,
                                     Nothing,
                                     New Thickness(200, 70, 200, 70),
                                     Busca_Familia,
                                     False,
                                     False,
                                     Nothing,
                                     Nothing,
                                     0,
                                     True,
                                     True,
                                     True,
                                     "")
    End Sub

    ''' <summary>
    ''' Grupo sits between SubClasse and Família in the chain.
    ''' </summary>
    Private Sub Busca_Grupo_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Grupo.Clicou_Lupa
        Dim Detalhe_Grupo = Tela_Pai.Controlador.Detalhe_Grupo
        Detalhe_Grupo.Selecionar(Tela_Pai.Tela_Raiz,
                                     Tela_Pai.Tela_Em_Si,
                                     "Grupos - Busca",
                                     Busca_Familia,
                                     Nothing,
                                     Busca_Grupo.Text,
                                     Nothing,
                                     Nothing,
                                     Nothing,
                                     "",
                                     Nothing,
                                     Nothing,
                                     New Thickness(200, 70, 200, 70),
                                     Busca_Grupo,
                                     False,
                                     False,
                                     Nothing,
                                     Nothing,
                                     0,
                                     True,
                                     True,
                                     True,
                                     "")
    End Sub

    ''' <summary>
    ''' The title is taken from Campo_Pesquisa1 on the controller, so with Campo_Pesquisa1 = "Cor"
    ''' the window reads "Cor - Busca".
    ''' </summary>
    Private Sub Busca_Pesquisa1_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Pesquisa1.Clicou_Lupa
        Dim Detalhe_Pesquisa1 = Tela_Pai.Controlador.Detalhe_Pesquisa1
        Detalhe_Pesquisa1.Selecionar(Tela_Pai.Tela_Raiz,
                             Tela_Pai.Tela_Em_Si,
                             Tela_Pai.Controlador.Campo_Pesquisa1 + " - Busca",
                             Busca_Pesquisa2,
                             Nothing,
                             Busca_Pesquisa1.Text,
                             Nothing,
                             Nothing,
                             Nothing,
                             "",
                             Nothing,
                             Nothing,
                             New Thickness(200, 70, 200, 70),
                             Busca_Pesquisa1,
                             False,
                             False,
                             Nothing,
                             Nothing,
                             0,
                             True,
                             True,
                             True,
                             "")
    End Sub

    ''' <summary>
    ''' Same configurable title rule as Pesquisa1, using Campo_Pesquisa2, and hands on to Pesquisa3.
    ''' </summary>
    Private Sub Busca_Pesquisa2_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Pesquisa2.Clicou_Lupa
        Dim Detalhe_Pesquisa2 = Tela_Pai.Controlador.Detalhe_Pesquisa2
        Detalhe_Pesquisa2.Selecionar(Tela_Pai.Tela_Raiz,
                             Tela_Pai.Tela_Em_Si,
                             Tela_Pai.Controlador.Campo_Pesquisa2 + " - Busca",
                             Busca_Pesquisa3,
                             Nothing,
                             Busca_Pesquisa2.Text,
                             Nothing,
                             Nothing,
                             Nothing,
                             "",
                             Nothing,
                             Nothing,
                             New Thickness(200, 70, 200, 70),
                             Busca_Pesquisa2,
                             False,
                             False,
                             Nothing,
                             Nothing,
                             0,
                             True,
                             True,
                             True,
                             "")
    End Sub

    ''' <summary>
    ''' Pesquisa3 closes the three configurable fields and hands on to Busca_Fabricante.
    ''' </summary>
    Private Sub Busca_Pesquisa3_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Pesquisa3.Clicou_Lupa
        Dim Detalhe_Pesquisa3 = Tela_Pai.Controlador.Detalhe_Pesquisa3
        Detalhe_Pesquisa3.Selecionar(Tela_Pai.Tela_Raiz,
                             Tela_Pai.Tela_Em_Si,
                             Tela_Pai.Controlador.Campo_Pesquisa3 + " - Busca",
                             Busca_Fabricante,
                             Nothing,
                             Busca_Pesquisa3.Text,
                             Nothing,
                             Nothing,
                             Nothing,
                             "",
                             Nothing,
                             Nothing,
                             New Thickness(200, 70, 200, 70),
                             Busca_Pesquisa3,
                             False,
                             False,
                             Nothing,
                             Nothing,
                             0,
                             True,
                             True,
                             True,
                             "")
    End Sub

    ''' <summary>
    ''' SubClasse follows Classe and hands on to Busca_Grupo.
    ''' </summary>
    Private Sub Busca_SubClasse_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_SubClasse.Clicou_Lupa
        Dim Detalhe_SubClasse = Tela_Pai.Controlador.Detalhe_SubClasse
        Detalhe_SubClasse.Selecionar(Tela_Pai.Tela_Raiz,
                                     Tela_Pai.Tela_Em_Si,
                                     "Subclasses - Busca",
                                     Busca_Grupo,
                                     Nothing,
                                     Busca_SubClasse.Text,
                                     Nothing,
                                     Nothing,
                                     Nothing,
                                     "",
                                     Nothing,
                                     Nothing,
                                     New Thickness(200, 70, 200, 70),
                                     Busca_SubClasse,
                                     False,
                                     False,
                                     Nothing,
                                     Nothing,
                                     0,
                                     True,
                                     True,
                                     True,
                                     "")
    End Sub

    ''' <summary>
    ''' Builds a fresh supplier search on every click, offering three layouts and the
    ''' customer/supplier filter view; the chosen row comes back through
    ''' _Pesquisa_Fornecedor_Terminou_Pesquisa.
    ''' </summary>
    Private Sub Busca_Fornecedor_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Fornecedor.Clicou_Lupa
        _Pesquisa_Fornecedor = New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Cli_For, S9_Classe_Dados.Cli_For, S9_Classes.Classe_Cli_For, Tela_Cli_For)(
                                     "Fornecedores - Busca",
                                     {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                                     "",
                                     "",
                                     "Nome",
                                     New CustomerSupplierSearchFilterView(),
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
                                     New S9_Classes.Classe_Cli_For(False, False),
                                     Nothing,
                                     Nothing,
                                     "",
                                     Nothing)

        ' Photos are searched only in the full layout: switching to Busca_Simples_CliFor or
        ' Busca_Media_CliFor turns Pesquisar_Fotos off, and switching to Busca_Completa_CliFor
        ' turns it on.
        AddHandler _Pesquisa_Fornecedor.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                              _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")
                                                          End Sub

        ' Applies the same rule to the layout the screen starts with, so Pesquisar_Fotos matches
        ' the opening layout before any template change.
        _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = (_Pesquisa_Fornecedor.Layout_Inicial = "Busca_Completa_CliFor")

        ' Limpar_Propriedades must run first or it would wipe the settings below; together they
        ' limit the list to active suppliers only, with every other party type off and three
        ' records per page.
        With _Pesquisa_Fornecedor.Controlador.Controlador_Filtro
            .Limpar_Propriedades()
            .Tipo_Cliente = False
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = True
            .Tipo_Funcionario = False
            .Ativo = True
            .Todos_Ativo_Inativo = False
            .Inativo = False
            .Registros_Pagina = 3
        End With

        ' Busca_Pesquisa1 follows Busca_Fornecedor in the chain; this margin of 30/25 is smaller
        ' than the 200/70 used by the Detalhe_ lookups.
        _Pesquisa_Fornecedor.Abrir_Selecao(Tela_Pai.Tela_Raiz,
                                      Tela_Pai.Tela_Em_Si,
                                       Busca_Pesquisa1,
                                       Busca_Fornecedor.Text,
                                       New Thickness(30, 25, 30, 25),
                                         Busca_Fornecedor)

    End Sub

    ''' <summary>
    ''' The whole search block depends on the USAR_PESQUISA flags alone, and each row below on its
    ''' own flag.
    ''' </summary>
    Private Sub UC_Alteracao_Preco_Filtros_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' The flags are combined with Or, so with only USAR_PESQUISA2 True the grid shows and only
        ' Stack_Pesquisa2 is visible inside it; with all three False the whole grid collapses
        ' whatever the rows are set to.
        Grid_Pesquisas.Visibility = If(Ambiente.Configuracao_Produto.USAR_PESQUISA1 Or
                                     Ambiente.Configuracao_Produto.USAR_PESQUISA2 Or
                                     Ambiente.Configuracao_Produto.USAR_PESQUISA3,
                                     Visibility.Visible,
                                     Visibility.Collapsed)

        Stack_Pesquisa1.Visibility = If(Ambiente.Configuracao_Produto.USAR_PESQUISA1, Visibility.Visible, Visibility.Collapsed)
        Stack_Pesquisa2.Visibility = If(Ambiente.Configuracao_Produto.USAR_PESQUISA2, Visibility.Visible, Visibility.Collapsed)
        Stack_Pesquisa3.Visibility = If(Ambiente.Configuracao_Produto.USAR_PESQUISA3, Visibility.Visible, Visibility.Collapsed)
    End Sub

    ''' <summary>
    ''' Cancelling or returning no row leaves Detalhe_Fornecedor as it was. Otherwise Ordem becomes
    ''' the saved value, Codigo the key and Nome the displayed detail, with Desabilita_Buscas raised
    ''' only for the span of these three writes.
    ''' </summary>
    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As S9_Classe_Dados.Cli_For) Handles _Pesquisa_Fornecedor.Terminou_Pesquisa
        If Cancelado Then Exit Sub
        If Entidade_Selecionada Is Nothing Then Exit Sub
        With Tela_Pai.Controlador.Detalhe_Fornecedor
            .Desabilita_Buscas = True
            .Valor_Salvar = Entidade_Selecionada.Ordem
            .Valor_Chave = Entidade_Selecionada.Codigo
            .Valor_Detalhe = Entidade_Selecionada.Nome
            .Desabilita_Buscas = False
        End With
    End Sub

    ''' <summary>
    ''' When Verifica_Tecla_Integer returns an empty string for the typed character, marking the
    ''' event handled keeps that character out of the box. CChar keeps only the first character of
    ''' e.Text, so a longer composition is judged by its first character.
    ''' </summary>
    Private Sub Nota_Fiscal_Entrada_PreviewTextInput(sender As Object, e As Input.TextCompositionEventArgs) Handles Nota_Fiscal_Entrada.PreviewTextInput
        If S9_Funcoes.Funcoes.Verifica_Tecla_Integer(CChar(e.Text), False) = "" Then e.Handled = True
    End Sub

    ''' <summary>
    ''' Builds a new advanced product search on every click, with option filters off and a simple
    ''' text filter control.
    ''' </summary>
    Private Sub Produto_Clicou_Lupa() Handles Busca_Produto.Clicou_Lupa
        _Pesquisa_Prod_Serv = New Tela_Busca_ProdServ_Avancada(Tipo:=S9_Classes.Tipo_Busca_Avancada_Prod_Serv.Produto_Avancada,
                                                               Habilitar_Selecao:=True,
                                                               Nome_Estilo_Borda_Externa:="Estilo_Borda_Externa_Cadastro",
                                                               Nome_Estilo_Expander_Busca:="Estilo_Expander_Busca_Cadastro",
                                                               Tela:="",
                                                               Habilita_Opcoes_Filtros:=False,
                                                               UC_Filtro_Simples:=New UC_Texto_Adicional_Busca_Avancada_2,
                                                               Desconsiderar_Filtros_Gravados:=False)

        ' The extra buttons of the search screen are hidden, and the base filter is cleared so the
        ' search starts from empty properties before the advanced filter is set.
        _Pesquisa_Prod_Serv.UC_Botoes_Adicionais.Visibility = Visibility.Collapsed
        _Pesquisa_Prod_Serv.Controlador.Controlador_Filtro.Limpar_Propriedades()

        With _Pesquisa_Prod_Serv.Controlador.Controlador_Filtro_Busca_Avancada
            ' The item type is fixed to the code read for Tipo_Item.Produto. Its selector is disabled
            ' so the user cannot change it from the filter panel.
            .Tipo_Prod_Serv = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Classes.Classe_ProdServ_Filtros_Avancados.Tipo_Item.Produto)
            ' CType throws InvalidCastException if UserControl_Filtro is not a
            ' UC_ProdServ_Busca_Avancada_Filtro_Consulta_2.
            CType(_Pesquisa_Prod_Serv.UserControl_Filtro, UC_ProdServ_Busca_Avancada_Filtro_Consulta_2).Tipo_Item.IsEnabled = False

            ' These size limits apply to the search screen itself, not to the With object.
            _Pesquisa_Prod_Serv.MinHeight = 432
            _Pesquisa_Prod_Serv.MinWidth = 800

            ' All six item kinds are switched on, so only Tipo_Prod_Serv above narrows the item
            ' type.
            .Tipo_Edicao = True
            .Tipo_Normal = True
            .Tipo_Lote = True
            .Tipo_Serie = True
            .Tipo_Servico = True
            .Tipo_Grade = True
            .Quantidade_Exibicao = S9_Classes.Classe_ProdServ_Filtros_Avancados.Quantidades_Exibicao.Com_Codigo_De_Barras_E_Valor_Custo
            .Industria = S9_Classes.Classe_ProdServ_Filtros_Avancados.Tipos_Industria.Todos
        End With

        ' Busca_Classe follows Busca_Produto, which starts the chain.
        _Pesquisa_Prod_Serv.Label_Titulo.Text = "Produtos - Consulta 2"
        _Pesquisa_Prod_Serv.Abrir_Selecao(Tela_Pai.Tela_Raiz,
                                      Tela_Pai.Tela_Em_Si,
                                       Busca_Classe,
                                       Busca_Produto.Text,
                                       New Thickness(60, 60, 60, 60),
                                         Busca_Produto)
    End Sub

    ''' <summary>
    ''' Same write-back as the supplier result, but the values are read from the row's
    ''' Linha_Banco_Dados; Cancelado or Nothing leaves Detalhe_Prod_Serv unchanged.
    ''' </summary>
    Private Sub _Pesquisa_Prod_Serv_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As S9_Classes.Linha_Pesquisa_Avancada_Prod_Serv) Handles _Pesquisa_Prod_Serv.Terminou_Pesquisa
        If Cancelado Or Entidade_Selecionada Is Nothing Then Exit Sub
        With Tela_Pai.Controlador.Detalhe_Prod_Serv
            .Desabilita_Buscas = True
            .Valor_Salvar = Entidade_Selecionada.Linha_Banco_Dados.Ordem
            .Valor_Chave = Entidade_Selecionada.Linha_Banco_Dados.Codigo
            .Valor_Detalhe = Entidade_Selecionada.Linha_Banco_Dados.Nome
            .Desabilita_Buscas = False
        End With
    End Sub

    ''' <summary>
    ''' Holds the last help popup so a click while it is open creates nothing new. Before the first
    ''' click, or once its Situacao is Fechada, a new popup is created and shown next to
    ''' B_Ajuda_Fornecedor.
    ''' </summary>
    Private Ajuda_Fornecedor As Ajuda_Calculo_Fornecedor
    Private Sub B_Ajuda_Fornecedor_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Fornecedor.MouseUp
        If (Ajuda_Fornecedor Is Nothing) OrElse (Ajuda_Fornecedor.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechada) Then
            Ajuda_Fornecedor = New Ajuda_Calculo_Fornecedor
            Ajuda_Fornecedor.Mostrar(Me, B_Ajuda_Fornecedor, Nothing)
        End If
    End Sub
End Class
