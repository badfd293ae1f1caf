Imports S9_Telas.Tela_Conta_Caderno_Lancamento
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports System.Data.Linq
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Partial Public Class Tela_Conta_Caderno_Lancamento_Buscas

#Region "Variáveis"

    ''' <summary>
    ''' Set once in the constructor and never replaced. Every search, clear and lookup result on
    ''' this panel reads or writes the parent's Controlador.Filtro, so the panel holds no filter
    ''' state of its own.
    ''' </summary>
    Private ReadOnly _Tela_Pai As Tela_Conta_Caderno_Lancamento

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses on Terminou_Pesquisa attach as soon as the field
    ''' is assigned. Stays Nothing until the first magnifier click.
    ''' </summary>
    Private WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For, Classe_Cli_For, Tela_Cli_For)
    Private WithEvents _Pesquisa_Vendedor As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)

#End Region

#Region "Construtor"
    ''' <summary>
    ''' Cria uma instância da tela de buscas do Conta caderno.
    ''' </summary>
    ''' <param name="Tela_Pai"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Tela_Pai As Tela_Conta_Caderno_Lancamento)
        'A chamada a Initialize Component é necessária para criar os componente da Tela
        Me.InitializeComponent()
        'Carrega a tela passada como parâmetro em _Tela_Pai
        _Tela_Pai = Tela_Pai
    End Sub

#End Region

#Region "Eventos Controles da Tela"

    '//////////////////////////////////////////
    'FILIAL
    '/////////////////////////////////////////
    Private Sub Filial_Busca_IsVisibleChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles Filial_Busca.IsVisibleChanged
        ' IsVisibleChanged fires both when the panel is shown and when it is hidden. The same
        ' helper is used for every filter row, with its own check box and its first input control.
        Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(Check_Filial, Filial_Busca)
    End Sub

    '////////////////////////////////
    'CLIENTE FORNECEDOR
    '////////////////////////////////
    Private Sub Cliente_Busca_IsVisibleChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles Cliente_Busca.IsVisibleChanged
        Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(Check_Cliente, Cliente_Busca)
    End Sub

    '////////////////////////////////
    'VENDEDOR
    '////////////////////////////////
    Private Sub Vendedor_Busca_IsVisibleChanged() Handles Vendedor_Busca.IsVisibleChanged
        Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(Check_Vendedor, Vendedor_Busca)
    End Sub

    '////////////////////////////////
    'DESCRIÇÃO
    '////////////////////////////////
    Private Sub Descricao_IsVisibleChanged() Handles Descricao.IsVisibleChanged
        Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(Check_Descricao, Descricao)
    End Sub

    '////////////////////////////////
    'DATA
    '////////////////////////////////
    Private Sub Data_De_IsVisibleChanged() Handles Data_De.IsVisibleChanged
        Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(Check_Data, Data_De)
    End Sub

    '////////////////////////////////
    'DATA DE PAGAMENTO
    '////////////////////////////////
    Private Sub Data_Pagamento_De_IsVisibleChanged() Handles Data_Pagamento_De.IsVisibleChanged
        Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(Check_Pagamento, Data_Pagamento_De)
    End Sub

    '///////////////////////////////////
    'VALOR
    '///////////////////////////////////
    Private Sub Combo_Valor_IsVisibleChanged() Handles Combo_Valor.IsVisibleChanged
        Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(Check_Valor, Combo_Valor)
    End Sub

    '///////////////////////////
    'SEQUÊNCIA
    '//////////////////////////
    Private Sub Sequencia_IsVisibleChanged() Handles Sequencia.IsVisibleChanged
        Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(Check_Sequencia, Sequencia)
    End Sub

    '////////////////////////////////////////////
    ' COMBO de situação
    ' ///////////////////////////////////////////
    Private Sub Combo_Situacao_IsVisibleChanged() Handles Combo_Situacao.IsVisibleChanged
        Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(Check_Situacao, Combo_Situacao)
    End Sub

#End Region

#Region "Pesquisar"
    ''' <summary>
    ''' Se o check estiver marcado, atribui o foco ao controle; caso contrário, limpa a mensagem de erro do controle.
    ''' </summary>
    ''' <param name="Check"></param>
    ''' <param name="Controle"></param>
    ''' <remarks></remarks>
    Public Sub Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(ByRef Check As CheckBox, ByRef Controle As Object)

        'Verifica se está selecionado
        If Check.IsChecked Then
            ' Controle is typed Object, so Focus and Mensagem_Erro are resolved late at run time.
            ' Passing a control without a Mensagem_Erro member fails only when the check box is
            ' unticked.
            Controle.Focus()
        Else
            Controle.Mensagem_Erro = ""
        End If

    End Sub
#End Region

#Region "Evento de clique do Botão Pesquisar"
    ''' <summary>
    ''' Evento que ocorre no clique do botão Pesquisar
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub B_Buscar_Contas_Rec_Busca_Click() Handles B_Buscar_Contas_Rec_Busca.Click

        'Chama método para pesquisar contas caderno.
        Pesquisar()
    End Sub

    ''' <summary>
    ''' Método chamado pelo botão Pesquisar e pela tecla de Atalho F11 (ButtonTag_Click)
    ''' </summary>
    ''' <remarks></remarks>
    Private Async Sub Pesquisar()
        'Mudando ordem
        _Tela_Pai.Controlador.Filtro.Ordenar_Data_Decrescente = True
        'Realiza a pesquisa
        _Tela_Pai.Controlador.Pesquisar()
    End Sub
#End Region

#Region "Evento de clique do botão limpar."

    ''' <summary>
    ''' Limpa todos os filtros
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub B_Limpar_Conta_Caderno_Click() Handles B_Limpar_Conta_Caderno.Click
        ' Error messages on the panel are cleared together with the filter values, so no stale
        ' message stays on an emptied field.
        Funcoes.Limpa_Mensagens_Erro(Me)
        _Tela_Pai.Controlador.Filtro.Limpar_Propriedades()
    End Sub

#End Region

#Region "Eventos clique do botão cancelar."

    ''' <summary>
    ''' Fecha a tela de busca
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub B_Cancelar_Conta_Caderno_Click() Handles B_Cancelar_Conta_Caderno.Click
        ' After the hide finishes, focus returns to the parent's Filial_Busca.
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() _Tela_Pai.Filial_Busca.Focus())
    End Sub

#End Region

#Region "PreviewTextInput"

    '////////////////////////////////////////////
    'SEQUÊNCIA
    '////////////////////////////////////////////
    ''' <summary>
    ''' Atribui evento tratativo de tecla
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Sequencia_PreviewTextInput1(sender As Object, e As System.Windows.Input.TextCompositionEventArgs) Handles Sequencia.PreviewTextInput

        'Verifica se pode continuar a digitação para a sequência
        If Verifica_Tecla_Integer(e.Text, False) = "" Then
            ' Verifica_Tecla_Integer returns an empty string when the typed text is not accepted
            ' as an integer. Marking the event handled drops that character before it reaches
            ' Sequencia.
            e.Handled = True
        End If
    End Sub

#End Region

#Region "Evento Clique Lupa"

    ''' <summary>
    ''' Seleciona a Filial relacionada, abrindo a tela de Filiais - Busca.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Filial_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Filial_Busca.Clicou_Lupa

        ' Passes the field that follows in the grid order (Cliente_Busca), as the client and
        ' seller lookups pass Vendedor_Busca and Data_De.
        _Tela_Pai.Controlador.Filtro.Detalhe_Filial.Selecionar(_Tela_Pai.Tela_Raiz, Tela_Em_Si_Contas_Rec_Busca, "Filiais - Busca", Cliente_Busca, , Filial_Busca.Text, , , , "Nome", , , , Filial_Busca)

    End Sub
    '''<summary>
    '''Seleciona o cliente, abrindo a tela de Clientes - Busca.
    ''' </summary>
    Private Sub Cliente_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Cliente_Busca.Clicou_Lupa
        'Instância a pesquisa vínculada ao objeto de pesquisa, caso seja nula
        If _Pesquisa_Cliente Is Nothing Then
            ' Built only on the first click and then reused. The filter settings below and the
            ' AddHandler therefore run once, and repeated clicks do not stack duplicate
            ' Alterou_Template handlers.
            _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For, Classe_Cli_For, Tela_Cli_For)("Clientes - Busca",
                                                                          New String() {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                                                                          "Estilo_Expander_Busca_Financeiro",
                                                                          "Estilo_Borda_Externa_Financeiro",
                                                                          "Nome", New CustomerSupplierSearchFilterView, Controlador:=New Classe_Cli_For(False, False))

            ' Pesquisar_Fotos is set here from the initial layout and again on each template
            ' change, so photos are searched only while the complete layout is active.
            AddHandler _Pesquisa_Cliente.Alterou_Template, AddressOf AtualizarPesquisaFotosCliente
            'Fotos serão pesquisadas somente se for a pesquisa completa.
            _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = _Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor"
            'Definições específicas de filtro
            With _Pesquisa_Cliente.Controlador.Controlador_Filtro

                ' Clearing must come first, otherwise the reset would overwrite the fixed flags
                ' set below.
                .Limpar_Propriedades()
                ' Restricts the lookup to the client type only, with every other partner type
                ' switched off.
                .Tipo_Cliente = True
                .Tipo_Comissionado = False
                .Tipo_Outros = False
                .Tipo_Revendedor = False
                .Tipo_Fornecedor = False
                .Tipo_Funcionario = False
                .Todos_Ativo_Inativo = True
                .Ativo = True

                'Definindo registros por página para 3.
                .Registros_Pagina = 3

            End With

        End If
        'Abre tela de seleção do detalhe
        _Pesquisa_Cliente.Abrir_Selecao(_Tela_Pai.Tela_Raiz,
                                               Tela_Em_Si_Contas_Rec_Busca,
                                               Vendedor_Busca,
                                               Cliente_Busca.Text,
                                               , Cliente_Busca, )

    End Sub

    ''' <summary>
    ''' Ao trocar o template da pesquisa de clientes, pesquisa fotos somente na pesquisa completa.
    ''' </summary>
    Private Sub AtualizarPesquisaFotosCliente(send As Object, Nome_Template As String)
        ' Runs on every Alterou_Template. Only the layout named "Busca_Completa_CliFor" turns
        ' photo search on, and any other layout turns it off.
        _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"
    End Sub

    ''' <summary>
    ''' Quando terminar uma pesquisa, desabilita buscas e coloca como parâmetros os dados do cliente
    ''' </summary>
    ''' <param name="Cancelado">Indica se a pesquisa foi cancelada</param>
    ''' <param name="Entidade_Selecionada">Entidade selecionada</param>
    ''' <remarks></remarks>
    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For) Handles _Pesquisa_Cliente.Terminou_Pesquisa

        'Se pesquisa não foi cancelada verifica se a entidade é nula
        If Not Cancelado AndAlso Not Entidade_Selecionada Is Nothing Then
            'Instância Detalhes do cliente
            With _Tela_Pai.Controlador.Filtro

                'Desabilita buscas, seta valor do texto como ordem e seta valor chave como o valor do código e 
                'o detalhe como nome.
                .Detalhe_Cli_For.Desabilita_Buscas = True
                ' Desabilita_Buscas is raised just before these three assignments and lowered
                ' right after, so they are all made while it is True. Any new assignment to the
                ' detail belongs inside that bracket. For clients the shown text is Nome, while
                ' for sellers it is Apelido.
                .Detalhe_Cli_For.Valor_Salvar = Entidade_Selecionada.Ordem
                .Detalhe_Cli_For.Valor_Chave = Entidade_Selecionada.Codigo
                .Detalhe_Cli_For.Valor_Detalhe = Entidade_Selecionada.Nome
                .Detalhe_Cli_For.Desabilita_Buscas = False

            End With
        End If

    End Sub

    '//////////////////////////////////////////////////
    'VENDEDOR
    '/////////////////////////////////////////////////
    ''' <summary>
    ''' Seleciona Vendedor e abre a Tela Funcionários
    ''' </summary>
    Private Sub Vendedor_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Vendedor_Busca.Clicou_Lupa

        ' Built lazily, like the client lookup. The filter defaults below apply only at creation
        ' and persist across later openings.
        If _Pesquisa_Vendedor Is Nothing Then

            'Instanciando 
            _Pesquisa_Vendedor = _
                    New Tela_Busca_Simples(Of S9DbContext,
                                        Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Vendedores - Busca",
                                                                                      New String() _
                                                                                      {"Busca_Simples_Funcionarios",
                                                                                            "Busca_Media_Funcionarios",
                                                                                            "Busca_Completa_Funcionarios"},
                                                                                            "Estilo_Expander_Busca_Financeiro",
                                                                                            "Estilo_Borda_Externa_Financeiro",
                                                                                            "Nome",
                                                                                            New Tela_Funcionarios_Busca_Filtro,
                                                                                            Controlador:=New Classe_Funcionarios(False, False),
                                                                                            Versao_Shop:=Ambiente.Versao_Shop.TCI_ERP)

            'Escutando evento
            AddHandler _Pesquisa_Vendedor.Alterou_Template, AddressOf AtualizarPesquisaFotosVendedor

            'Definições do filtro
            With _Pesquisa_Vendedor.Controlador.Controlador_Filtro

                ' Cleared first so the seller-specific flags below are not lost to the reset.
                .Limpar_Propriedades()

                .Todos_Ativo_Inativo = False
                .Ativo = True
                .Registros_Pagina = 3
                .Vendedor = True
                .Todos_Vendedor_Tecnico = False
                .Vendedor_Tecnico = False

            End With

        End If

        'Abre tela de seleção do detalhe
        _Pesquisa_Vendedor.Abrir_Selecao(_Tela_Pai.Tela_Raiz,
                                             Tela_Em_Si_Contas_Rec_Busca,
                                             Data_De,
                                             Vendedor_Busca.Text,
                                             ,
                                             Vendedor_Busca)

    End Sub

    ''' <summary>
    ''' Ao trocar o template da pesquisa de vendedores, pesquisa fotos somente na pesquisa completa.
    ''' </summary>
    Private Sub AtualizarPesquisaFotosVendedor(send As Object, Nome_Template As String)
        ' Same rule as the client lookup: only "Busca_Completa_Funcionarios" searches photos.
        _Pesquisa_Vendedor.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_Funcionarios"
    End Sub

    ''' <summary>
    ''' Atribui valor chave, nome e ordem ao detalhe de Vendedor
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub _Pesquisa_Vendedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Vendedor.Terminou_Pesquisa
        'Se a pesquisa não foi cancelada
        If Not Cancelado Then
            'Caso a entidade tenha sido selecionada
            If Not Entidade_Selecionada Is Nothing Then
                'Utilizando classe de filtros da tela
                'Preenchendo atributos do detalhe na classe detalhe
                With _Tela_Pai.Controlador.Filtro

                    ' Same bracket as in the client handler. The three values are set while
                    ' Desabilita_Buscas is True, then the flag is lowered. Nothing is written when
                    ' the lookup is cancelled or returns Nothing.
                    .Detalhe_Vendedor.Desabilita_Buscas = True
                    .Detalhe_Vendedor.Valor_Salvar = Entidade_Selecionada.Ordem
                    .Detalhe_Vendedor.Valor_Chave = Entidade_Selecionada.Codigo
                    .Detalhe_Vendedor.Valor_Detalhe = Entidade_Selecionada.Apelido
                    .Detalhe_Vendedor.Desabilita_Buscas = False

                End With

            End If
        End If
    End Sub
#End Region

#Region "Eventos TextChanged"
    ''' <summary>
    ''' Limpa mensagens de erro.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Data_Pagamento_De_TextChanged(sender As System.Object, e As System.Windows.Controls.TextChangedEventArgs) Handles Data_Pagamento_De.TextChanged, Data_Pagamento_Ate.TextChanged
        ' One handler serves both payment pickers. Editing either one clears the error on both,
        ' since an error about the range may sit on the other field. The Nothing checks cover
        ' TextChanged firing during InitializeComponent, before both fields are assigned.
        If Data_Pagamento_De IsNot Nothing Then Data_Pagamento_De.Mensagem_Erro = ""
        If Data_Pagamento_Ate IsNot Nothing Then Data_Pagamento_Ate.Mensagem_Erro = ""
    End Sub

    ''' <summary>
    ''' Limpa mensagens de erro.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Data_TextChanged(sender As System.Object, e As System.Windows.Controls.TextChangedEventArgs) Handles Data_De.TextChanged, Data_Ate.TextChanged
        ' Same rule as the payment dates: a change in either date clears both error messages.
        If Data_De IsNot Nothing Then Data_De.Mensagem_Erro = ""
        If Data_Ate IsNot Nothing Then Data_Ate.Mensagem_Erro = ""
    End Sub

#End Region

#Region "KeyDown"
    ''' <summary>
    ''' Atribui eventos tratativos de teclas de atalho.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Tela_Lancamento_Conta_Caderno_Buscas_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        'Verifica se pode continuar a digitação
        e.Handled = True

        ' Handled is set to True before the Select, so F11, F5 and Esc are consumed even when
        ' their button is disabled. Only other keys reach the focused control.
        Select Case e.Key

            Case Key.F11
                If B_Buscar_Contas_Rec_Busca.IsEnabled Then
                    ' Focus goes to the button before the click logic runs. The field being edited
                    ' then loses focus, and bindings that update on lost focus commit its value
                    ' before the action uses the filter.
                    B_Buscar_Contas_Rec_Busca.Focus()
                    ' The handler is called directly, so the shortcut skips the button's own click
                    ' routing. It is guarded by the IsEnabled check above, as a mouse click would
                    ' be.
                    B_Buscar_Contas_Rec_Busca_Click()
                End If

            Case Key.F5
                If B_Limpar_Conta_Caderno.IsEnabled Then
                    ' Same pattern as F11: focus first so pending edits commit, then clear.
                    B_Limpar_Conta_Caderno.Focus()
                    B_Limpar_Conta_Caderno_Click()
                End If

            Case Key.Escape
                If B_Cancelar_Conta_Caderno.IsEnabled Then
                    ' Same pattern as F11: focus first, then close.
                    B_Cancelar_Conta_Caderno.Focus()
                    B_Cancelar_Conta_Caderno_Click()
                End If

            Case Else
                'Continua a digitação
                e.Handled = False

        End Select

    End Sub
#End Region

#Region "Loaded"
    ''' <summary>
    ''' Eventos que ocorrem no carregamento da tela.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Tela_Lancamento_Conta_Caderno_Buscas_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        ' A Static local in an instance method lives per instance. Loaded fires each time the
        ' control re-enters the visual tree, but the initial focus move happens only on the first
        ' load.
        Static _focoInicialMovido As Boolean = False
        If _focoInicialMovido Then Return
        _focoInicialMovido = True
        'Quando a tela é carregada o focus é dado o primeiro elemento da tela
        'Foi necessário usar o MoveFocus, devido ocorrer erro do Control não visível.
        MoveFocus(New System.Windows.Input.TraversalRequest(FocusNavigationDirection.Next))

    End Sub

#End Region
End Class
