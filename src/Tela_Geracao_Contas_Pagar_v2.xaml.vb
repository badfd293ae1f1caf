' A WPF screen for generating payable accounts: the user fills branch, supplier, account plan and
' cost centre through lookup dialogs, and one shared controller, bound as the DataContext, holds
' the selections and the list of installments. Two dirty checkers watch containers. The one over
' Parcelas_Geradas enables B_Gravar. The one over Gerar_Contas enables Adicionar_Nova_Parcela and
' triggers the "parcelas não geradas" confirmation before clearing or closing. Saving hands the
' list to Controlador.Gravar_Lista. Clearing resets the controller and error messages, then
' restarts both checkers. F1, F2, F5 and Escape map to help, save, clear and close.
Imports System.Data.Entity
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Recursos.Controles_Padroes

Public _
    Class Tela_Geracao_Contas_Pagar_v2
    Inherits JaltaRioTela_Acoplavel

    ''' <summary>
    ''' Identifies this screen: F1 passes it to the help opener, and its name, read through
    ''' Ler_Nome, is given to the Classe_Cli_For controller of the supplier search.
    ''' </summary>
    Private _Tela_Enum As Enumerador.Tela_Origem_Logs = Enumerador.Tela_Origem_Logs.Financeiro_Contas_Pagar
    Private _Espera_Circular As Espera_Circular

    Public ReadOnly Property Tela_Enum As Enumerador.Tela_Origem_Logs
        Get
            Return _Tela_Enum
        End Get
    End Property

#Region "Dirty Cheker"
    ''' <summary>
    ''' Gets Parcelas_Geradas as its container in the Loaded handler; its DirtyChanged turns
    ''' B_Gravar on and off.
    ''' </summary>
    Private WithEvents _DChecker As New S9_DirtyChecker.DirtyChecker
    ''' <summary>
    ''' Despite its name, this checker watches Gerar_Contas. Its DirtyChanged toggles
    ''' Adicionar_Nova_Parcela, and its IsDirty decides whether clearing or closing asks for
    ''' confirmation.
    ''' </summary>
    Private WithEvents _DChecker_Parcelas_Geradas As New S9_DirtyChecker.DirtyChecker
#End Region
#Region "5 Padrao"
    Private WithEvents _Controlador As Classe_Financeiro_Contas_Lancamento_Geracao_Pagar_v2

    ''' <summary>
    ''' Created lazily on first read, which happens in the constructor. The bindings and every
    ''' handler here therefore work on that single instance.
    ''' </summary>
    Public ReadOnly Property Controlador() As Classe_Financeiro_Contas_Lancamento_Geracao_Pagar_v2
        Get
            If _Controlador Is Nothing Then _Controlador = New Classe_Financeiro_Contas_Lancamento_Geracao_Pagar_v2
            Return _Controlador
        End Get
    End Property

    ''' <summary>
    ''' Construtor da classe
    ''' </summary>
    Public Sub New()
        Me.InitializeComponent()
        ' Assigned after InitializeComponent, so the XAML bindings resolve against the controller
        ' once the controls exist.
        Me.DataContext = Controlador
    End Sub
#End Region

#Region "Fornecedor"
    Private Sub Fornecedor_Clicou_Lupa(ByVal sender As Object, ByVal e As Clicou_LupaEventArgs) _
        Handles Cliente_Fornecedor_Codigo.Clicou_Lupa
        Prepara_Fornecedor_Cliente(Plano_Contas3_Fornecedor, Cliente_Fornecedor_Codigo.Text, Cliente_Fornecedor_Codigo)
    End Sub

    ''' <summary>
    ''' Replaced by a new dialog on each lookup; being WithEvents, the Terminou_Pesquisa handler
    ''' follows whichever instance is current.
    ''' </summary>
    Private WithEvents _Pesquisa_Fornecedor_Cliente As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext,
                                                                            S9_Classe_Dados.Cli_For,
                                                                            S9_Classe_Dados.Cli_For_Movimento,
                                                                            S9_Classes.Classe_Cli_For,
                                                                            Tela_Cli_For)

    ''' <summary>
    ''' The only caller keeps Fornecedor at True, giving the banner "Fornecedores - Busca". On
    ''' selection, focus goes to Retorno_Foco, the account plan field; on cancel it returns to the
    ''' supplier code box.
    ''' </summary>
    Private Sub Prepara_Fornecedor_Cliente(ByVal Retorno_Foco As Control,
                                           ByVal Texto_Inicial As String,
                                           ByVal Retorno_Foco_Cancelamento As Control,
                                           Optional ByVal Fornecedor As Boolean = True)

        Dim Banner_Inicial As String = IIf(Fornecedor, "Fornecedores", "Clientes") & " - Busca"

        _Pesquisa_Fornecedor_Cliente = New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext,
                                                              S9_Classe_Dados.Cli_For,
                                                              S9_Classe_Dados.Cli_For_Movimento,
                                                              S9_Classes.Classe_Cli_For,
                                                              Tela_Cli_For)(Banner_Inicial,
                                                                            New String() {"Busca_Simples_CliFor",
                                                                                "Busca_Media_CliFor",
                                                                                "Busca_Completa_CliFor"},
                                                                            "Estilo_Expander_Busca_Financeiro",
                                                                            "Estilo_Borda_Externa_Financeiro",
                                                                            "Nome",
                                                                            New CustomerSupplierSearchFilterView,
                                                                            Ultimos_Acessados_Titulo:="Últimos Acessados",
                                                                            Versao_Shop:=Ambiente.Versao_Shop.Nao_Shop,
                                                                            Controlador:=New S9_Classes.Classe_Cli_For(False,
                                                                                                                  True,
                                                                                                                  JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(_Tela_Enum)))

        ' After any layout switch, photo search is turned on, whatever layout was chosen.
        AddHandler _Pesquisa_Fornecedor_Cliente.Alterou_Template,
            Sub()
                _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = True
            End Sub

        ' Photo search starts on only when the initial layout is the complete one: the right side
        ' is a Boolean comparison, not a second assignment.
        _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos =
            _Pesquisa_Fornecedor_Cliente.Layout_Inicial = "Busca_Completa_CliFor"

        ' The search dialog is made at least as large as this screen's current rendered size.
        _Pesquisa_Fornecedor_Cliente.MinHeight = Me.ActualHeight
        _Pesquisa_Fornecedor_Cliente.MinWidth = Me.ActualWidth
        _Pesquisa_Fornecedor_Cliente.Abrir_Selecao(Tela_Raiz,
                                                   Tela_Em_Si,
                                                   Retorno_Foco,
                                                   Texto_Inicial,
                                                   New Thickness(30, 25, 30, 25),
                                                   Retorno_Foco_Cancelamento,
                                                   Mostrar_Chanfro:=Botoes_Controle_Tela.Mostrar_Chanfro)
    End Sub

    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(ByVal Cancelado As Boolean,
                                                       ByVal Entidade_Selecionada As S9_Classe_Dados.Cli_For_Movimento) _
        Handles _Pesquisa_Fornecedor_Cliente.Terminou_Pesquisa
        ' A cancelled search leaves the controller's supplier values unchanged.
        If Cancelado Then Exit Sub

        ' The selection arrives as Cli_For_Movimento and is cast to Cli_For. Codigo goes to
        ' Valor_Chave, Ordem to Valor_Salvar and Nome to Valor_Detalhe, all written while
        ' Desabilita_Buscas is True. If the entity is not a Cli_For, DirectCast throws.
        Controlador.Detalhe_Cli_For.Desabilita_Buscas = True
        Controlador.Detalhe_Cli_For.Valor_Chave = DirectCast(Entidade_Selecionada, S9_Classe_Dados.Cli_For).Codigo
        Controlador.Detalhe_Cli_For.Valor_Salvar = DirectCast(Entidade_Selecionada, S9_Classe_Dados.Cli_For).Ordem
        Controlador.Detalhe_Cli_For.Valor_Detalhe = DirectCast(Entidade_Selecionada, S9_Classe_Dados.Cli_For).Nome
        Controlador.Detalhe_Cli_For.Desabilita_Buscas = False

        ' Focus moves on to the account plan field, or to B_Limpar when that field is disabled.
        If Plano_Contas3_Fornecedor.IsEnabled Then
            Plano_Contas3_Fornecedor.Focus()
        Else
            B_Limpar.Focus()
        End If
    End Sub
#End Region

#Region "Plano"
    Private Sub Plano_Contas3_Fornecedor_Clicou_Lupa(ByVal sender As Object, ByVal e As Clicou_LupaEventArgs) _
        Handles Plano_Contas3_Fornecedor.Clicou_Lupa


        ' The three arrays are parallel: field name, column header and width. For example,
        ' "nome_plano_contas2" is shown as "Plano de Contas 2" at width 170. The fourth argument
        ' here is Centro_Custo_Fornecedor. The branch and cost-centre lookups pass
        ' Cliente_Fornecedor_Codigo and Descricao_Txt in that position.
        Controlador.Detalhe_Plano_Contas3.Selecionar(Tela_Raiz,
                                                     Tela_Em_Si,
                                                     "Planos de Contas Nível 3 - Busca",
                                                     Centro_Custo_Fornecedor,
                                                     Nothing,
                                                     Plano_Contas3_Fornecedor.Text,
                                                     Nothing,
                                                     Nothing,
                                                     {"Codigo", "Nome", "nome_plano_contas2"},
                                                     "",
                                                     {"Código", "Nome", "Plano de Contas 2"},
                                                     {105, 170, 170},
                                                     New Thickness(200, 70, 200, 70),
                                                     Plano_Contas3_Fornecedor,
                                                     False,
                                                     True)
    End Sub
#End Region

#Region "Filial"
    Private Sub Filial_Fluxo_Caixa_Codigo_Clicou_Lupa(ByVal sender As Object, ByVal e As Clicou_LupaEventArgs) _
        Handles Filial.Clicou_Lupa

        ' Lookup for the branch; the typed text seeds the search, and Acao_Obter_Foco names the
        ' Filial box itself.
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz,
                                              Tela_Em_Si,
                                              "Filiais - Busca",
                                              Cliente_Fornecedor_Codigo,
                                              Texto_Inicial:=Filial.Text,
                                              Margem_Tela_Selecao:=
                                                  New Thickness(200, 70, 200, 70),
                                              Acao_Obter_Foco:=Filial)
    End Sub
#End Region

#Region "Centro de Custo"
    Private Sub Centro_Custo_Fornecedor_Clicou_Lupa(ByVal sender As Object, ByVal e As Clicou_LupaEventArgs) _
        Handles Centro_Custo_Fornecedor.Clicou_Lupa

        ' Same pattern for the cost centre, with the typed text as the initial search and
        ' Descricao_Txt in the fourth position.
        Controlador.Detalhe_Centro_De_Custo.Selecionar(Tela_Raiz,
                                                       Tela_Em_Si,
                                                       "Centros de Custos - Busca",
                                                       Descricao_Txt,
                                                       Texto_Inicial:=Centro_Custo_Fornecedor.Text,
                                                       Margem_Tela_Selecao:=
                                                           New Thickness(200, 70, 200, 70),
                                                       Acao_Obter_Foco:=Centro_Custo_Fornecedor)
    End Sub
#End Region

#Region "KeyDown"
    Private Sub Tela_Geracao_Contas_Pagar_v2_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) _
        Handles Me.KeyDown
        ' The key is marked handled up front and released only in Case Else, so unlisted keys keep
        ' routing normally. Each shortcut first checks its button's IsEnabled, so a key never does
        ' what the disabled button could not.
        e.Handled = True

        Select Case e.Key
            Case Key.F1
                S9_Utilitarios_Dados.Arquivos_Ajuda.Abrir_Ajuda(Me.Tela_Enum)

            Case Key.F2
                If B_Gravar.IsEnabled Then B_Gravar.Gravar()

            Case Key.F5
                ' F5 goes through the same handler as the button, so the unsaved-installments
                ' confirmation still applies.
                If B_Limpar.IsEnabled Then B_Limpar_Click()

            Case Key.Escape
                If Botoes_Controle_Tela.IsEnabled Then Botoes_Controle_Tela.Fechar()

            Case Else
                e.Handled = False

        End Select
    End Sub
#End Region

#Region "Loaded"
    Private Sub Tela_Geracao_Contas_Pagar_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) _
        Handles Me.Loaded
        ' A Static local in an instance method keeps its value per instance. If Loaded fires again
        ' when the screen is re-attached, the checkers are not re-wired and focus is not reset.
        Static _loadedOnce As Boolean
        If _loadedOnce Then Return
        _loadedOnce = True

        ' Each checker gets its container before Start is called.
        _DChecker.Container = Me.Parcelas_Geradas
        _DChecker.Start()

        _DChecker_Parcelas_Geradas.Container = Me.Gerar_Contas
        _DChecker_Parcelas_Geradas.Start()

        Filial.Focus()
    End Sub
#End Region

#Region "Gravacao"

    ''' <summary>The click and F2 write the installments listed; the button shows it saved only when they were written.</summary>
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        e.Ocorreu_Erro = Not Controlador.Gravar_Lista()
    End Sub

    Private Sub B_Apagar_Parcela_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) _
        Handles B_Apagar_Parcela.Click

        ' With nothing selected, only a notice is shown and nothing is removed.
        If DataGrid_Resultados.SelectedItems.Count = 0 Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Selecione ao menos uma linha para remover.", Botao_Foco:=B_Apagar_Parcela)
            Exit Sub
        End If

        Dim Quer_Apagar As String = Dialogo_Modal.Mostrar("Atenção",
                                                          "Deseja realmente remover a(s) conta(s) selecionada(s)?",
                                                          B_Apagar_Parcela,
                                                          Botoes:={"Sim", "Não"},
                                                          Estilo_Botoes:={"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                                          Botao_Padrao:="Não")

        ' Only an explicit "Não" aborts; any other returned text proceeds with the removal.
        If Quer_Apagar = "Não" Then Exit Sub

        ' Each selected row is cast to Financeiro_Contas and copied into a list before the
        ' controller removes items. Removal therefore does not enumerate SelectedItems while the
        ' grid is updating.
        Dim lista_remover = (From Conta In DataGrid_Resultados.SelectedItems
                             Select DirectCast(Conta, S9_Classe_Dados.Financeiro_Contas)).ToList

        Controlador.Remove_Itens_Lista(lista_remover)
    End Sub

    Private Sub B_Limpar_Click() Handles B_Limpar.Click

        ' The confirmation appears only while Gerar_Contas has unsaved changes; otherwise clearing
        ' proceeds at once.
        If _DChecker_Parcelas_Geradas.IsDirty Then
            Dim msgboxResult = Dialogo_Modal.Mostrar("Atenção",
                                                     "Existem parcelas não geradas. Deseja sair assim mesmo?",
                                                     B_Apagar_Parcela,
                                                     Botoes:={"Sim", "Não"},
                                                     Estilo_Botoes:={"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                                     Botao_Padrao:="Não")

            If msgboxResult = "Não" Then Exit Sub
        End If

        Controlador.Limpa_Campos()
        Funcoes.Limpa_Mensagens_Erro(Me)
        Filial.Focus()

        ' Both checkers are restarted after Limpa_Campos, so they run again over the cleared
        ' fields.
        _DChecker.Start()
        _DChecker_Parcelas_Geradas.Start()
    End Sub

#Region "Botao Novo Fornecedor"

    Private Sub B_Novo_Fornecedor_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) _
        Handles B_Novo_Fornecedor.Click
        ' The current user's Ordem is checked for write permission on "Cli_For"; without it the
        ' registration screen never opens.
        If Not Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem,
                                                           "Cli_For",
                                                           Seguranca.Classe_Segurancas.Tipo_Funcao.Gravar,
                                                           B_Novo_Fornecedor) Then
            Exit Sub
        End If

        Dim _Tela_Cliente As Tela_Cli_For
        _Tela_Cliente = New Tela_Cli_For

        AddHandler _Tela_Cliente.Gravou_Cli_For,
            Sub(Cliente_Fornecedor As S9_Classe_Dados.Cli_For)
            End Sub

        ' When the registration screen closes, focus returns to the supplier code box.
        AddHandler _Tela_Cliente.Fechou_Tela,
            Sub()
                Cliente_Fornecedor_Codigo.Focus()
            End Sub

        _Tela_Cliente.Exibir_Sem_Tela_Busca(Tela_Raiz,
                                            Tela_Em_Si,
                                            Menu_Pai:=Menu_Pai)
    End Sub
#End Region

#Region "Ajuda - Valor das Parcelas"

    Private Sub B_Ajuda_Valor_Gerar_Conta_MouseUp(ByVal sender As Object, ByVal e As Input.MouseButtonEventArgs) _
        Handles B_Ajuda_Valor_Gerar_Conta.MouseUp
        ' A Static local holds the popup between clicks. A new one is built only when none exists
        ' or the previous one is closed, so clicking while it is open does nothing.
        Static _helpPopup As Ajuda_Valor_Gerar_Conta

        If _helpPopup Is Nothing OrElse _helpPopup.Situacao = JaltaRioPopup_Situacao.Fechado Then

            _helpPopup = New Ajuda_Valor_Gerar_Conta
            _helpPopup.Mostrar(Me, B_Ajuda_Valor_Gerar_Conta)
        End If
    End Sub
#End Region

    Private Sub Botoes_Controle_Tela_Antes_Fechar(ByVal sender As Object, ByVal e As ControleTelaEventArgs) _
        Handles Botoes_Controle_Tela.Antes_Fechar
        ' Same prompt as in B_Limpar_Click; answering "Não" sets Cancelar so the screen stays
        ' open.
        If _DChecker_Parcelas_Geradas.IsDirty Then

            Dim msgboxResult = Dialogo_Modal.Mostrar("Atenção",
                                                     "Existem parcelas não geradas. Deseja sair assim mesmo?",
                                                     B_Apagar_Parcela,
                                                     Botoes:={"Sim", "Não"},
                                                     Estilo_Botoes:={"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                                     Botao_Padrao:="Não")

            If msgboxResult = "Não" Then
                e.Cancelar = True
                Exit Sub
            End If
        End If
    End Sub

    Private Sub _DC_DirtyChanged(ByVal sender As System.Windows.DependencyObject,
                                 ByVal e As S9_DirtyChecker.DirtyChangedEventArgs) _
        Handles _DChecker.DirtyChanged
        ' B_Gravar is enabled exactly while the Parcelas_Geradas container reports changes.
        B_Gravar.IsEnabled = e.Dirty
    End Sub

    Private Sub _DChecker_Parcelas_Geradas_DirtyChanged(ByVal sender As System.Windows.DependencyObject,
                                                        ByVal e As S9_DirtyChecker.DirtyChangedEventArgs) _
        Handles _DChecker_Parcelas_Geradas.DirtyChanged
        ' Adicionar_Nova_Parcela follows the dirty state of the Gerar_Contas container.
        Adicionar_Nova_Parcela.IsEnabled = e.Dirty
    End Sub

#End Region

End Class
