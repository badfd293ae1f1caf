' Search panel for credit entries that edits the parent screen's search filter, runs the parent
' controller's search and hands the results back through its own events. The panel finds its
' parent DockedScreen by walking up the visual tree, and everything works through that parent's
' Controlador: its Filtro_Busca becomes the DataContext, and its Pesquisa_Concluida and
' Pesquisa_Cancelada events decide whether the panel closes or shows a dialog. The Loaded handler
' must run before any button is used, because it sets the bindings and subscribes to those events.
' Lookup dialogs for branch, client or supplier, and employee write the chosen record into the
' matching detail object on the filter.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports S9_Funcoes.Dialogo
Imports System.Collections.ObjectModel
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Excecao
Imports JaltaRioControls

Public Class CreditEntrySearchScreen

#Region "Localizar Tela"

    Public ReadOnly Property Tela_Pai() As DockedScreen
        Get
            ' A Static local is initialised only on the first Get and belongs to this instance, so
            ' whatever the first visual-tree lookup finds is kept for every later call.
            Static _Tela_Pai As DockedScreen = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of DockedScreen)(Me)

            Return _Tela_Pai
        End Get
    End Property

#End Region

#Region "Declaracoes "
    'Pesquisa de Fornecedor Cliente
    Private WithEvents _Pesquisa_Fornecedor_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
    ''' <summary>
    ''' This field and the client/supplier search are created on their first lookup click and reused
    ''' afterwards, so their configuration is set only once.
    ''' </summary>
    Private WithEvents _Pesquisa_Funcionarios As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)

    Private Const Tempo As Integer = 100

#End Region

#Region "Eventos"

    ''' <summary>
    ''' Raised only when the controller's search finishes with at least one row, carrying a new
    ''' collection that holds the same items.
    ''' </summary>
    Public Event Concluiu_Pesquisa(ByVal Lista As ObservableCollection(Of View_Financeiro_Credito))

    Public Event Cancelou_Pesquisa()

#End Region

#Region "Botões Tela"

    Private Sub B_Cancelar_Lanc_Credito_Busca_Click() Handles B_Cancelar_Lanc_Credito_Busca.Click

        ' Subscribers are told before the hide animation starts, and focus returns to the parent's
        ' Filial field only after it finishes.
        RaiseEvent Cancelou_Pesquisa()

        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() Tela_Pai.Filial.Focus())

    End Sub

    Private Sub B_Limpar_Lanc_Credito_Busca_Click() Handles B_Limpar_Lanc_Credito_Busca.Click

        ' Because the DataContext is this same filter object, clearing it also clears the bound
        ' fields on the panel.
        Tela_Pai.Controlador.Filtro_Busca.Limpar()

        Filial_Busca.Focus()

    End Sub

    Private Sub B_Buscar_Lanc_Credito_Busca_Click() Handles B_Buscar_Lanc_Credito_Busca.Click

        ' The search button is the default focus target after a dialog; only the two date errors
        ' below change it.
        Dim Controle_Foco As Object = B_Buscar_Lanc_Credito_Busca

        Funcoes.Limpa_Mensagens_Erro(Me)

        Try

            ' Focus moves off the current input before the controller reads the filter and
            ' searches.
            B_Buscar_Lanc_Credito_Busca.Focus()
            Tela_Pai.Controlador.Pesquisar()

        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco

            ' Only "Data Inicial" and "Data Final" get a field error mark. Any other
            ' required-field name still shows the dialog, with focus going back to the search
            ' button.
            Select Case ex.Nome_Campo
                Case Is = "Data Inicial"
                    Controle_Foco = Data_Inicio
                    Data_Inicio.Mensagem_Erro = ex.Message

                Case Is = "Data Final"
                    Controle_Foco = Data_Fim
                    Data_Fim.Mensagem_Erro = ex.Message
            End Select

            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Em_Si_Lanc_Credito_Busca, "Atenção", ex.Message, Tamanho:=Tamanhos_Dialogo_Modal.P, Tela_Retorno_Foco:=Controle_Foco)

        Catch ex As Exception

            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Em_Si_Lanc_Credito_Busca, "Erro", ex.Message, Tamanho:=Tamanhos_Dialogo_Modal.P, Tela_Retorno_Foco:=Controle_Foco)

        End Try

    End Sub

#End Region

#Region "Carga"

    Private Sub Tela_Lanc_Credito_Busca_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' The key is marked handled up front and unmarked in Case Else, so only F11, F5 and Escape
        ' are consumed. They are consumed even when their button is disabled.
        e.Handled = True

        Select Case e.Key
            Case Is = Key.F11

                If B_Buscar_Lanc_Credito_Busca.IsEnabled Then B_Buscar_Lanc_Credito_Busca_Click()

            Case Is = Key.F5

                If B_Limpar_Lanc_Credito_Busca.IsEnabled Then B_Limpar_Lanc_Credito_Busca_Click()

            Case Key.Escape

                If B_Cancelar_Lanc_Credito_Busca.IsEnabled Then B_Cancelar_Lanc_Credito_Busca_Click()

            Case Else
                e.Handled = False

        End Select


    End Sub

    Private Sub Tela_Lanc_Credito_Busca_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Loaded can fire again when the control is re-added to the tree. Without this guard the
        ' handlers below would be attached twice and Concluiu_Pesquisa would be raised twice per
        ' search.
        Static Carregado As Boolean = False

        If Carregado Then Exit Sub
        Carregado = True

        Me.DataContext = Tela_Pai.Controlador.Filtro_Busca
        ' When the credit is between the company and a supplier, the employee filter is hidden.
        If Tela_Pai.Controlador.Credito_Empresa_Com_Fornecedor Then Grid_Func_Busca.Visibility = Visibility.Collapsed

        AddHandler Tela_Pai.Controlador.Pesquisa_Concluida, Sub()

                                                                ' With zero rows nothing is raised and the panel
                                                                ' stays open.
                                                                If Tela_Pai.Controlador.Lista.Count = 0 Then
                                                                    Exit Sub
                                                                End If

                                                                'Copiando para Observable Collection
                                                                Dim Lista = New ObservableCollection(Of View_Financeiro_Credito)(From c As View_Financeiro_Credito In Tela_Pai.Controlador.Lista)

                                                                RaiseEvent Concluiu_Pesquisa(Lista)

                                                                Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() Tela_Pai.B_Buscar.Focus())
                                                            End Sub

        AddHandler Tela_Pai.Controlador.Pesquisa_Cancelada, Sub()

                                                                ' BeginInvoke queues the dialog on the UI thread and
                                                                ' lets the event handler return at once.
                                                                Me.Dispatcher.BeginInvoke(Sub()

                                                                                              S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Em_Si_Lanc_Credito_Busca, "Atenção", "Nenhum registro encontrado.", Tamanho:=Tamanhos_Dialogo_Modal.P, Tela_Retorno_Foco:=Filial_Busca)

                                                                                          End Sub)
                                                            End Sub


        Setar_Foco_Inicial()

    End Sub


#End Region

#Region "Filial"

    Private Sub Filial_Busca_Clicou_Lupa(ByVal sender As Object, e As RoutedEventArgs) Handles Filial_Busca.Clicou_Lupa

        ' The chosen branch is written into Detalhe_Filial. On a selection, focus moves to the
        ' client/supplier code field; on cancel, it returns to the branch field.
        Tela_Pai.Controlador.Filtro_Busca.Detalhe_Filial.Selecionar(Tela_Pai.Tela_Raiz, Me.Tela_Em_Si_Lanc_Credito_Busca, "Filiais - Busca", Cliente_Fornecedor_Codigo_Busca, Texto_Inicial:=Filial_Busca.Text, Campos_Like:={"Nome", "Código"}, Margem_Tela:=New Thickness(200, 70, 200, 70), Retorno_Foco_Cancelado:=Filial_Busca)

    End Sub

#End Region

#Region "Funcionários"

    Private Sub Cliente_Fornecedor_Codigo_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Cliente_Fornecedor_Codigo_Busca.Clicou_Lupa
        ' After a selection, focus goes to the start date; on cancel, it goes back to the code
        ' field. The supplier-or-client choice comes from the controller.
        Prepara_Fornecedor_Cliente(Data_Inicio, Cliente_Fornecedor_Codigo_Busca.Text, Cliente_Fornecedor_Codigo_Busca, Tela_Pai.Controlador.Credito_Empresa_Com_Fornecedor)
    End Sub

    Private Sub Prepara_Fornecedor_Cliente(ByVal Retorno_Foco As Control, ByVal Texto_Inicial As String, ByVal Retorno_Foco_Cancelamento As Control, Optional ByVal Fornecedor As Boolean = True)

        ' The title and type flags are fixed by the Fornecedor value on first creation, so later
        ' calls with a different value reuse that first setup.
        If _Pesquisa_Fornecedor_Cliente Is Nothing Then

            _Pesquisa_Fornecedor_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)(IIf(Fornecedor, "Fornecedores", "Clientes") & " - Busca", {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Financeiro", "Estilo_Borda_Externa_Financeiro")

            ' Photos are searched only while the complete template is shown.
            AddHandler _Pesquisa_Fornecedor_Cliente.Alterou_Template, Sub(send, Nome_Template) Me.Dispatcher.Invoke(Sub() _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor"))

            'Configurações iniciais do Filtro
            With _Pesquisa_Fornecedor_Cliente.Controlador.Controlador_Filtro
                ' The filter is cleared and then every type flag is set, so exactly one of
                ' Tipo_Cliente and Tipo_Fornecedor is True and only active records are listed.
                .Limpar_Propriedades()
                .Tipo_Cliente = Not Fornecedor
                .Tipo_Comissionado = False
                .Tipo_Outros = False
                .Tipo_Revendedor = False
                .Tipo_Fornecedor = Fornecedor
                .Tipo_Funcionario = False
                .Ativo = True
                .Registros_Pagina = 3
            End With

            ' The minimum size copies this panel's size at the moment the search is first built.
            _Pesquisa_Fornecedor_Cliente.MinHeight = Me.ActualHeight
            _Pesquisa_Fornecedor_Cliente.MinWidth = Me.ActualWidth
        End If

        _Pesquisa_Fornecedor_Cliente.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Em_Si_Lanc_Credito_Busca, Retorno_Foco, Texto_Inicial, New Thickness(10, 10, 10, 10), Retorno_Foco_Cancelamento, False, Tela_Pai.Botoes_Controle_Tela.Mostrar_Chanfro)

    End Sub

    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As S9_Classe_Dados.Cli_For_Movimento) Handles _Pesquisa_Fornecedor_Cliente.Terminou_Pesquisa

        'Se cancelado não precisa fazer nada
        If Cancelado Then Exit Sub

        With Tela_Pai.Controlador.Filtro_Busca.Detalhe_Cli_For
            ' Desabilita_Buscas is raised before the three assignments and lowered after them, so
            ' these writes happen with the detail's searches switched off. Ordem is stored as the
            ' saved value, Codigo as the key and Nome as the displayed text.
            .Desabilita_Buscas = True
            .Valor_Salvar = CType(Entidade_Selecionada, Cli_For).Ordem
            .Valor_Chave = CType(Entidade_Selecionada, Cli_For).Codigo
            .Valor_Detalhe = CType(Entidade_Selecionada, Cli_For).Nome
            .Desabilita_Buscas = False
        End With

    End Sub

    Private Sub Setar_Foco_Inicial()

        Me.Filial_Busca.Focus()

    End Sub

#End Region

    Private Sub Func_Recibo_Busca_Clicou_Lupa(ByVal sender As Object, ByVal e As Clicou_LupaEventArgs) Handles Func_Recibo_Busca.Clicou_Lupa

        ' Unlike the client/supplier search, this one opens over the parent's Tela_Em_Si. A
        ' selection moves focus to Mostrar_Lanc_Retiradas, and a cancel returns it to the employee
        ' field.
        If _Pesquisa_Funcionarios Is Nothing Then

            _Pesquisa_Funcionarios = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca", {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"}, "Estilo_Expander_Busca_Financeiro", "Estilo_Borda_Externa_Financeiro")

            AddHandler _Pesquisa_Funcionarios.Alterou_Template, Sub(send As Object, Nome_Template As String) _Pesquisa_Funcionarios.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")

            'Configurações iniciais do Filtro
            With _Pesquisa_Funcionarios.Controlador.Controlador_Filtro
                .Registros_Pagina = 3
            End With

            _Pesquisa_Funcionarios.MinHeight = Me.ActualHeight
            _Pesquisa_Funcionarios.MinWidth = Me.ActualWidth
        End If

        _Pesquisa_Funcionarios.Abrir_Selecao(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, Mostrar_Lanc_Retiradas, Func_Recibo_Busca.Text, New Thickness(10, 10, 10, 10), Func_Recibo_Busca)

    End Sub

    Private Sub _Pesquisa_Funcionarios_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As S9_Classe_Dados.Funcionarios) Handles _Pesquisa_Funcionarios.Terminou_Pesquisa

        'Se cancelado não precisa fazer nada
        If Cancelado Then Exit Sub

        ' A confirmed search with no selected entity leaves the filter unchanged.
        If Entidade_Selecionada Is Nothing Then Exit Sub

        With Tela_Pai.Controlador.Filtro_Busca.Detalhe_Funcionario
            ' The same switched-off write as for client/supplier, except that the employee's
            ' Apelido, not a name, is shown as the detail.
            .Desabilita_Buscas = True
            .Valor_Salvar = CType(Entidade_Selecionada, Funcionarios).Ordem
            .Valor_Chave = CType(Entidade_Selecionada, Funcionarios).Codigo
            .Valor_Detalhe = CType(Entidade_Selecionada, Funcionarios).Apelido
            .Desabilita_Buscas = False
        End With

    End Sub

End Class
