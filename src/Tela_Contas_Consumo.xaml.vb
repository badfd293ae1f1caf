' Edits one consumption bill inside a parent list screen and manages the bill's item lines.
' Configura must run first: it takes the controller from the parent, binds it as the DataContext
' and starts the dirty checker over the content grid, and the checker's dirty flag decides whether
' the save button is enabled. Editar and Novo load or reset the controller's current line. The
' save handler checks permission, writes the line, restarts dirty tracking and writes logs, and it
' maps validation exceptions back to the field that caused them. Items can only be added once the
' bill has an Ordem, and they are written or removed through the items controller, not through the
' bill's save. The supplier lookup opens a search screen limited to suppliers and copies the
' chosen record into the controller's supplier detail.
Imports S9_Classes
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports S9_DirtyChecker
Imports S9_Ambiente
Imports S9_Funcoes
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports JaltaRioControls
''' <summary>
''' Implements ITela_Edicao_Local through Configura, Editar, Novo and Setar_Foco, which this screen
''' also calls itself: Novo from the New button and Setar_Foco from Editar and Novo.
''' </summary>
Public Class ConsumptionItemsScreen
    Implements ITela_Edicao_Local   'Interface que obriga exibir alguns eventos da tela. 

    ''' <summary>
    ''' Enumerador da tela
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Tela_Enum() As S9_Ambiente.Enumerador.Tela_Origem_Logs
        Get
            ' The same value is passed to the F1 help, the detailed log and Grava_Log, so changing
            ' it changes the screen origin for all three.
            Return S9_Ambiente.Enumerador.Tela_Origem_Logs.Relacao_de_Lancamentos_Contas_Consumo
        End Get
    End Property

#Region "Variáveis"

    ''Tela com a lista
    Private _Tela_Pai As Tela_Busca_Simples(Of S9DbContext, Contas_Consumo, Contas_Consumo_Detalhe, Classe_Contas_Consumo, ConsumptionItemsScreen)
    Private _Espera_Circular As Espera_Circular

    'Variàvel do controlador
    Private WithEvents _DChecker As DirtyChecker

    'Dialogo de remover itens
    Private WithEvents _Dialogo_Remover_Itens As Dialogo

    'Variáveis da tela
    Private WithEvents _Pesquisa_Fornecedor As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For, Classe_Cli_For, Tela_Cli_For)
#End Region

#Region "Propriedades"

    ''Propriedade que contem o controlador
    Public Property Controlador As New Classe_Contas_Consumo

    ''' <summary>
    ''' Stays Nothing until Configura runs; Novo returns False while it is unset, and
    ''' Button_Buscar_Click calls through it.
    ''' </summary>
    Public ReadOnly Property Tela_Pai() As Tela_Busca_Simples(Of S9DbContext, Contas_Consumo, Contas_Consumo_Detalhe, Classe_Contas_Consumo, ConsumptionItemsScreen)
        Get
            Return _Tela_Pai
        End Get
    End Property

#End Region

#Region "Construtores e Configurações"

    ''' <summary>
    ''' Only creates the dirty checker; it watches nothing until Configura gives it a container and
    ''' starts it.
    ''' </summary>
    Public Sub New()
        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        'Adiciona qualquer inicialização após a chamada InitializeComponent().
        _DChecker = New DirtyChecker
    End Sub

    ''' <summary>
    ''' Configura a tela. Deve ser chamado logo todo vez que a tela é criada
    ''' </summary>
    Public Sub Configura(ByVal Tela_Pai As Tela_Busca_Simples) Implements ITela_Edicao_Local.Configura
        'Pega o controlador da tela pai
        _Tela_Pai = Tela_Pai
        ' From here on this screen and its parent share one controller object, so the line being
        ' edited is the parent's, and the controller made by the property initializer is dropped.
        Controlador = _Tela_Pai.Controlador
        'Configura o dirty checker
        _DChecker.Container = Grid_Conteudo
        ' Started only after the container is set, since the checker watches that grid.
        _DChecker.Start()

        ' Every binding in the screen resolves against the shared controller, so this must come
        ' after the controller is replaced above.
        Me.DataContext = Controlador    'Determina DataContext
    End Sub

#End Region

#Region "Interface ITela_Edicao_Local"

    ''' <summary>
    ''' Editar um registro da tela de lista no controle de tela de edição. Plano de fundo
    ''' </summary>
    ''' <param name="Valor_Localizar">Ordem</param>
    ''' <remarks></remarks>
    <DebuggerStepThrough()> _
    Public Async Sub Editar(ByVal Valor_Localizar As Object, Optional ByVal Volta_Primeira_Aba As Boolean = True, Optional ByVal Procura_Codigo As Object = 0, Optional ByVal Usar_Ordem As Boolean = False) Implements ITela_Edicao_Local.Editar
        ' Both lookups are queued on the dispatcher instead of running inline, so Editar returns
        ' at once. The not-found dialog is queued from inside the first callback, so it runs after
        ' the focus callback queued below.
        Me.Dispatcher.BeginInvoke(Sub()
                                      If Not Controlador.Acha1(Valor_Localizar) Then
                                          Me.Dispatcher.BeginInvoke(Sub()
                                                                        ' When a code was given (Procura_Codigo not 0), a
                                                                        ' failed lookup leaves the current line as it is and
                                                                        ' shows no message; only the default 0 resets to a
                                                                        ' new line and warns.
                                                                        If Procura_Codigo = 0 Then
                                                                            Controlador.Nova_Linha()
                                                                            Dialogo_Modal.Mostrar("Atenção", "O registro não foi encontrado.", Me.Button_Novo)
                                                                        End If
                                                                    End Sub)
                                      End If
                                  End Sub)

        Me.Dispatcher.BeginInvoke(Sub()
                                      ' Focus moves only when the current line has an Ordem above
                                      ' 0, which this screen uses everywhere to tell a saved bill
                                      ' from a new one.
                                      If Controlador.Linha.Ordem > 0 Then
                                          Me.Setar_Foco(Valor_Localizar)
                                      End If
                                  End Sub)

    End Sub

    ''' <summary>
    ''' Inicia um novo registro no controle de tela de edição. Plano de fundo.
    ''' </summary>
    ''' <param name="Verificar_DChecker">Se verdadeiro, chamará o controle DChecker para verificar se existe alguma alteração não gravada. Caso exista, pergunta se deseja sair assim mesmo.
    ''' </param>
    ''' <returns>Retorna True em caso de sucesso, e, False em caso de falha.</returns>
    ''' <remarks>Utilize este comando sempre que for iniciar um novo registro.</remarks>
    Public Function Novo(Optional ByVal Verificar_DChecker As Boolean = False, Optional ByVal Novo_Codigo As Object = 0, Optional Ignorar_Foco As Boolean = False) As Boolean Implements ITela_Edicao_Local.Novo
        ' Without a parent, meaning Configura has not run, there is no shared controller to reset,
        ' so the call reports failure.
        If _Tela_Pai Is Nothing Then Return False
        If Verificar_DChecker Then
            ' When asked to, pending changes are confirmed first; declining leaves the current
            ' line untouched and returns False.
            If Not _DChecker.Confirma_Cancelar_Alteracoes(Button_Gravar,
                                                 "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then
                Return False
            End If
        End If

        ' Only the default code 0 resets the line; the checker is paused while the line is
        ' replaced and started again below. A non-zero code skips both the reset and the restart,
        ' leaving the loaded line and tracking as they were.
        If Novo_Codigo = 0 Then
            _DChecker.Pausado = True
            Controlador.Nova_Linha()
        End If

        'nao alterar esse comando nunca
        Limpa_Mensagens_Erro(Me)
        ' Clears the saved indicator left on the save button by the previous record.
        Button_Gravar.Ocultar_Gravado()
        ' When this control is not yet in the visual tree, the parent is asked to show the edit
        ' view.
        If Me.Parent Is Nothing Then _Tela_Pai.Exibe_Tela_Edicao()

        If Novo_Codigo = 0 Then _DChecker.Start()

        Setar_Foco(Novo_Codigo, Ignorar_Foco)

        Return True
    End Function

    ''' <summary>
    ''' Neither parameter is read; focus always goes to the supplier search field, whatever Editar
    ''' or Novo pass.
    ''' </summary>
    Public Sub Setar_Foco(Optional ByVal Valor_Localizar As Object = 0, Optional ByVal Ignorar_Foco As Boolean = False) Implements ITela_Edicao_Local.Setar_Foco
        Me.Fornecedor_Busca.Focus()
    End Sub

#End Region

#Region "Outros métodos"

    ''' <summary>
    ''' Editando is handed to the item screen, which gets this screen as its parent. The item line
    ''' must already be prepared in Controlador_Itens, as new through Nova_Linha or loaded through
    ''' Acha1, before this is called.
    ''' </summary>
    Private Sub Inicia_Tela_Contas_Consumo_Itens(ByVal Editando As Boolean)
        Dim _Tela_Contas_Consumo_Itens As New UC_Contas_Consumo_Itens(Editando) With {
            .Tela_Pai = Me
        }
        Exibir_Tela(_Tela_Contas_Consumo_Itens, Tela_Raiz, Tela_Em_Si,
                     efeito_fade:=True, duracao_fade:=300, inicio_zoom:=0, efeito_slide:=True,
                     antes_exibir:=Sub()
                                       ' Just before it is shown, focus moves to the first
                                       ' focusable element inside the item screen.
                                       _Tela_Contas_Consumo_Itens.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                                   End Sub, usar_cantos_arredondados:=True)
    End Sub

    Private Sub B_Ajuda_Terceiros_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Terceiros.MouseUp
        ' The Static local keeps the popup between clicks; a new one is made only when none exists
        ' or the last one is closed, so clicking while it is open does nothing.
        Static _ajudaTerceirosPopup As Ajuda_Terceiros_Conta_Consumo
        If _ajudaTerceirosPopup Is Nothing OrElse _ajudaTerceirosPopup.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            _ajudaTerceirosPopup = New Ajuda_Terceiros_Conta_Consumo
            _ajudaTerceirosPopup.Mostrar(Me, B_Ajuda_Terceiros)
        End If
    End Sub

    Private Sub Campos_NF_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Nota_Fiscal.PreviewTextInput
        ' Input for which Verifica_Tecla_Integer returns an empty string is marked handled, so it
        ' never reaches the invoice number box.
        If S9_Funcoes.Funcoes.Verifica_Tecla_Integer(e.Text) = "" Then
            e.Handled = True
        End If
    End Sub

#End Region

#Region "Atalhos de Teclado"

    Private Sub Tela_Contas_Consumo_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled up front and released only in Case Else, so F1, F2, F5, F11
        ' and Escape stop here even when their button is disabled.
        e.Handled = True
        Select Case e.Key
            Case Key.F1
                'ATALHO PARA ABRIR O HELP
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Case Key.F2
                'Acão do botão gravar
                If Button_Gravar.IsEnabled Then
                    ' Focus moves to the save button before saving, so the field being edited
                    ' loses focus first.
                    Button_Gravar.Focus()
                    Button_Gravar.Gravar()
                End If
            Case Key.F5
                'Ação do botão novo
                If Button_Novo.IsEnabled Then Button_Novo_Click()

            Case Key.F11
                'Ação do botão buscar
                If Button_Buscar.IsEnabled Then Button_Buscar_Click()
            Case Key.Escape
                'FECHAR TELA
                If Me.IsEnabled Then Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select
    End Sub

#End Region

#Region "Eventos da tela"
    Private Sub Tela_Contas_Consumo_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        ' Loaded can fire again each time the control rejoins the tree; the Static flag, kept per
        ' instance, lets the code below run only the first time.
        Static _loadedOnce As Boolean = False
        If _loadedOnce Then Exit Sub
        _loadedOnce = True
        'Escreva aqui os comandos que serão executados a cada abertura de tela.
    End Sub

    Private Sub Button_Adicionar_Item_Click(sender As Object, e As RoutedEventArgs) Handles Button_Adicionar_Item.Click
        ' The items are written at once under the bill, which must be written first.
        If Controlador.Linha.Ordem = 0 Then
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Adicionar", "Grave a conta antes de adicionar itens.", tamanho_modal:=Tamanhos_Dialogo_Modal.Pequeno, elemento_focar:=Button_Adicionar_Item)
            Exit Sub
        End If
        ' The new item line is created under the bill's Ordem, which the check above has made
        ' non-zero, and then the item screen opens in add mode.
        Controlador.Controlador_Itens.Nova_Linha(Controlador.Linha.Ordem)
        Inicia_Tela_Contas_Consumo_Itens(False)
    End Sub

    Private Sub Button_Editar_Item_Click(sender As Object, e As RoutedEventArgs) Handles Button_Editar_Item.Click
        If DataGrid_Itens.SelectedItems.Count = 0 Then
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Editar", "Selecione um item para editar.", tamanho_modal:=Tamanhos_Dialogo_Modal.Pequeno, elemento_focar:=Button_Editar_Item)
        ElseIf DataGrid_Itens.SelectedItems.Count > 1 Then
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Editar", "Selecione apenas um item para editar.", tamanho_modal:=Tamanhos_Dialogo_Modal.Pequeno, elemento_focar:=Button_Editar_Item)
        Else
            ' Exactly one row is selected here. The item is reloaded by its Ordem into the items
            ' controller, so the item screen edits that controller's line and not the grid's row
            ' object.
            Dim item_selecionado As Contas_Consumo_Itens = DataGrid_Itens.SelectedItem

            Controlador.Controlador_Itens.Acha1(item_selecionado.Ordem)
            Inicia_Tela_Contas_Consumo_Itens(True)

        End If
    End Sub


    Private Sub Button_Remover_Item_Click(sender As Object, e As RoutedEventArgs) Handles Button_Remover_Item.Click
        If DataGrid_Itens.SelectedItems.Count = 0 Then
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Remover", "Selecione ao menos um item para remover.", tamanho_modal:=Tamanhos_Dialogo_Modal.Pequeno, elemento_focar:=Button_Remover_Item)
        Else
            ' The dialog is kept in a WithEvents field so its answer reaches
            ' _Dialogo_Remover_Itens_Dialogo_Concluido; the selection is read only there, after
            ' the user answers.
            _Dialogo_Remover_Itens = New Dialogo(Tela_Raiz, Tela_Em_Si, "Remover", "Deseja realmente remover do banco de dados o(s) item(ns) selecionado(s)?",
                                                 botoes:={"Sim", "Não"}, estilo_botoes:={"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                                elemento_focar:=Button_Remover_Item)
        End If
    End Sub

    Private Sub _Dialogo_Remover_Itens_Dialogo_Concluido(Dialogo As S9_Funcoes.Dialogo, e As S9_Funcoes.Dialogo_Concluido_EventArgs) Handles _Dialogo_Remover_Itens.Dialogo_Concluido
        ' Any answer other than Não goes on to removal.
        If Dialogo.Botao_Selecionado = "Não" Then Exit Sub

        ' Cast is lazy; Remover_Itens turns it into a list before any background work starts.
        Dim itens_removidos = DataGrid_Itens.SelectedItems.Cast(Of Contas_Consumo_Itens)()

        Remover_Itens(itens_removidos)
    End Sub

    '''
    ''' Remove os itens do banco de dados
    '''
    <DebuggerStepThrough()>
    Private Async Sub Remover_Itens(Itens As IEnumerable(Of Contas_Consumo_Itens))
        ' The items are removed through the context that read them (the items' list), then the list is read again.
        Dim Contexto = Controlador.Controlador_Itens.Contexto_Lista
        ' The selection is copied to a list on the UI thread, so the background task never
        ' enumerates the grid's live selection.
        Dim Removidos = Itens.ToList()
        Try
            Await Task.Factory.StartNew(Sub()
                                            For Each _Item As Contas_Consumo_Itens In Removidos
                                                Contexto.Contas_Consumo_Itens.Remove(_Item)
                                                ' SaveChanges runs after each single removal, so if
                                                ' one fails the items before it are already deleted,
                                                ' and the exception reaches the Catch below.
                                                Contexto.SaveChanges()
                                            Next
                                        End Sub)
        Catch ex As Exception
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Remover", ex.Message, tamanho_modal:=Tamanhos_Dialogo_Modal.Pequeno, elemento_focar:=Button_Remover_Item)
        End Try
        ' The item list is reloaded for the bill whether or not the removal failed, so the grid
        ' shows what the database now holds.
        Controlador.Controlador_Itens.Carregar(Controlador.Linha.Ordem)
    End Sub

    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For) Handles _Pesquisa_Fornecedor.Terminou_Pesquisa
        ' Nothing is copied when the search is cancelled or returns no record; otherwise the
        ' supplier's Ordem becomes the saved value, with Codigo as the key and Nome as the detail.
        If Entidade_Selecionada Is Nothing Then Exit Sub
        If Cancelado Then Exit Sub
        Controlador.Detalhe_Cli_For.Valor_Salvar = Entidade_Selecionada.Ordem
        Controlador.Detalhe_Cli_For.Valor_Chave = Entidade_Selecionada.Codigo
        Controlador.Detalhe_Cli_For.Valor_Detalhe = Entidade_Selecionada.Nome
    End Sub

    Private Sub Fornecedor_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Fornecedor_Busca.Clicou_Lupa
        ' A new search screen is built on every magnifier click; assigning it to the WithEvents
        ' field moves the Terminou_Pesquisa handler to the newest instance.
        _Pesquisa_Fornecedor = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For, Classe_Cli_For, Tela_Cli_For)(
                        "Fornecedores - Busca",
                        {"Busca_Simples_CliFor",
                         "Busca_Media_CliFor",
                         "Busca_Completa_CliFor"},
                        "Estilo_Expander_Busca_Movimento",
                        "Estilo_Borda_Externa_Movimento",
                        "Nome", New CustomerSupplierSearchFilterView,
                        Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False,
                        Ambiente.Versao_Shop.Completa, New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)

        ' Only the supplier type stays on, so the search lists suppliers alone.
        With _Pesquisa_Fornecedor.Controlador.Controlador_Filtro
            .Tipo_Cliente = False
            .Tipo_Comissionado = False
            .Tipo_Fornecedor = True
            .Tipo_Funcionario = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
        End With
        ' Photos are searched only with the complete layout. This handler keeps that in step when
        ' the user switches layout, and the next line sets it for the starting layout.
        AddHandler _Pesquisa_Fornecedor.Alterou_Template, Sub(send, Nome_Template) _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")
        _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = (_Pesquisa_Fornecedor.Layout_Inicial = "Busca_Completa_CliFor")
        ' The text already typed in the supplier field seeds the search, and cancelling returns
        ' focus to that field.
        _Pesquisa_Fornecedor.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Situacao_Documento, Fornecedor_Busca.Text, Retorno_Foco_Cancelamento:=Fornecedor_Busca)
    End Sub

#End Region

#Region "DChecker"

    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' Save is enabled exactly while the checker reports unsaved changes.
        Button_Gravar.IsEnabled = e.Dirty
    End Sub

#End Region

#Region "Funções dos botões"

#Region "Gravar"
    ''' <summary>
    ''' Setting e.Ocorreu_Erro tells the save button that saving failed. Campo_Erro starts as the
    ''' button, so an error that maps to no field still returns focus to the button.
    ''' </summary>
    Private Sub Button_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles Button_Gravar.Valida_Gravacao
        Dim Erros As String = ""
        Dim Chave_Log As String

        Dim Campo_Erro As Control
        Dim Inclusao As Boolean
        'Verificando se tem permissão
        Campo_Erro = Button_Gravar
        Inclusao = False

        ' Ordem 0 marks a new bill, so the Incluir permission is checked; otherwise Alterar is
        ' checked.
        If Not S9_Funcoes.Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem,
                                                                          "Contas_Consumo",
                                                                          If(_Controlador.Linha.Ordem = 0, S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao.Incluir, S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao.Alterar),
                                                                          Button_Gravar, , ) Then
            ' A permission failure leaves without reaching the error dialog at the end.
            e.Ocorreu_Erro = True
            Exit Sub
        End If

        Try
            'Ver se é inclusão ou alteração para gravar no log
            If Controlador.Linha.Ordem = 0 Then Inclusao = True

            Dim Gravar_Log_Detalhado As Boolean = S9_Ambiente.Ambiente.Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado
            Dim Classe_Log_Detalhada As New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado

            'Gravar log mais detalhado
            If Gravar_Log_Detalhado Then
                ' Old values are read from the change tracker before Gravar_Linha, because once
                ' the write completes the tracker holds the new values as current.
                Classe_Log_Detalhada.Registrar_Valores_Antigos(Of Contas_Consumo)(Controlador.Linha, Controlador.Contexto_Linha.ChangeTracker)
            End If

            'Grava a linha
            Controlador.Gravar_Linha()
            ' Restarting the checker after a successful write means only edits made after this
            ' save count as unsaved.
            _DChecker.Start()

            If Gravar_Log_Detalhado Then
                ' Each entry pairs a property name to compare with the label written into the log;
                ' fields left out of the list are not compared.
                Dim Lista_Campos_Copiar As New List(Of S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log)
                'PREENCHENDO LISTA COM OS CAMPOS QUE SERÃO COMPARADOS PARA GRAVAR NO LOG.
                Lista_Campos_Copiar.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log() With {
                                                                                              .Nome_Campo_Comparar = "Data_Emissao",
                                                                                              .Nome_Campo_Apresentar = "Data da Emissão"}
                )
                Lista_Campos_Copiar.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log() With {
                                                                                              .Nome_Campo_Comparar = "Data_Entrada",
                                                                                              .Nome_Campo_Apresentar = "Data da Entrada"}
               )
                Lista_Campos_Copiar.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log() With {
                                                                                              .Nome_Campo_Comparar = "Tipo_Consumo",
                                                                                              .Nome_Campo_Apresentar = "Tipo de Consumo"}
               )
                Lista_Campos_Copiar.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log() With {
                                                                                              .Nome_Campo_Comparar = "Valor_Consumido",
                                                                                              .Nome_Campo_Apresentar = "Valor Consumido"}
               )
                Lista_Campos_Copiar.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log() With {
                                                                                              .Nome_Campo_Comparar = "Classe_Documento",
                                                                                              .Nome_Campo_Apresentar = "Classe do Documento"}
               )
                Lista_Campos_Copiar.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log() With {
                                                                                              .Nome_Campo_Comparar = "Situacao_Documento",
                                                                                              .Nome_Campo_Apresentar = "Situação do Documento"}
               )
                Lista_Campos_Copiar.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log() With {
                                                                                              .Nome_Campo_Comparar = "NF_Numero",
                                                                                              .Nome_Campo_Apresentar = "Número da Nota"}
               )
                ' The detailed log is written under the Movimentos module and identifies the
                ' record by its Ordem.
                Classe_Log_Detalhada.Gravar_Log_Detalhado(Funcoes_Util_Dados.Modulo_Log.Movimentos, Tela_Enum, Lista_Campos_Copiar, " Registro " & Controlador.Linha.Ordem)

            End If

            ' Inclusao was taken before the write, since Ordem 0 is what marks a new bill.
            Chave_Log = If(Inclusao, "Incluído", "Alterado") & " a conta de consumo com Número da Nota " & Controlador.Linha.NF_Numero & " e Data de Emissao " & Controlador.Linha.Data_Emissao
            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Movimentos,
                                           S9_Classe_Dados.Util.Log.Enum.Telas.Contas_Consumo,
                                           S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Gravar_Registro, Chave_Log)

            ' Success leaves here, so the error dialog at the end is reached only after a caught
            ' exception.
            Exit Sub

        Catch exc As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            'Um campo obrigatório não foi preenchido.
            e.Ocorreu_Erro = True

            Erros = exc.Message
            Dim Nome_Campo As String = exc.Nome_Campo

            ' Nome_Campo holds the label of the blank required field; each known label gets the
            ' message on its field and focus there, and any other label leaves focus on the save
            ' button.
            Select Case Nome_Campo
                Case "Tipo de Consumo"
                    Campo_Erro = Tipo_Consumo
                    Tipo_Consumo.Mensagem_Erro = exc.Message
                Case "Fornecedor"
                    Campo_Erro = Fornecedor_Busca
                    Fornecedor_Busca.Mensagem_Erro = exc.Message
                Case "Nota Fiscal"
                    Campo_Erro = Nota_Fiscal
                    Nota_Fiscal.Mensagem_Erro = exc.Message
                Case "Classe de Consumo"
                    Campo_Erro = Classe_Consumo
                    Classe_Consumo.Mensagem_Erro = exc.Message
                Case "Emissão"
                    Campo_Erro = Data_Emissao
                    Data_Emissao.Mensagem_Erro = exc.Message
                Case "Entrada"
                    Campo_Erro = Data_Entrada
                    Data_Entrada.Mensagem_Erro = exc.Message
                Case "Total"
                    Campo_Erro = Valor_Total
                    Valor_Total.Mensagem_Erro = exc.Message
                Case "Consumido"
                    Campo_Erro = Total_Consumido
                    Total_Consumido.Mensagem_Erro = exc.Message
                Case "Situação de Documento"
                    Campo_Erro = Situacao_Documento
                    Situacao_Documento.Mensagem_Erro = exc.Message
                Case Else
            End Select
        Catch exc As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            e.Ocorreu_Erro = True

            Erros = exc.Message
            Dim Nome_Campo As String = exc.Nome_Campo
            Select Case Nome_Campo
                ' Only Subserie is mapped for incorrect values; any other field leaves focus on
                ' the save button.
                Case "Subserie"
                    Campo_Erro = Sub_Serie
                    Sub_Serie.Mensagem_Erro = exc.Message
                Case Else
            End Select

        Catch exc As Exception
            'Erros ao acessar o banco de dados
            e.Ocorreu_Erro = True
            ' Any other failure, such as a database error, shows its message with focus on the
            ' save button.
            Erros = exc.Message
        End Try

        ' Runs after every caught exception, with Erros holding that exception's message.
        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Erros, elemento_focar:=Campo_Erro, tamanho_modal:=Tamanhos_Dialogo_Modal.Pequeno)

    End Sub

#End Region

#Region "Novo"

    Private Sub Button_Novo_Click() Handles Button_Novo.Click
        ' Novo(True) asks before discarding unsaved changes; focus still goes to the supplier
        ' field when the user declines.
        Novo(True)
        Me.Fornecedor_Busca.Focus()
    End Sub

#End Region

#Region "Buscar"

    Private Sub Button_Buscar_Click() Handles Button_Buscar.Click
        ' Declining keeps this screen open; otherwise the parent's Remove_Tela is called.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(Button_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub

        Tela_Pai.Remove_Tela()
    End Sub

#End Region

#Region "Fechar"

    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        ' Closing is cancelled when the user declines to discard unsaved changes.
        e.Cancelar = Not _DChecker.Confirma_Cancelar_Alteracoes(Button_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)
    End Sub

#End Region

#Region "Apagar"

    Private Sub Button_Apagar_Click(sender As Object, e As RoutedEventArgs) Handles Button_Apagar.Click
        ' Permission is checked before the confirmation dialog, so a user without the Apagar right
        ' is never asked.
        If Not S9_Funcoes.Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem,
                                                                          "Contas_Consumo",
                                                                          S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao.Apagar,
                                                                          Button_Apagar, , ) Then Exit Sub

        Dim _Dialogo As New Dialogo(Tela_Raiz, Tela_Em_Si, "Apagar", "Deseja apagar esse registro?",
                                    botoes:={"Sim", "Não"}, estilo_botoes:={"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                    tecla_escape:="Não")
        ' Escape counts as Não, which only returns focus to the delete button.
        AddHandler _Dialogo.Dialogo_Concluido, Sub(d, args)
                                                   If d.Botao_Selecionado = "Não" Then
                                                       Button_Apagar.Focus()
                                                       Exit Sub
                                                   End If
                                                   Dim string_Log, Chave_Log As String
                                                   Try
                                                       ' Both log texts are built before Apagar_Linha,
                                                       ' while the line still holds the deleted bill's
                                                       ' values.
                                                       string_Log = _Controlador.Linha.Ordem & "/" & _Controlador.Linha.Tipo_Consumo
                                                       Chave_Log = "Ordem: " & _Controlador.Linha.Ordem & " Número da nota:" & _Controlador.Linha.NF_Numero & " Emissão:" & _Controlador.Linha.Data_Emissao & " Total:" & _Controlador.Linha.Valor_Nota

                                                       _Controlador.Apagar_Linha()
                                                       Grava_Log("Apagou registro: " & string_Log, S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log.Exclusao)

                                                       S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Movimentos,
                                                                                      S9_Classe_Dados.Util.Log.Enum.Telas.Contas_Consumo,
                                                                                      S9_Classe_Dados.Util.Log.Enum.Acao_BASICO.Apagar_Registro, Chave_Log)

                                                       ' The checker is restarted before Button_Novo_Click,
                                                       ' which calls Novo(True) and so checks for unsaved
                                                       ' changes.
                                                       _DChecker.Start()
                                                       'nao alterar esse comando nunca
                                                       Button_Novo_Click()

                                                   Catch exc_Validacao As JaltaRio_Classe_Dados.Excecoes.Falha_Insercao
                                                       ' Falha_Insercao shows Message with focus on the
                                                       ' supplier field; Falha_Exclusao shows
                                                       ' Mensagem_Geral and any other error shows Message,
                                                       ' both with focus on the delete button.
                                                       Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", exc_Validacao.Message, elemento_focar:=Fornecedor_Busca, tamanho_modal:=Tamanhos_Dialogo_Modal.Pequeno)
                                                   Catch exc_Validacao As JaltaRio_Classe_Dados.Excecoes.Falha_Exclusao
                                                       Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", exc_Validacao.Mensagem_Geral, tamanho_modal:=Tamanhos_Dialogo_Modal.Pequeno, elemento_focar:=Button_Apagar)
                                                   Catch exc As Exception
                                                       Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", exc.Message, tamanho_modal:=Tamanhos_Dialogo_Modal.Pequeno, elemento_focar:=Button_Apagar)
                                                   End Try
                                               End Sub
    End Sub

#End Region

#End Region

#Region "LOG"
    ''' <summary>
    ''' Grava log no banco de dados
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Grava_Log(ByVal Descricao As String, ByVal Tipo As S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log)
        'Código da ficha, Operação, Data e Hora e Descrição da operação realizada.
        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Cadastros, Tela_Enum, Tipo,
                           Funcoes_Util_Dados.Nivel_Log.Normal, Descricao, _Controlador.Linha.Ordem, 0,
                           "", Ambiente.Filial_Atual.Instancia.Ordem, 0, False)

    End Sub
#End Region

End Class
