' A WPF user control holding the filters of a stock report: branch and supplier pickers, several
' print checkboxes and a situation combo. Every handler works through the parent Tela_Rel_Estoque,
' found lazily in the visual tree, using its controller, root screen and own screen. The branch
' lookup delegates to the controller's branch detail. The supplier lookup builds a new search
' screen per click, preset to active suppliers, and writes the chosen code into the controller's
' supplier detail. Checkbox and combo changes ask the controller to refresh its properties.
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports JaltaRioControls
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls
Imports S9_Classes
Imports S9_Recursos

Public Class Uc_Rel_Estoque_Geral

#Region "Atributos"

    ''' <summary>
    ''' Replaced by a new search screen on each supplier lupa click, so handlers attached there
    ''' belong to that one instance only.
    ''' </summary>
    Dim WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

    Private Foco_Setado As Boolean

#End Region

#Region "Propriedades"

    Dim _Tela_Pai As Tela_Rel_Estoque

    Public Property Tela_Pai As Tela_Rel_Estoque

        Get
            ' The tree walk runs only while the cache is Nothing, so a failed lookup is retried on
            ' the next read and a found parent is reused.
            If _Tela_Pai Is Nothing Then _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Rel_Estoque)(Me, Nothing)

            Return _Tela_Pai
        End Get

        Set(value As Tela_Rel_Estoque)
            _Tela_Pai = value
        End Set

    End Property

#End Region

#Region "Eventos"

#Region "Filial"

    Private Sub Text_Filial_Clicou_Lupa(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Text_Filial.Clicou_Lupa

        ' The controller's branch detail runs the search, with Text_Filial as target and its
        ' current text as the starting search value.
        Dim det As Detalhes_Sub_Tabela(Of Filiais) = Tela_Pai.Controlador.Detalhe_Filial

        det.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Filiais - Busca", Text_Filial, Nothing, Text_Filial.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70),
                       Nothing, False, False, CType(1, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos), Nothing, 0, True, True, True, "")

    End Sub

#End Region

#Region "Fornecedor"

    Private Sub Text_Fornecedor_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Fornecedor.Clicou_Lupa

        Dim usr_selecao As New CustomerSupplierSearchFilterView()

        ' Hiding these leaves the filter view usable only for searching, not for saving or
        ' clearing filters.
        usr_selecao.B_Gravar.Visibility = Visibility.Collapsed
        usr_selecao.B_Limpar.Visibility = Visibility.Collapsed

        _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Fornecedores - Busca", New String() {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                                                                                                                 "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", usr_selecao,
                                                                                                                 Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False,
                                                                                                                 CType(1, S9_Ambiente.Ambiente.Versao_Shop), New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)

        ' Photos are searched only under the complete template; this keeps the flag in step when
        ' the user switches templates, and the assignment after it covers the layout shown first.
        AddHandler _Pesquisa_Cliente.Alterou_Template, Sub(send As Object, Nome_Template As String)

                                                           _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")

                                                       End Sub

        _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (_Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor")

        ' Filter is reset, then narrowed to active suppliers only, with three records per page.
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

        ' The search screen cannot shrink below this control's current rendered size.
        _Pesquisa_Cliente.MinHeight = Me.ActualHeight
        _Pesquisa_Cliente.MinWidth = Me.ActualWidth

        ' Only a non-cancelled choice sets the supplier key to the chosen Codigo; cancelling
        ' leaves the previous key untouched.
        AddHandler _Pesquisa_Cliente.Terminou_Pesquisa, Sub(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento)
                                                            If Not Cancelado Then Tela_Pai.Controlador.Detalhe_Fornecedor.Valor_Chave = Entidade_Selecionada.Codigo
                                                        End Sub

        _Pesquisa_Cliente.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Text_Fornecedor, Text_Fornecedor.Text, New Thickness(30, 25, 30, 25),
                                        Text_Fornecedor, False, True, True, True, True)

    End Sub

#End Region

#End Region

#Region "Atualiza Estrutura de Classes"

    Private Sub B_Ajuda_Filial_Click(sender As Object, e As RoutedEventArgs) Handles B_Ajuda_Filial.Click

        ' Static keeps the popup across clicks; a new one is made only when none exists or the
        ' last reports Situacao 1, otherwise the click does nothing.
        Static Tela_Ajuda As Ajuda_Rel_Vendas_Filial

        If Tela_Ajuda Is Nothing OrElse Tela_Ajuda.Situacao = 1 Then

            Tela_Ajuda = New Ajuda_Rel_Vendas_Filial()
            Tela_Ajuda.Mostrar(Me, B_Ajuda_Filial, Nothing)

        End If

    End Sub

    ''' <summary>
    ''' One handler for both states of five checkboxes and the combo's selection, so any change
    ''' refreshes the controller's properties.
    ''' </summary>
    Sub Checkboxes_Click() Handles Chk_Imprimir_Inativo.Unchecked, Chk_Imprimir_Inativo.Checked,
                                   Chk_N_Imprimir.Unchecked, Chk_N_Imprimir.Checked,
                                   Chk_Imprimir_Menor_Igual_Zero.Unchecked, Chk_Imprimir_Menor_Igual_Zero.Checked,
                                   Chk_Imprimir_Menor_Zero.Unchecked, Chk_Imprimir_Menor_Zero.Checked,
                                   Chk_Imprimir_Estoque_Negativo.Unchecked, Chk_Imprimir_Estoque_Negativo.Checked,
                                   cboSituacao.SelectionChanged

        ' These events may fire before the parent or its controller exists, so the refresh is
        ' skipped then.
        If Tela_Pai Is Nothing Then Exit Sub
        If Tela_Pai.Controlador Is Nothing Then Exit Sub

        Tela_Pai.Controlador.Atualiza_Propriedades()

    End Sub

#End Region

    Private Sub B_Ajuda_Estoque_Disponivel_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Estoque_Disponivel.MouseUp

        ' Same single-popup rule as the branch help, here fired on MouseUp instead of Click.
        Static Tela_Ajuda As Ajuda_Estoque_Disponivel_Rel

        If Tela_Ajuda Is Nothing OrElse Tela_Ajuda.Situacao = 1 Then

            Tela_Ajuda = New Ajuda_Estoque_Disponivel_Rel()
            Tela_Ajuda.Mostrar(Me, B_Ajuda_Estoque_Disponivel, Nothing)

        End If

    End Sub

End Class
