' Hosts the filter inputs for a markup report and sends each magnifier click to a lookup owned by
' the parent screen's filter controller. The parent screen is found by walking up the visual tree
' on first use, then cached. On the first Loaded event, the control shows or hides three optional
' search rows according to the product configuration, then focuses the first table combo. The
' supplier lookup is built here and fixed to active suppliers, and the supplier it returns is
' written into the controller's supplier detail. The date pickers clear stale validation messages
' when a date is picked.
Imports System.Windows
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes

Public Class UC_Rel_Markup_Geral
    ''' <summary>
    ''' Declared WithEvents so the Terminou_Pesquisa handler below is attached; each supplier
    ''' magnifier click assigns a new instance, and the handler then follows that newest one.
    ''' </summary>
    Dim WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

    Dim _Tela_Pai As Tela_Rel_Markup
    ''' <summary>
    ''' The getter searches the visual tree only while the cache is Nothing, so a lookup that finds
    ''' no Tela_Rel_Markup is retried on the next read. Every handler below dereferences this
    ''' without a check, so the control must sit inside that screen before any lookup is clicked.
    ''' </summary>
    Public Property Tela_Pai As Tela_Rel_Markup
        Get
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Rel_Markup)(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get
        Set(ByVal value As Tela_Rel_Markup)
            _Tela_Pai = value
        End Set
    End Property

    ''' <summary>
    ''' Each of the four catalogue lookups passes the box's current text as the starting search and
    ''' a predicate that keeps only records whose Inativo is False.
    ''' </summary>
    Private Sub Text_Classe_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Classe.Clicou_Lupa
        Tela_Pai.Controlador.Controlador_Classe_Markup_Relatorio_Filtros.Detalhe_Classe.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Classes - Busca", Text_Classe, Nothing, Text_Classe.Text, Function(A) A.Inativo = False)
    End Sub

    Private Sub Text_SubClasse_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_SubClasse.Clicou_Lupa
        Tela_Pai.Controlador.Controlador_Classe_Markup_Relatorio_Filtros.Detalhe_SubClasse.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Subclasses - Busca", Text_SubClasse, Nothing, Text_SubClasse.Text, Function(A) A.Inativo = False)
    End Sub

    Private Sub Text_Grupo_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Grupo.Clicou_Lupa
        Tela_Pai.Controlador.Controlador_Classe_Markup_Relatorio_Filtros.Detalhe_Grupos.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Grupos - Busca", Text_Grupo, Nothing, Text_Grupo.Text, Function(A) A.Inativo = False)
    End Sub

    Private Sub Text_Familia_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Familia.Clicou_Lupa
        Tela_Pai.Controlador.Controlador_Classe_Markup_Relatorio_Filtros.Detalhe_Familia.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Famílias - Busca", Text_Familia, Nothing, Text_Familia.Text, Function(A) A.Inativo = False)
    End Sub

    ''' <summary>
    ''' The three configurable searches take their window caption from the controller's Pesquisa1..3
    ''' plus " - Busca". They chain the next control as the fifth argument (Pesq_2_Busca, then
    ''' Pesq_3_Busca, then Prod_Serv_Dtp_Inicial) and pass the clicked box itself last.
    ''' </summary>
    Private Sub Pesq_1_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Pesq_1_Busca.Clicou_Lupa
        Tela_Pai.Controlador.Controlador_Classe_Markup_Relatorio_Filtros.Detalhe_Pesquisa_1.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Tela_Pai.Controlador.Controlador_Classe_Markup_Relatorio_Filtros.Pesquisa1 & " - Busca",
                                                                                                       Pesq_2_Busca, Nothing, Pesq_1_Busca.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Pesq_1_Busca)
    End Sub

    Private Sub Pesq_2_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Pesq_2_Busca.Clicou_Lupa
        Tela_Pai.Controlador.Controlador_Classe_Markup_Relatorio_Filtros.Detalhe_Pesquisa_2.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Tela_Pai.Controlador.Controlador_Classe_Markup_Relatorio_Filtros.Pesquisa2 & " - Busca",
                                                                                                       Pesq_3_Busca, Nothing, Pesq_2_Busca.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Pesq_2_Busca)
    End Sub

    Private Sub Pesq_3_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Pesq_3_Busca.Clicou_Lupa
        Tela_Pai.Controlador.Controlador_Classe_Markup_Relatorio_Filtros.Detalhe_Pesquisa_3.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Tela_Pai.Controlador.Controlador_Classe_Markup_Relatorio_Filtros.Pesquisa3 & " - Busca",
                                                                                                       Prod_Serv_Dtp_Inicial, Nothing, Pesq_3_Busca.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Pesq_3_Busca)
    End Sub

    ''' <summary>
    ''' Loaded can fire again when the control re-enters the visual tree, so this flag limits the
    ''' setup to the first load.
    ''' </summary>
    Dim Carregou_Inicialmente As Boolean
    Private Sub UC_Rel_Markup_Selecoes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        If Carregou_Inicialmente Then Exit Sub
        Carregou_Inicialmente = True
        ' Each optional row has a label, a search box and a text field that switch together. For
        ' example, USAR_PESQUISA2 False collapses Pesq2, Pesq_2_Busca and Pesq_2_Text, and
        ' Collapsed also frees their layout space.
        If Not Ambiente.Configuracao_Produto.USAR_PESQUISA1 Then
            Pesq1.Visibility = Visibility.Collapsed
            Pesq_1_Busca.Visibility = Visibility.Collapsed
            Pesq_1_Text.Visibility = Visibility.Collapsed
        Else
            Pesq1.Visibility = Visibility.Visible
            Pesq_1_Busca.Visibility = Visibility.Visible
            Pesq_1_Text.Visibility = Visibility.Visible
        End If

        If Not Ambiente.Configuracao_Produto.USAR_PESQUISA2 Then
            Pesq2.Visibility = Visibility.Collapsed
            Pesq_2_Busca.Visibility = Visibility.Collapsed
            Pesq_2_Text.Visibility = Visibility.Collapsed
        Else
            Pesq2.Visibility = Visibility.Visible
            Pesq_2_Busca.Visibility = Visibility.Visible
            Pesq_2_Text.Visibility = Visibility.Visible
        End If

        If Not Ambiente.Configuracao_Produto.USAR_PESQUISA3 Then
            Pesq3.Visibility = Visibility.Collapsed
            Pesq_3_Busca.Visibility = Visibility.Collapsed
            Pesq_3_Text.Visibility = Visibility.Collapsed
        Else
            Pesq3.Visibility = Visibility.Visible
            Pesq_3_Busca.Visibility = Visibility.Visible
            Pesq_3_Text.Visibility = Visibility.Visible
        End If

        Cbo_Tabela1.Focus()
    End Sub

    ''' <summary>
    ''' Picking the final change date clears the error and warning shown on the initial change date
    ''' picker. Both are cleared only when an error is present; a warning with no error stays.
    ''' </summary>
    Private Sub Dt_Alteracao_Final_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Dt_Alteracao_Final.Data_Selecionada_Changed
        If Not String.IsNullOrEmpty(Dt_Alteracao_Inicial.Mensagem_Erro) Then
            Dt_Alteracao_Inicial.Mensagem_Erro = ""
            Dt_Alteracao_Inicial.Mensagem_Atencao = ""
        End If
    End Sub

    ''' <summary>
    ''' Unlike the handler above, this one clears the messages on the same picker whose date
    ''' changed.
    ''' </summary>
    Private Sub Prod_Serv_Dtp_Inicial_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Prod_Serv_Dtp_Inicial.Data_Selecionada_Changed
        If Not String.IsNullOrEmpty(Prod_Serv_Dtp_Inicial.Mensagem_Erro) Then
            Prod_Serv_Dtp_Inicial.Mensagem_Erro = ""
            Prod_Serv_Dtp_Inicial.Mensagem_Atencao = ""
        End If
    End Sub

    Private Sub Text_Fornecedor_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Fornecedor.Clicou_Lupa
        ' The picker view is used only for searching here, so its save and clear buttons are
        ' hidden; Hidden keeps their layout space.
        Dim TT As New CustomerSupplierSearchFilterView
        TT.B_Gravar.Visibility = Visibility.Hidden
        TT.B_Limpar.Visibility = Visibility.Hidden

        ' Three result templates are offered. The title, margins and filter values below are the
        ' only things set up specifically for suppliers.
        _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Fornecedores - Busca",
                                                                                                                                               {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                                                                                                                                               "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", TT, , , , , , "", "Últimos Acessados", , True, , , Ambiente.Versao_Shop.ShopW_Pago, New Classe_Cli_For(False, False))
        ' Photo search is switched on only while the full template is active, and the template can
        ' change after the window opens. The handler is attached to the new instance on every
        ' click.
        AddHandler _Pesquisa_Cliente.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                           _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"
                                                       End Sub
        ' Sets the same flag for whichever template the window opens with, since Alterou_Template
        ' covers only later changes.
        _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = _Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor"

        ' Limpar_Propriedades runs first so no filter values from the picker's defaults remain;
        ' then only the supplier type is selected, inactive records are excluded, and results are
        ' paged three at a time.
        With _Pesquisa_Cliente.Controlador.Controlador_Filtro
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
        _Pesquisa_Cliente.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Text_Classe, Text_Fornecedor.Text, New Thickness(30, 40, 30, 40), Text_Fornecedor)
    End Sub

    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Cliente.Terminou_Pesquisa
        ' A cancelled search or an empty selection leaves the current supplier filter unchanged.
        If Cancelado Or Entidade_Selecionada Is Nothing Then Exit Sub
        ' The three values are written between setting Desabilita_Buscas to True and back to
        ' False; any new assignment to this detail belongs between those two lines. The movement
        ' entity is cast to Cli_For, and its Ordem becomes the saved value, Codigo the key and
        ' Nome the displayed detail.
        Tela_Pai.Controlador.Controlador_Classe_Markup_Relatorio_Filtros.Detalhe_Fornecedor.Desabilita_Buscas = True
        Tela_Pai.Controlador.Controlador_Classe_Markup_Relatorio_Filtros.Detalhe_Fornecedor.Valor_Salvar = CType(Entidade_Selecionada, Cli_For).Ordem
        Tela_Pai.Controlador.Controlador_Classe_Markup_Relatorio_Filtros.Detalhe_Fornecedor.Valor_Chave = CType(Entidade_Selecionada, Cli_For).Codigo
        Tela_Pai.Controlador.Controlador_Classe_Markup_Relatorio_Filtros.Detalhe_Fornecedor.Valor_Detalhe = CType(Entidade_Selecionada, Cli_For).Nome
        Tela_Pai.Controlador.Controlador_Classe_Markup_Relatorio_Filtros.Detalhe_Fornecedor.Desabilita_Buscas = False
    End Sub

End Class
