' Provides the filter inputs of the stock and sales by grid report: branch and supplier lookups,
' select-all toggles for the color and size lists, help popups, and clearing of start-date
' messages when the end date changes. Every handler reaches the hosting screen through Tela_Pai,
' passing its Tela_Raiz and Tela_Em_Si to the lookups and writing the chosen values into its
' Controlador. The supplier search is built fresh on each magnifier click, and its result comes
' back through the Terminou_Pesquisa handler bound to the WithEvents field.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports JaltaRio_Funcoes
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Utilitarios_Dados

Public Class UC_Rel_Estoque_Vendas_Grade_Geral : Inherits UserControl

    ''' <summary>
    ''' WithEvents field reassigned on every supplier lookup click, so the Terminou_Pesquisa handler
    ''' moves to the newest search instance.
    ''' </summary>
    Private WithEvents _Pesquisa_Fornecedor As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

    Private _Tela_Pai As S9_Telas.Tela_Rel_Estoque_Vendas_Grade
    Public Property Tela_Pai As S9_Telas.Tela_Rel_Estoque_Vendas_Grade
        Get
            ' Walks up the visual tree and caches the first hit; while the control is not hosted
            ' the result stays Nothing and the walk is retried on the next read, so the handlers
            ' below need the control placed inside that screen.
            If _Tela_Pai Is Nothing Then _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of S9_Telas.Tela_Rel_Estoque_Vendas_Grade)(Me, Nothing)

            Return _Tela_Pai
        End Get
        Set(value As S9_Telas.Tela_Rel_Estoque_Vendas_Grade)
            _Tela_Pai = value
        End Set
    End Property

#Region "Text_Filial"

    Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Filial.Clicou_Lupa

        ' Branch selection is delegated to the parent controller, seeded with the text already
        ' typed in Text_Filial.
        Tela_Pai.Controlador.Detalhe_Filial.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, _
                                                      "Filiais - Busca", Text_Filial, _
                                                       Nothing, Text_Filial.Text, Nothing, Nothing)


    End Sub

#End Region

#Region "Text_Fornecedor"

    Private Sub Text_Fornecedor_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Fornecedor.Clicou_Lupa

        Dim Condicoes_Busca As New CustomerSupplierSearchFilterView

        ' The filter panel is used only to narrow the search here, so its save and clear buttons
        ' are hidden.
        Condicoes_Busca.B_Gravar.Visibility = Windows.Visibility.Collapsed
        Condicoes_Busca.B_Limpar.Visibility = Windows.Visibility.Collapsed

        _Pesquisa_Fornecedor = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Fornecedores - Busca", _
                                                                                                            New String() _
                                                                                                           {"Busca_Simples_CliFor", _
                                                                                                            "Busca_Media_CliFor", _
                                                                                                            "Busca_Completa_CliFor"}, _
                                                                                                            "Estilo_Expander_Busca_Movimento", _
                                                                                                            "Estilo_Borda_Externa_Movimento", _
                                                                                                            "Nome", _
                                                                                                            Condicoes_Busca, , , , , , "", "Últimos Acessados", , True, Nothing, False, _
                                                                                                            S9_Ambiente.Ambiente.Versao_Shop.Fabrica, New Classe_Cli_For)

        ' Photo search is on only while the full template is shown; the line after sets the same
        ' rule for the initial layout, because this handler runs only when the template changes.
        AddHandler _Pesquisa_Fornecedor.Alterou_Template, Sub(send As Object, Nome_Template As String) _
                         Me._Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")

        _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = (_Pesquisa_Fornecedor.Layout_Inicial = "Busca_Completa_CliFor")

        With _Pesquisa_Fornecedor.Controlador.Controlador_Filtro

            ' Properties are cleared first so that only the settings below apply: suppliers alone,
            ' active only, three records per page.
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

        ' The search panel is given at least the current rendered size of this control.
        _Pesquisa_Fornecedor.MinHeight = Me.ActualHeight
        _Pesquisa_Fornecedor.MinWidth = Me.ActualWidth

        ' Opens the selection anchored to Text_Fornecedor with a 30/25 margin.
        _Pesquisa_Fornecedor.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Text_Fornecedor, "", New Thickness(30, 25, 30, 25), Text_Fornecedor, False)

    End Sub

    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor.Terminou_Pesquisa

        ' A cancelled search leaves the previously stored supplier untouched.
        If Cancelado = True Then Exit Sub

        ' The selected entity is cast to Cli_For to read its Ordem, which becomes the supplier
        ' value saved by the parent controller.
        Tela_Pai.Controlador.Detalhe_Fornecedor.Valor_Salvar = CType(Entidade_Selecionada, Cli_For).Ordem

    End Sub

#End Region

#Region "Cores e Tamanhos"

    Private Sub Seleciona_Todas_Cores_Click(sender As Object, e As RoutedEventArgs) Handles Seleciona_Todas_Cores.Click

        ' Toggle: with 5 items and 3 selected it selects all; with 5 of 5 selected it clears the
        ' selection. An empty list compares 0 = 0 and only unselects.
        If Lista_Cores.SelectedItems.Count = Lista_Cores.Items.Count Then
            Lista_Cores.UnselectAll()
        Else
            Lista_Cores.SelectAll()
        End If

    End Sub

    Private Sub Seleciona_Todos_Tamanhos_Click(sender As Object, e As RoutedEventArgs) Handles Seleciona_Todos_Tamanhos.Click

        If Lista_Tamanhos.SelectedItems.Count = Lista_Tamanhos.Items.Count Then
            Lista_Tamanhos.UnselectAll()
        Else
            Lista_Tamanhos.SelectAll()
        End If

    End Sub

#End Region

#Region "Ajuda"

    Private Sub B_Ajuda_Rel_Estoque_Vendas_Grade_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Rel_Estoque_Vendas_Grade.MouseUp
        ' Static local keeps the popup across clicks, so a new one is created only when none
        ' exists or the last one was closed, and repeated clicks do not stack popups.
        Static Ajuda_Estoque_Vendas_Grade As Ajuda_Rel_Estoque_Vendas_Grade
        If Ajuda_Estoque_Vendas_Grade Is Nothing OrElse Ajuda_Estoque_Vendas_Grade.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            Ajuda_Estoque_Vendas_Grade = New Ajuda_Rel_Estoque_Vendas_Grade
            Ajuda_Estoque_Vendas_Grade.Mostrar(Me, B_Ajuda_Rel_Estoque_Vendas_Grade)
        End If
    End Sub

    Private Sub B_Ajuda_Filial_Click(sender As Object, e As RoutedEventArgs) Handles B_Ajuda_Filial.Click
        ' Same reuse rule as the general help popup, applied to the branch help.
        Static Ajuda_Filial As Ajuda_Rel_Estoque_Vendas_Grade_Filial
        If Ajuda_Filial Is Nothing OrElse Ajuda_Filial.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            Ajuda_Filial = New Ajuda_Rel_Estoque_Vendas_Grade_Filial
            Ajuda_Filial.Mostrar(Me, B_Ajuda_Filial)
        End If
    End Sub

#End Region

#Region "Ajusta Data Inicio ao se alterar a Final"

    Private Sub Dtp_Fim_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Dtp_Fim.Data_Selecionada_Changed
        ' Changing the end date drops any start-date error, and its warning with it, so a stale
        ' range message does not remain; nothing is touched when no error is set.
        If String.IsNullOrEmpty(Dtp_Inicio.Mensagem_Erro) = False Then
            Dtp_Inicio.Mensagem_Erro = ""
            Dtp_Inicio.Mensagem_Atencao = ""
        End If
    End Sub

#End Region


End Class
