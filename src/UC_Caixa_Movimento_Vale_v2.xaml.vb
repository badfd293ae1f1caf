' Drives the voucher tab of the cash movement screen: lookup buttons open search dialogs for
' branch, cash box, clients, suppliers, level-3 account plans and cost centres, and their results
' land in the detail objects of the parent screen's voucher controller. Launching an entry calls
' that controller to add a row to the accounts grid and keeps any pinned supplier, plan, cost
' centre and competence values across the launch. The pinned values are saved, the row is added,
' and the values are written back, in that order. Removal, sorting, permission checks on the
' action combo and clearing of warnings finish the tab's behaviour.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Funcoes
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Utilitarios_Dados
Imports S9_Excecao

Partial Public Class UC_Caixa_Movimento_Vale_v2

#Region "Variáveis"
    ''' <summary>
    ''' Pinned supplier held across a launch: Ordem mirrors the detail's Valor_Salvar, Codigo its
    ''' Valor_Chave, Nome its Valor_Detalhe, the same mapping the search result handler uses.
    ''' </summary>
    Private _Ordem_Fornecedor_Pinado As Integer
    Private _Codigo_Fornecedor_Pinado As Integer
    Private _Nome_Fornecedor_Pinado As String

    ''' <summary>
    ''' Pinned level-3 account plan, stored with the same Valor_Salvar, Valor_Chave and
    ''' Valor_Detalhe mapping as the supplier fields.
    ''' </summary>
    Private _Ordem_Plano3_Pinado As Integer
    Private _Codigo_Plano3_Pinado As Integer
    Private _Nome_Plano3_Pinado As String

    ''' <summary>
    ''' Pinned cost centre, stored with the same three-value mapping as the supplier and plan
    ''' fields.
    ''' </summary>
    Private _Ordem_Centro_Custo_Pinado As Integer
    Private _Codigo_Centro_Custo_Pinado As Integer
    Private _Nome_Centro_Custo_Pinado As String

    ''' <summary>
    ''' Nullable so that a competence field with no selected date is saved and restored as empty and
    ''' not as a default date.
    ''' </summary>
    Private _Data_Competencia_Pinado As Date?
#End Region

#Region "Propriedades"
    ''' <summary>
    ''' The parent screen is found by walking up the visual tree. Every handler here reaches the
    ''' voucher controller through this property. The Static local is per instance, and it is cached
    ''' only once the lookup returns something, so a call made before the control is in the tree
    ''' returns Nothing and the lookup runs again next time.
    ''' </summary>
    Public ReadOnly Property Tela_Pai As Tela_Caixa_Movimento_v2
        Get
            Static _Tela_Pai As Tela_Caixa_Movimento_v2 = Nothing

            If _Tela_Pai Is Nothing Then
                ' Walks up from this control to the nearest ancestor of type
                ' Tela_Caixa_Movimento_v2.
                _Tela_Pai = (Arvore_Visual.Localiza_Visual_Parent(Of Tela_Caixa_Movimento_v2)(Me, Nothing))
            End If

            Return _Tela_Pai
        End Get
    End Property

    ''' <summary>
    ''' Declared WithEvents so the Terminou_Pesquisa handler below follows whichever instance is
    ''' assigned here. Each search replaces the instance, and the handler then moves to the new one.
    ''' </summary>
    WithEvents _Pesquisa_Fornecedor_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
#End Region


#Region "Métodos"
    ''' <summary>
    ''' Copies the current values of every pinned field into the private fields, before the launch
    ''' changes the detail objects. Unpinned fields are left holding whatever they held before.
    ''' CType of a Nothing value to Integer yields 0.
    ''' </summary>
    Private Sub Guarda_Dados_Pinados()
        If Label_Fornecedor.Pinado Then
            _Ordem_Fornecedor_Pinado = CType(Tela_Pai.Controlador.Controlador_Aba_Vale.Controlador_Financeiro_Conta.Detalhe_Cli_For.Valor_Salvar, Integer)
            _Codigo_Fornecedor_Pinado = CType(Tela_Pai.Controlador.Controlador_Aba_Vale.Controlador_Financeiro_Conta.Detalhe_Cli_For.Valor_Chave, Integer)
            _Nome_Fornecedor_Pinado = CType(Tela_Pai.Controlador.Controlador_Aba_Vale.Controlador_Financeiro_Conta.Detalhe_Cli_For.Valor_Detalhe, String)
        End If

        ' The plan is read from the same Detalhe_Plano_Contas3 that every plan lookup on this tab
        ' writes into, so whichever plan field was filled last is the one saved.
        If Label_Plano3.Pinado Then
            _Ordem_Plano3_Pinado = CType(Tela_Pai.Controlador.Controlador_Aba_Vale.Controlador_Financeiro_Conta.Detalhe_Plano_Contas3.Valor_Salvar, Integer)
            _Codigo_Plano3_Pinado = CType(Tela_Pai.Controlador.Controlador_Aba_Vale.Controlador_Financeiro_Conta.Detalhe_Plano_Contas3.Valor_Chave, Integer)
            _Nome_Plano3_Pinado = CType(Tela_Pai.Controlador.Controlador_Aba_Vale.Controlador_Financeiro_Conta.Detalhe_Plano_Contas3.Valor_Detalhe, String)
        End If

        If Label_Centro_Custo.Pinado Then
            _Ordem_Centro_Custo_Pinado = CType(Tela_Pai.Controlador.Controlador_Aba_Vale.Controlador_Financeiro_Conta.Detalhe_Centro_De_Custo.Valor_Salvar, Integer)
            _Codigo_Centro_Custo_Pinado = CType(Tela_Pai.Controlador.Controlador_Aba_Vale.Controlador_Financeiro_Conta.Detalhe_Centro_De_Custo.Valor_Chave, Integer)
            _Nome_Centro_Custo_Pinado = CType(Tela_Pai.Controlador.Controlador_Aba_Vale.Controlador_Financeiro_Conta.Detalhe_Centro_De_Custo.Valor_Detalhe, String)
        End If

        ' Competence is read from the control itself, not from a controller detail.
        If Label_Competencia.Pinado Then
            _Data_Competencia_Pinado = Me.Competencia_Lancamento.Data_Selecionada
        End If
    End Sub

    ''' <summary>
    ''' Inverse of Guarda_Dados_Pinados: writes the saved values back only for fields still pinned,
    ''' so it must run after Guarda_Dados_Pinados and after the grid has been updated.
    ''' </summary>
    Private Sub Retorna_Dados_Pinados()
        If Label_Fornecedor.Pinado Then
            ' Desabilita_Buscas is raised before the three writes and cleared after them, the same
            ' pattern the search result handler uses when it fills this detail.
            Tela_Pai.Controlador.Controlador_Aba_Vale.Controlador_Financeiro_Conta.Detalhe_Cli_For.Desabilita_Buscas = True
            Tela_Pai.Controlador.Controlador_Aba_Vale.Controlador_Financeiro_Conta.Detalhe_Cli_For.Valor_Salvar = _Ordem_Fornecedor_Pinado
            Tela_Pai.Controlador.Controlador_Aba_Vale.Controlador_Financeiro_Conta.Detalhe_Cli_For.Valor_Chave = _Codigo_Fornecedor_Pinado
            Tela_Pai.Controlador.Controlador_Aba_Vale.Controlador_Financeiro_Conta.Detalhe_Cli_For.Valor_Detalhe = _Nome_Fornecedor_Pinado
            Tela_Pai.Controlador.Controlador_Aba_Vale.Controlador_Financeiro_Conta.Detalhe_Cli_For.Desabilita_Buscas = False
        End If

        If Label_Plano3.Pinado Then
            Tela_Pai.Controlador.Controlador_Aba_Vale.Controlador_Financeiro_Conta.Detalhe_Plano_Contas3.Desabilita_Buscas = True
            Tela_Pai.Controlador.Controlador_Aba_Vale.Controlador_Financeiro_Conta.Detalhe_Plano_Contas3.Valor_Salvar = _Ordem_Plano3_Pinado
            Tela_Pai.Controlador.Controlador_Aba_Vale.Controlador_Financeiro_Conta.Detalhe_Plano_Contas3.Valor_Chave = _Codigo_Plano3_Pinado
            Tela_Pai.Controlador.Controlador_Aba_Vale.Controlador_Financeiro_Conta.Detalhe_Plano_Contas3.Valor_Detalhe = _Nome_Plano3_Pinado
            Tela_Pai.Controlador.Controlador_Aba_Vale.Controlador_Financeiro_Conta.Detalhe_Plano_Contas3.Desabilita_Buscas = False
        End If

        If Label_Centro_Custo.Pinado Then
            Tela_Pai.Controlador.Controlador_Aba_Vale.Controlador_Financeiro_Conta.Detalhe_Centro_De_Custo.Desabilita_Buscas = True
            Tela_Pai.Controlador.Controlador_Aba_Vale.Controlador_Financeiro_Conta.Detalhe_Centro_De_Custo.Valor_Salvar = _Ordem_Centro_Custo_Pinado
            Tela_Pai.Controlador.Controlador_Aba_Vale.Controlador_Financeiro_Conta.Detalhe_Centro_De_Custo.Valor_Chave = _Codigo_Centro_Custo_Pinado
            Tela_Pai.Controlador.Controlador_Aba_Vale.Controlador_Financeiro_Conta.Detalhe_Centro_De_Custo.Valor_Detalhe = _Nome_Centro_Custo_Pinado
            Tela_Pai.Controlador.Controlador_Aba_Vale.Controlador_Financeiro_Conta.Detalhe_Centro_De_Custo.Desabilita_Buscas = False
        End If

        If Label_Competencia.Pinado Then
            ' Restores Nothing as well when no date had been selected at save time.
            Competencia_Lancamento.Data_Selecionada = _Data_Competencia_Pinado
        End If
    End Sub
#End Region

#Region "Eventos do Form"

    ''' <summary>
    ''' Opens the help popup for the withdrawal options. A new popup is created only when none
    ''' exists yet or the previous one is closed, so repeated clicks while it is open do nothing.
    ''' </summary>
    Private Sub B_Ajuda_Opcoes_Retirada_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Opcoes_Retirada_Vale.MouseUp
        Static pAjuda_Opcoes_Retirada As Ajuda_Opcoes_Retirada_Vale

        If pAjuda_Opcoes_Retirada Is Nothing OrElse pAjuda_Opcoes_Retirada.Situacao = JaltaRioPopup_Situacao.Fechado Then
            pAjuda_Opcoes_Retirada = New Ajuda_Opcoes_Retirada_Vale
            pAjuda_Opcoes_Retirada.Mostrar(Me, Me.B_Ajuda_Opcoes_Retirada_Vale, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Searches branches starting from the typed text. On success focus moves on to the cash box
    ''' field, and the search returns to the branch field when cancelled.
    ''' </summary>
    Private Sub Filial_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Filial.Clicou_Lupa
        Tela_Pai.Controlador.Controlador_Aba_Vale.Detalhe_Filial.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Filiais - Busca", Caixa, Nothing, Filial.Text, Nothing, Nothing, Nothing, "", New String() {"Nome", "Código"},
                                                                         Nothing, New Thickness(200, 70, 200, 70), Filial, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")
    End Sub

    ''' <summary>
    ''' Cash box search needs a branch first. A Valor_Salvar of Nothing or 0 both count as "no
    ''' branch", show an error on Filial and stop before any search opens.
    ''' </summary>
    Private Sub Caixa_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Caixa.Clicou_Lupa

        If Tela_Pai.Controlador.Controlador_Aba_Vale.Detalhe_Filial.Valor_Salvar Is Nothing OrElse Tela_Pai.Controlador.Controlador_Aba_Vale.Detalhe_Filial.Valor_Salvar = 0 Then
            Filial.Mensagem_Erro = "O campo 'Filial' deve ser preenchido."
            Call Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", Filial.Mensagem_Erro, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, Nothing, Filial, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Tela_Pai.Controlador.Controlador_Aba_Vale.Detalhe_Caixa.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Caixas - Busca", Descricao_Transf_Caixa, Nothing, Caixa.Text, Nothing, Nothing, Nothing, "", New String() {"Nome", "Código"},
                                                               Nothing, New Thickness(200, 70, 200, 70), Caixa, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")
    End Sub

    ''' <summary>
    ''' Client side plan search: the predicate keeps only plans whose Rec_Desp is "R". For example,
    ''' a plan with Rec_Desp = "D" is not offered here but is offered by the supplier lookup below.
    ''' </summary>
    Private Sub Plano_Contas3_Cliente_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Plano_Contas3_Cliente.Clicou_Lupa
        Tela_Pai.Controlador.Controlador_Aba_Vale.Controlador_Financeiro_Conta.Detalhe_Plano_Contas3.Selecionar(Tela_Pai.Tela_Raiz,
                                                                                         Tela_Pai.Tela_Em_Si,
                                                                                         "Planos de Contas Nível 3 - Busca",
                                                                                         Descricao_Plano_Contas3_Cliente,
                                                                                         Nothing,
                                                                                         Plano_Contas3_Cliente.Text,
                                                                                         Function(A As Plano_Contas3) (A.Rec_Desp = "R"),
                                                                                         Nothing, Nothing,
                                                                                         "", New String() {"Nome", "Código"},
                                                                                         Nothing, New Thickness(200, 70, 200, 70),
                                                                                         Plano_Contas3_Cliente, False, False,
                                                                                         Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")
    End Sub

    ''' <summary>
    ''' Supplier side plan search: same dialog and target detail as the client version, but filtered
    ''' to Rec_Desp = "D", and focus returns to the supplier plan fields.
    ''' </summary>
    Private Sub Plano_Contas3_Fornecedor_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Plano_Contas3_Fornecedor.Clicou_Lupa
        Tela_Pai.Controlador.Controlador_Aba_Vale.Controlador_Financeiro_Conta.Detalhe_Plano_Contas3.Selecionar(Tela_Pai.Tela_Raiz,
                                                                                         Tela_Pai.Tela_Em_Si,
                                                                                         "Planos de Contas Nível 3 - Busca",
                                                                                         Descricao_Plano_Contas3_Fornecedor,
                                                                                         Nothing,
                                                                                         Plano_Contas3_Fornecedor.Text,
                                                                                         Function(A As Plano_Contas3) (A.Rec_Desp = "D"),
                                                                                         Nothing, Nothing,
                                                                                         "", New String() {"Nome", "Código"},
                                                                                         Nothing, New Thickness(200, 70, 200, 70),
                                                                                         Plano_Contas3_Fornecedor, False, False,
                                                                                         Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")

    End Sub

    ''' <summary>
    ''' Entry-line plan search, filtered to Rec_Desp = "D" like the supplier lookup; on success
    ''' focus moves to the entry description.
    ''' </summary>
    Private Sub Plano_Contas3_Lancamento_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Plano_Contas3_Lancamento.Clicou_Lupa
        Tela_Pai.Controlador.Controlador_Aba_Vale.Controlador_Financeiro_Conta.Detalhe_Plano_Contas3.Selecionar(Tela_Pai.Tela_Raiz,
                                                                                         Tela_Pai.Tela_Em_Si,
                                                                                         "Planos de Contas Nível 3 - Busca",
                                                                                         Descricao_Plano_Contas3_Lancamento,
                                                                                         Nothing,
                                                                                         Plano_Contas3_Lancamento.Text,
                                                                                         Function(A As Plano_Contas3) (A.Rec_Desp = "D"),
                                                                                         Nothing, Nothing,
                                                                                         "", New String() {"Nome", "Código"},
                                                                                         Nothing, New Thickness(200, 70, 200, 70),
                                                                                         Plano_Contas3_Lancamento, False, False,
                                                                                         Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")

    End Sub

    ''' <summary>
    ''' Passes False so the shared search is set up for clients; after a selection focus goes to the
    ''' client plan field.
    ''' </summary>
    Private Sub Cliente_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Cliente.Clicou_Lupa

        Call Prepara_Fornecedor_Cliente(Plano_Contas3_Cliente, Cliente.Text, Cliente, False)

    End Sub

    ''' <summary>
    ''' Uses the default Fornecedor = True, so the search is titled "Fornecedores - Busca" and
    ''' filtered to suppliers.
    ''' </summary>
    Private Sub Fornecedor_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Fornecedor.Clicou_Lupa

        Call Prepara_Fornecedor_Cliente(Plano_Contas3_Fornecedor, Fornecedor.Text, Fornecedor)

    End Sub

    ''' <summary>
    ''' Supplier lookup for the entry line; a successful pick moves focus to the entry plan field.
    ''' </summary>
    Private Sub Fornecedor_Lancamento_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Fornecedor_Lancamento.Clicou_Lupa

        Call Prepara_Fornecedor_Cliente(Plano_Contas3_Lancamento, Fornecedor_Lancamento.Text, Fornecedor_Lancamento)

    End Sub

    ''' <summary>
    ''' Builds a new client/supplier search dialog each call and opens it. Fornecedor selects both
    ''' the title and the type filter: True gives "Fornecedores - Busca" with only Tipo_Fornecedor
    ''' set, and False gives "Clientes - Busca" with only Tipo_Cliente set. The chosen record comes
    ''' back through Terminou_Pesquisa.
    ''' </summary>
    Private Sub Prepara_Fornecedor_Cliente(Retorno_Foco As Control, Texto_Inicial As String, Retorno_Foco_Cancelamento As Control, Optional Fornecedor As Boolean = True)
        Dim pCli_For As Classe_Cli_For
        Dim pConfiguracoes_Filtros As Classe_Configuracoes_Filtros_Cli_For
        Dim pPadding As Thickness

        ' The description passed here embeds Fornecedor.ToString(), so it reads "True" or "False"
        ' inside the parentheses.
        pCli_For = New Classe_Cli_For(False, True, "Movimentação do Caixa (" & Fornecedor.ToString() & ")")

        ' Three layout names are offered (simple, medium, complete), and the dialog's
        ' Layout_Inicial is later compared against the complete one.
        Me._Pesquisa_Fornecedor_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)(IIf(Fornecedor, "Fornecedores", "Clientes") & " - Busca", New String() {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                                                                                                                                                "Estilo_Expander_Busca_Financeiro", "Estilo_Borda_Externa_Financeiro",
                                                                                                                                                "Nome", New CustomerSupplierSearchFilterView(),
                                                                                                                                                Nothing, Nothing, False, False,
                                                                                                                                                Nothing, "", "Últimos Acessados",
                                                                                                                                                Nothing, True, Nothing, False,
                                                                                                                                                Ambiente.Versao_Shop.Financeiro, pCli_For, Nothing,
                                                                                                                                                Nothing, "", Nothing)


        ' Any template change turns photo search on for this instance, whatever its starting
        ' value.
        AddHandler _Pesquisa_Fornecedor_Cliente.Alterou_Template, Sub()
                                                                      Me._Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = True
                                                                  End Sub


        ' Photo search starts on only when the dialog opens in the complete layout. For example,
        ' an initial layout of Busca_Simples_CliFor leaves it False until the template changes.
        Me._Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = (Me._Pesquisa_Fornecedor_Cliente.Layout_Inicial = "Busca_Completa_CliFor")

        ' The filter defaults are applied only while the filter controller reports it is not
        ' configured, and the flag is set at the end. A filter that is already configured keeps
        ' its current settings.
        If Not Me._Pesquisa_Fornecedor_Cliente.Controlador.Controlador_Filtro.Configurado Then
            pConfiguracoes_Filtros = _Pesquisa_Fornecedor_Cliente.Controlador.Controlador_Filtro

            ' The properties are cleared first, so only the values set below take effect; every
            ' type flag except the client or supplier one is turned off.
            pConfiguracoes_Filtros.Limpar_Propriedades()
            pConfiguracoes_Filtros.Tipo_Cliente = Not Fornecedor
            pConfiguracoes_Filtros.Tipo_Comissionado = False
            pConfiguracoes_Filtros.Tipo_Outros = False
            pConfiguracoes_Filtros.Tipo_Revendedor = False
            pConfiguracoes_Filtros.Tipo_Fornecedor = Fornecedor
            pConfiguracoes_Filtros.Tipo_Funcionario = False
            pConfiguracoes_Filtros.Ativo = True
            ' Page size and match-anywhere search are set here together with the type flags; Ativo
            ' limits results to active records.
            pConfiguracoes_Filtros.Registros_Pagina = 3
            pConfiguracoes_Filtros.Buscar_Apenas_Pelo_Inicio = False

            ' Unless LanreTor_S is set, the filter type is the Email code.
            If Not Ambiente.Clientes.LanreTor_S Then
                pConfiguracoes_Filtros.Tipo_Filtro = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Cli_For_Tipo_Filtro.Email))
            End If

            ' Only drops the local reference; the controller keeps the configured filter object.
            pConfiguracoes_Filtros = Nothing
            Me._Pesquisa_Fornecedor_Cliente.Controlador.Controlador_Filtro.Configurado = True
        End If

        ' The dialog is sized to at least the current size of this tab.
        Me._Pesquisa_Fornecedor_Cliente.MinHeight = Me.ActualHeight
        Me._Pesquisa_Fornecedor_Cliente.MinWidth = Me.ActualWidth

        pPadding = New Thickness(30, 25, 30, 25)

        ' Retorno_Foco receives focus after a selection and Retorno_Foco_Cancelamento after a
        ' cancel. The typed text seeds the search.
        Call Me._Pesquisa_Fornecedor_Cliente.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Retorno_Foco, Texto_Inicial, pPadding, Retorno_Foco_Cancelamento, False, Tela_Pai.Botoes_Controle_Tela.Mostrar_Chanfro, True, True, True)

    End Sub

    ''' <summary>
    ''' Shared result handler for all three client/supplier lookups. Whichever field started the
    ''' search, the choice is written into Detalhe_Cli_For. A cancelled search leaves the detail
    ''' unchanged.
    ''' </summary>
    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor_Cliente.Terminou_Pesquisa

        If Cancelado Then
            Exit Sub
        End If

        Tela_Pai.Controlador.Controlador_Aba_Vale.Controlador_Financeiro_Conta.Detalhe_Cli_For.Desabilita_Buscas = True
        ' Codigo goes to Valor_Chave, Ordem to Valor_Salvar and Nome to Valor_Detalhe, the mapping
        ' the pin fields assume when saving and restoring.
        Tela_Pai.Controlador.Controlador_Aba_Vale.Controlador_Financeiro_Conta.Detalhe_Cli_For.Valor_Chave = Entidade_Selecionada.Codigo
        Tela_Pai.Controlador.Controlador_Aba_Vale.Controlador_Financeiro_Conta.Detalhe_Cli_For.Valor_Salvar = Entidade_Selecionada.Ordem
        Tela_Pai.Controlador.Controlador_Aba_Vale.Controlador_Financeiro_Conta.Detalhe_Cli_For.Valor_Detalhe = Entidade_Selecionada.Nome
        Tela_Pai.Controlador.Controlador_Aba_Vale.Controlador_Financeiro_Conta.Detalhe_Cli_For.Desabilita_Buscas = False

    End Sub

    ''' <summary>
    ''' Adds the current entry to the accounts grid. On success it moves focus to the first field
    ''' that is not pinned and returns with no dialog. On failure it marks the offending field and
    ''' shows the error in a dialog that refocuses it when closed.
    ''' </summary>
    Private Sub B_Lancar_Click(sender As Object, e As RoutedEventArgs) Handles B_Lancar.Click
        Dim pControle_Foco As Control = Me.B_Lancar
        Dim pMensagem As String = ""
        Dim pCallBack As Dialogo.CallBack_Opcional

        Try

            ' Both the error and the warning on the launch notice are cleared before validation,
            ' so stale messages do not survive a new attempt.
            Me.Aviso_Lancar.Mensagem_Atencao = ""
            Me.Aviso_Lancar.Mensagem_Erro = ""

            ' Pinned values are saved before the controller adds the row and restored after it, so
            ' pinned fields end up with their pre-launch values whatever the add does to the
            ' details. If the add throws, the restore step is skipped and the catch blocks run.
            Call Guarda_Dados_Pinados()
            Call Tela_Pai.Controlador.Controlador_Aba_Vale.Adiciona_Lista_Contas_Grid()
            Call Retorna_Dados_Pinados()

            ' Runs only after a successful add, so field errors from an earlier failed attempt are
            ' cleared.
            Call Funcoes.Limpa_Mensagens_Erro(Me)

            ' Focus order after a launch: the supplier if not pinned, otherwise the plan if not
            ' pinned, otherwise the description. For example, with only the supplier pinned, focus
            ' goes to Plano_Contas3_Lancamento.
            If Not Label_Fornecedor.Pinado Then

                Me.Fornecedor_Lancamento.Focus()
                Exit Sub

            ElseIf Not Label_Plano3.Pinado Then

                Me.Plano_Contas3_Lancamento.Focus()
                Exit Sub

            Else
                Me.Descricao_Plano_Contas3_Lancamento.Focus()

            End If

            ' Leaving here skips the error dialog below, which only the catch paths reach.
            Exit Sub

        Catch exCampo As Excecoes.Validacao.Campo_Obrigatorio_Branco

            ' The exception's field name picks the control that gets the message and the focus. A
            ' name not listed leaves focus on B_Lancar and only shows the dialog.
            Select Case exCampo.Nome_Campo

                ' Client and supplier errors both point at the one supplier entry field.
                Case "Cliente", "Fornecedor"
                    pControle_Foco = Me.Fornecedor_Lancamento
                    Me.Fornecedor_Lancamento.Mensagem_Erro = exCampo.Message

                Case "Plano 3"
                    pControle_Foco = Me.Plano_Contas3_Lancamento
                    Me.Plano_Contas3_Lancamento.Mensagem_Erro = exCampo.Message

                Case "Descrição"
                    pControle_Foco = Me.Descricao_Plano_Contas3_Lancamento
                    Me.Descricao_Plano_Contas3_Lancamento.Mensagem_Erro = exCampo.Message

                Case "Valor"
                    pControle_Foco = Me.Valor_Conta_Lancamento_Aba_Vale
                    Me.Valor_Conta_Lancamento_Aba_Vale.Mensagem_Erro = exCampo.Message

            End Select

            pMensagem = exCampo.Message

        Catch ex As Exception
            ' Any other failure shows only its message, with focus returning to the launch button.
            pMensagem = ex.Message
        End Try

        ' The callback captures the control chosen above, so focus is restored after the user
        ' dismisses the dialog.
        pCallBack = Sub() pControle_Foco.Focus()

        Call Dialogo.Exibir(Tela_Pai.Tela_Raiz, Me.Tela_Em_Si, "Atenção", pMensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, pCallBack, "", TextAlignment.Center, False, True, False)

    End Sub

    ''' <summary>
    ''' Removes the selected paid accounts after confirmation. With nothing selected it shows a
    ''' notice and stops.
    ''' </summary>
    Private Sub PART_Remover_Click(sender As Object, e As RoutedEventArgs) Handles PART_Remover.Click
        Dim pLista_Contas As ObservableCollection(Of Financeiro_Contas)
        Dim pDialogo As Dialogo

        If Me.DataGrid_Contas_Pagas.SelectedItems.Count = 0 Then

            Call Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Remover", "Selecione ao menos uma conta para remover.",
                                   Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.PART_Remover, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub

        End If

        ' The selection is copied into a new collection before the dialog opens, so the callback
        ' works on the rows selected now, not on whatever is selected when the user answers.
        pLista_Contas = New ObservableCollection(Of Financeiro_Contas)(Me.DataGrid_Contas_Pagas.SelectedItems.Cast(Of Financeiro_Contas))

        ' "Não" is passed as the default button, so an accidental confirm keeps the rows.
        pDialogo = New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Remover", "Deseja realmente remover a(s) conta(s) selecionada(s)?",
                           {"Sim", "Não"},
                           {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                           False, "Não", Tamanhos_Dialogo_Modal.Pequeno, Nothing,
                           Me.PART_Remover, False, "", True, False)

        ' Runs when the dialog closes. Removal happens only for an answer other than "Não".
        AddHandler pDialogo.Dialogo_Concluido, Sub(d, args)

                                                   If d.Botao_Selecionado = "Não" Then
                                                       Exit Sub
                                                   End If

                                                   Tela_Pai.Controlador.Controlador_Aba_Vale.Excluir_Conta_Paga(pLista_Contas)

                                                   ' When the removal empties the account list, focus
                                                   ' is sent to the supplier entry field so a new entry
                                                   ' can start; otherwise the dialog's own return focus
                                                   ' applies.
                                                   If Tela_Pai.Controlador.Controlador_Aba_Vale.Controlador_Financeiro_Conta.Lista.Count = 0 Then
                                                       d.Retorno_Foco = Me.Fornecedor_Lancamento
                                                   End If

                                               End Sub


    End Sub

    ''' <summary>
    ''' Cost centre search for the supplier side. Competencia_Fornecedor is passed as both the
    ''' success and the cancel focus target.
    ''' </summary>
    Private Sub Centro_Custo_Fornecedor_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Centro_Custo_Fornecedor.Clicou_Lupa
        Tela_Pai.Controlador.Controlador_Aba_Vale.Controlador_Financeiro_Conta.Detalhe_Centro_De_Custo.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Centros de Custos - Busca", Competencia_Fornecedor, Nothing, Centro_Custo_Fornecedor.Text, Nothing, Nothing, Nothing, "", New String() {"Nome", "Código"},
                                Nothing, New Thickness(200, 70, 200, 70), Competencia_Fornecedor, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")
    End Sub

    ''' <summary>
    ''' Cost centre search for the entry line; both success and cancel return focus to
    ''' Competencia_Lancamento.
    ''' </summary>
    Private Sub Centro_Custo_Lancamento_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Centro_Custo_Lancamento.Clicou_Lupa
        Tela_Pai.Controlador.Controlador_Aba_Vale.Controlador_Financeiro_Conta.Detalhe_Centro_De_Custo.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Centros de Custos - Busca", Competencia_Lancamento, Nothing, Centro_Custo_Lancamento.Text, Nothing, Nothing, Nothing, "", New String() {"Nome", "Código"},
                                Nothing, New Thickness(200, 70, 200, 70), Competencia_Lancamento, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")
    End Sub

    ''' <summary>
    ''' Pushes the new selection into the controller first, so Opcao_Retirada is read with the new
    ''' value; without UpdateSource the check below could see the previous option.
    ''' </summary>
    Private Sub Combo_Opcao_Retirada_Aba_Dinheiro_SelectionChanged(sender As Object, e As Controls.SelectionChangedEventArgs) Handles Combo_Opcao_Retirada_Aba_Vale.SelectionChanged

        Me.Combo_Opcao_Retirada_Aba_Vale.GetBindingExpression(Selector.SelectedValueProperty).UpdateSource()
        Call Funcoes.Limpa_Mensagens_Erro(Me)

        ' Only the Conta_Recebida and Conta_Paga options start a new account line; any other
        ' option changes nothing further here.
        If {Enumerador.Financeiro.Opcoes_Informacoes_Dinheiro_Vale_Debito.Conta_Recebida, Enumerador.Financeiro.Opcoes_Informacoes_Dinheiro_Vale_Debito.Conta_Paga}.Contains(Tela_Pai.Controlador.Controlador_Aba_Vale.Opcao_Retirada) Then
            Tela_Pai.Controlador.Controlador_Aba_Vale.Controlador_Financeiro_Conta.Nova_Linha()
        End If

    End Sub

    ''' <summary>
    ''' Row button handler: opens the information screen for the client/supplier of the clicked
    ''' account row, keyed by its Ordem_Cli_For.
    ''' </summary>
    Private Sub JaltaRioDataGridColuna_Botao_Botao_Clicado(Sender As Object, e As Botao_Clicado_EventArgs)
        Dim pConta As Financeiro_Contas
        Dim pControle As Tela_Informacoes

        pConta = DirectCast(e.Item, Financeiro_Contas)

        pControle = New Tela_Informacoes(pConta.Ordem_Cli_For, Sender, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro)

        Call Modulo_Animacoes.Exibir_Tela(pControle, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 200, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    ''' <summary>
    ''' Enforces permissions on the chosen action. Credito needs FIN_MOVIMENTO_CAIXA_VALE_AD and
    ''' Debito needs FIN_MOVIMENTO_CAIXA_VALE_RM. Without the permission the action is reset to
    ''' Nenhum and a notice is shown that returns focus to the combo.
    ''' </summary>
    Private Sub Combo_Acao_Aba_Vale_SelectionChanged(sender As Object, e As Controls.SelectionChangedEventArgs) Handles Combo_Acao_Aba_Vale.SelectionChanged

        Me.Combo_Acao_Aba_Vale.GetBindingExpression(Selector.SelectedValueProperty).UpdateTarget()
        Call Funcoes.Limpa_Mensagens_Erro(Me)

        ' Nenhum needs no permission, so resetting to it cannot trigger either branch again.
        If Tela_Pai.Controlador.Controlador_Aba_Vale.Acao = Enumerador.Financeiro.Credito_Debito.Credito AndAlso Not Tela_Pai.Controlador.Permissoes.FIN_MOVIMENTO_CAIXA_VALE_AD Then
            Tela_Pai.Controlador.Controlador_Aba_Vale.Acao = Enumerador.Financeiro.Credito_Debito.Nenhum
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Este usuário não possui permissão para adicionar vale.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, Nothing, Combo_Acao_Aba_Vale, Nothing, "", TextAlignment.Center, False, True, False)
        ElseIf Tela_Pai.Controlador.Controlador_Aba_Vale.Acao = Enumerador.Financeiro.Credito_Debito.Debito AndAlso Not Tela_Pai.Controlador.Permissoes.FIN_MOVIMENTO_CAIXA_VALE_RM Then

            Tela_Pai.Controlador.Controlador_Aba_Vale.Acao = Enumerador.Financeiro.Credito_Debito.Nenhum
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Este usuário não possui permissão para remover vale.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, Nothing, Combo_Acao_Aba_Vale, Nothing, "", TextAlignment.Center, False, True, False)

        End If

    End Sub

    ''' <summary>
    ''' Keeps each template column's highlight in step with the field being sorted. For example,
    ''' sorting "Plano 3" by Codigo_Plano_Contas3 switches to the code-highlight template, and any
    ''' other sort path on that column switches to the name-highlight template.
    ''' </summary>
    Private Sub DataGrid_Contas_Pagas_Alterou_Ordenacao(coluna As Object, e As Alterou_OrdenacaoEventArgs) Handles DataGrid_Contas_Pagas.Alterou_Ordenacao

        ' Only template columns can have their CellTemplate swapped; other column types are
        ' ignored.
        If TypeOf e.Coluna Is JaltaRioDataGridColuna_Template Then

            Dim pColuna As JaltaRioDataGridColuna_Template = CType(e.Coluna, JaltaRioDataGridColuna_Template)

            ' Columns are matched by their header text, so renaming a header in XAML stops this
            ' swap for that column.
            If e.Coluna.Header = "Plano 3" Then

                If e.SortMemberPath = "Codigo_Plano_Contas3" Then
                    pColuna.CellTemplate = CType(Me.FindResource("Template_Plano_Contas3_Destaque_Codigo"), DataTemplate)
                Else
                    pColuna.CellTemplate = CType(Me.FindResource("Template_Plano_Contas3_Destaque_Nome"), DataTemplate)
                End If

            ElseIf e.Coluna.Header = "C. Custo" Then

                If e.SortMemberPath = "Codigo_Centro_Custo" Then
                    pColuna.CellTemplate = CType(Me.FindResource("Template_Centro_Custo_Destaque_Codigo"), DataTemplate)
                Else
                    pColuna.CellTemplate = CType(Me.FindResource("Template_Centro_Custo_Destaque_Nome"), DataTemplate)
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Any edit to an entry-line field clears the launch notice, so messages from the last launch
    ''' attempt do not linger next to new data.
    ''' </summary>
    Private Sub Campos_Editaveis_TextChanged() Handles Fornecedor_Lancamento.TextChanged, Plano_Contas3_Lancamento.TextChanged, Descricao_Plano_Contas3_Lancamento.TextChanged, Centro_Custo_Lancamento.TextChanged, Competencia_Lancamento.TextChanged, Valor_Conta_Lancamento_Aba_Vale.TextChanged

        ' Text change events can be raised before Aviso_Lancar is created, and this guard keeps
        ' them from failing.
        If Aviso_Lancar Is Nothing Then Exit Sub

        Aviso_Lancar.Mensagem_Erro = ""
        Aviso_Lancar.Mensagem_Atencao = ""

    End Sub

#End Region

End Class
