' Edits carrier freight records on a tabbed screen whose sub-controls (general data, prices, NFe)
' come from Slider_Menu and share one Classe_Frete_Transportadora controller taken from the parent
' search screen in Configura. Configura must run before the screen loads or before Novo/Editar,
' since those reach the sub-controls and controller it wires up. A dirty checker watching
' Tela_Raiz gates the save button and asks for confirmation before new, search, close, side-list
' navigation or copy discards edits. Saving validates through the controller and maps its
' validation exceptions to field messages and focus targets. Other paths copy another carrier's
' data into a new record, delete with confirmation, and write logs.
Imports S9_Funcoes.Seguranca
Imports S9_Classe_Dados
Imports S9_Classes
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation

Imports S9_Funcoes

Public Class UC_Tela_Transportadora
    Implements ITela_Edicao_Local


    ''' <summary>
    ''' Builds the dirty checker over Tela_Raiz and starts it at once, so changes count from
    ''' construction even before Configura wires the controller.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _DChecker = New S9_DirtyChecker.DirtyChecker
        _DChecker.Container = Tela_Raiz
        _DChecker.Start()
    End Sub

#Region "Declaração de Variáves"

    ''' <summary>
    ''' Screen identifier used for the help file lookup on F1 and as the origin in Grava_Log;
    ''' defaults to the carrier screen but can be reassigned through Tela_Enum.
    ''' </summary>
    Private _Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs = S9_Ambiente.Enumerador.Tela_Origem_Logs.Tela_Transportadora

    Public Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs
        Get
            Return _Tela_Enum
        End Get
        Set(value As S9_Ambiente.Enumerador.Tela_Origem_Logs)
            _Tela_Enum = value
        End Set
    End Property

    ''' <summary>
    ''' Pesquisa de Transportes
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents _Pesquisa_Transportadora As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, Frete, Frete_Transportadora_Busca, Classe_Frete_Transportadora, UC_Tela_Frete)

    ''' <summary>
    ''' Variável para concentrar o Dialogo Copiar Frete
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents _Dialogo_Copiar As S9_Funcoes.Dialogo

    Private WithEvents _Pesquisa_Transporte As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Frete, Frete_Transportadora_Busca, S9_Classes.Classe_Frete_Transportadora, UC_Tela_Transportadora)

    ''' <summary>
    ''' Pesquisar Responsavel
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents _Pesquisa_Responsavel As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Funcionarios, S9_Classe_Dados.Funcionarios, S9_Classes.Classe_Funcionarios, Tela_Funcionarios)


    Private _Entidade_Selecionada As View_Transporte_Transportadora
    Private _Espera_Circular As Espera_Circular

    Private WithEvents _Controlador As Classe_Frete_Transportadora

    ''' <summary>
    ''' Same controller instance as the parent search screen's, so records loaded or saved here are
    ''' the ones the search screen sees.
    ''' </summary>
    Public ReadOnly Property Controlador As Classe_Frete_Transportadora
        Get
            Return _Controlador
        End Get
    End Property

    ''' <summary>
    ''' Raises DirtyChanged, which toggles B_Gravar; Start resets the clean baseline after new, save
    ''' and delete.
    ''' </summary>
    Public WithEvents _DChecker As S9_DirtyChecker.DirtyChecker
    Public ReadOnly Property DChecker As S9_DirtyChecker.DirtyChecker
        Get
            Return _DChecker
        End Get
    End Property

    Private WithEvents _UC_Geral As UC_Tela_Transportadora_Geral
    Private WithEvents _UC_Precos As UC_Tela_Transportadora_Precos
    Private WithEvents _UC_NFe As UC_Tela_Transportadora_NFe

    ''' <summary>
    ''' Exposes the NFe sub-control so other screens can reach it; it is only set after Configura
    ''' runs.
    ''' </summary>
    Public ReadOnly Property UC_NFe As UC_Tela_Transportadora_NFe
        Get
            Return _UC_NFe
        End Get
    End Property


#End Region

    ''' <summary>
    ''' Parent search screen given in Configura; Novo exits early while it is Nothing, and Gravar
    ''' and the copy path call into it.
    ''' </summary>
    Private _Tela_Busca As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, Frete, Frete_Transportadora_Busca, Classe_Frete_Transportadora, UC_Tela_Transportadora)
#Region "Propriedades"

    Public Property Tela_Busca As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, Frete, Frete_Transportadora_Busca, Classe_Frete_Transportadora, UC_Tela_Transportadora)
        Get
            Return _Tela_Busca
        End Get
        Set(value As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, Frete, Frete_Transportadora_Busca, Classe_Frete_Transportadora, UC_Tela_Transportadora))
            _Tela_Busca = value
        End Set
    End Property

    Public Property Espera_Circular As S9_Funcoes.Espera_Circular
        Get
            Return _Espera_Circular
        End Get
        Set(value As S9_Funcoes.Espera_Circular)
            _Espera_Circular = value
        End Set
    End Property


#End Region

    ''' <summary>
    ''' Takes the controller from the parent search screen and makes it the DataContext so every
    ''' XAML binding, including those in the tab sub-controls, reads the same row. Each sub-control
    ''' gets Tela_Pai set to this screen so it can call back into it.
    ''' </summary>
    Public Sub Configura(Tela_Pai As Tela_Busca_Simples) Implements ITela_Edicao_Local.Configura
        _Tela_Busca = Tela_Pai

        ' Taken from the search screen, not created here, so both screens operate on the same
        ' current row.
        _Controlador = _Tela_Busca.Controlador
        DataContext = Controlador

        'Iniciando
        _UC_Geral = Slider_Menu.Retorna_UserControl(Of UC_Tela_Transportadora_Geral)()
        _UC_Geral.Tela_Pai = Me
        _UC_Precos = Slider_Menu.Retorna_UserControl(Of UC_Tela_Transportadora_Precos)()
        _UC_Precos.Tela_Pai = Me

        'NFe
        _UC_NFe = Slider_Menu.Retorna_UserControl(Of UC_Tela_Transportadora_NFe)()
        _UC_NFe.Tela_Pai = Me

    End Sub

#Region "Tela"

    ''' <summary>
    ''' The Static flag is per instance, so later Loaded events (for example after the screen is
    ''' hidden and shown again) do not refocus the code field.
    ''' </summary>
    Private Sub Tela_Transportadora_Loaded() Handles Me.Loaded

        Static carregado As Boolean = False
        If carregado Then Exit Sub
        carregado = True


        'Iniciando
        _UC_Geral.Codigo.Focus()

    End Sub


    ''' <summary>
    ''' Starts a fresh row through Novo and, if that succeeds, looks up the record on a worker
    ''' thread. Procura_Codigo overrides Valor_Localizar when nonzero; e.g. the side list passes 42
    ''' for both with Usar_Ordem True, giving Acha1(42, True, True). Because this is Async Sub,
    ''' callers continue before the lookup finishes.
    ''' </summary>
    Public Async Sub Editar(Valor_Localizar As Object, Optional Volta_Primeira_Aba As Boolean = True, Optional Procura_Codigo As Object = 0, Optional Usar_Ordem As Boolean = Nothing) Implements ITela_Edicao_Local.Editar
        ' Passing Valor_Localizar as Novo_Codigo makes Novo force a load and skip restarting the
        ' dirty checker and focuses Nome when it is nonzero.
        If Novo(False, Valor_Localizar) Then
            Dim Localizou As Boolean

            Await Task.Run(Sub()
                               ' Runs off the UI thread; Localizou is written here and read only
                               ' inside the same lambda.
                               Localizou = Controlador.Acha1(If(Procura_Codigo = 0, Valor_Localizar, Procura_Codigo), Usar_Ordem, True)

                               If Localizou = False Then
                                   ' UI work from the worker thread is marshalled through the
                                   ' Dispatcher; the new row and the not-found dialog only happen
                                   ' when Valor_Localizar was 0, and a nonzero miss shows nothing.
                                   Dispatcher.BeginInvoke(Sub()
                                                              If Valor_Localizar = 0 Then
                                                                  Controlador.Nova_Linha()

                                                                  Dialogo_Modal.Mostrar("Atenção", "O registro não foi encontrado.", B_Novo)
                                                              End If
                                                          End Sub)
                               End If
                           End Sub)
        End If


    End Sub

    ''' <summary>
    ''' Resets the controller to a new row, returning True when it does. It returns False when no
    ''' search screen is attached (Exit Function leaves the Boolean default) or when the user
    ''' declines to discard edits (Return Nothing also yields False).
    ''' </summary>
    Public Function Novo(Optional Verificar_DChecker As Boolean = False, Optional Novo_Codigo As Object = 0, Optional Ignorar_Foco As Boolean = False) As Boolean Implements ITela_Edicao_Local.Novo

        If _Tela_Busca Is Nothing Then Exit Function

        If Verificar_DChecker Then
            If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar) Then Return Nothing
        End If

        _Controlador.Nova_Linha()

        ' Novo_Codigo is an Object; any nonzero value converts to True here, forcing the dirty
        ' checker to reload so a copied or located record is tracked from its loaded values.
        If Novo_Codigo Then
            _DChecker.Forcar_Carregar()
        End If
        ' Stamps the requested code on the new row; 0 leaves a blank new record.
        _Controlador.Linha.Codigo = Novo_Codigo


        'In Define quais objetos ficarão habilitados para editar
        _UC_Geral.Codigo.IsEnabled = True
        _UC_Geral.Nome.IsEnabled = True
        _UC_Precos.Combo_Tipo.SelectedIndex = 0

        'Limpando as Mensagens
        Funcoes.Limpa_Mensagens_Erro(Me)

        ' When the screen is not hosted in a visual parent, the search screen is asked to show the
        ' edit view.
        If Parent Is Nothing Then
            _Tela_Busca.Exibe_Tela_Edicao()
        End If

        ' Only a blank new record restarts the clean baseline here; with a nonzero code the
        ' baseline comes from Forcar_Carregar above.
        If Novo_Codigo = 0 Then
            _DChecker.Start()
        End If

        ' Always returns to the first tab before focusing a field inside it.
        Slider_Menu.SelectedIndex = 0
        Setar_Foco(Novo_Codigo, Ignorar_Foco)

        Return True
    End Function


    ''' <summary>
    ''' A value of 0 means a new record, so focus goes to Codigo; any other value means an existing
    ''' record, so focus goes to Nome. Ignorar_Foco has no effect on this choice.
    ''' </summary>
    Public Sub Setar_Foco(Optional Valor_Localizar As Object = 0, Optional Ignorar_Foco As Boolean = False) Implements ITela_Edicao_Local.Setar_Foco

        ' Novo 
        If Valor_Localizar = 0 Then
            'Como ela é Nova... Não precisa carregar nada, apenas focar o Codigo
            _UC_Geral.Codigo.Focus()
        Else
            'Se não é nova, foca no primeiro campo de edição
            _UC_Geral.Nome.Focus()
        End If

    End Sub


    ''' <summary>
    ''' Second Loaded handler with its own per-instance Static flag; it also fires only on the first
    ''' Loaded event and moves focus according to the 0 default.
    ''' </summary>
    Private Sub UC_Tela_Transporte_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Static carregado As Boolean = False
        If carregado Then Exit Sub
        carregado = True

        Setar_Foco()
    End Sub

    ''' <summary>
    ''' Cancels closing the screen when the user keeps pending changes instead of discarding them.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As JaltaRioControls.ControleTelaEventArgs) Handles Cabecalho.Antes_Fechar
        e.Cancelar = Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar)
    End Sub

    ''' <summary>
    ''' Runs the Desce_Inativo storyboard when Desce_Aba is True, else Sobe_Inativo; either is
    ''' skipped if the resource lookup yields Nothing.
    ''' </summary>
    Private Sub Animar_Aba_Inativo(Desce_Aba As Boolean)

        Dim _Storyboard As Storyboard = Nothing

        If Desce_Aba Then
            _Storyboard = FindResource("Desce_Inativo")
        Else
            _Storyboard = FindResource("Sobe_Inativo")
        End If
        If Not _Storyboard Is Nothing Then _Storyboard.Begin()

    End Sub

#End Region

#Region "Inclusao"

    ''' <summary>
    ''' Fills a new record from the carrier whose Ordem is given. It reads that carrier's data,
    ''' starts a new row with the carrier's code and removes one state row. It then shows the edit
    ''' view and tells the user to save. The body is queued on the Dispatcher so it runs on the UI
    ''' thread after the search dialog has closed.
    ''' </summary>
    Private Sub Copiar_Transportadora(Entidade_Ordem As Integer)

        Dispatcher.BeginInvoke(Sub()

        Try

            ' Only the first element of the loaded list is used; it carries both the code for the
            ' new row and the state to exclude.
            Dim Transportadora As List(Of Classe_Frete_Transportadora.Classe_Estados_Inserir_Load) = _Controlador.Carrega_Transportadora_Posterior(Entidade_Ordem)

            ' An empty or missing result stops the copy before any row is reset, leaving the
            ' current screen untouched.
            If Funcoes.IsNullOrNothingOrEmpty(Transportadora) Then
                Dispatcher.BeginInvoke(Sub()
                                           Dialogo_Modal.Mostrar("Atenção", "Transportadora não encontrada.", B_Copiar_Frete)
                                       End Sub)
                Exit Sub
            End If


            ' Novo with a nonzero code forces the dirty checker to load, so the copied values
            ' count as loaded rather than typed.
            Novo(Novo_Codigo:=Transportadora(0).Cod_Frete_Transportadora, Ignorar_Foco:=True)


            ' Finds the controller's state whose Ordem matches Cod_Estado_Excluir; if none
            ' matches, no child row is removed.
            Dim cond As Predicate(Of S9_Classe_Dados.Frete_Estado) = Function(Estados As Frete_Estado) (Estados.Ordem = Transportadora(0).Cod_Estado_Excluir)
            Dim Elemento_Selecionado As Frete_Estado = _Controlador.Frete_Estado.Find(cond)

            If Not Elemento_Selecionado Is Nothing Then
                _Controlador.Apagar_Linha_Filho(_Controlador.Linha.Frete_Estado, Elemento_Selecionado)
            End If


            _Tela_Busca.Exibe_Tela_Edicao()

            Dispatcher.BeginInvoke(Sub()
                                       Dialogo_Modal.Mostrar("Atenção", "Os dados da transportadora selecionado foram copiados. Clique em Gravar para criar o novo registro.", B_Gravar)

                                       ' Passing False re-evaluates dirtiness after the copy
                                       ' without restarting the baseline.
                                       Me._DChecker.Verifica_DirtyCheck(False)
                                   End Sub)

        Catch ex As Exception
            Dispatcher.BeginInvoke(Sub()
                                       S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, B_Copiar_Frete, Nothing, "", TextAlignment.Center, False, True, False)
                                   End Sub)
        End Try

            End Sub)

    End Sub


#End Region

#Region " Salvar "
    ''' <summary>
    ''' Asks before discarding edits, then calls Novo(True), which asks again through its own check.
    ''' </summary>
    Public Sub B_Novo_Click() Handles B_Novo.Click
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar) Then Exit Sub
        Novo(True)
    End Sub

    ''' <summary>
    ''' Hides this screen with an animation and, once it finishes, focuses the search box of the
    ''' parent search screen.
    ''' </summary>
    Public Sub B_Busca_Click() Handles B_Busca.Click

        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar) Then Exit Sub

        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, Callback:=Sub()
                                                                   _Tela_Busca.Buscar.Focus()
                                                               End Sub)


    End Sub


    ''' <summary>
    ''' Handles keyboard shortcuts for the screen only when the key comes from a UI element inside
    ''' this screen. It does nothing while a dialog or the copy search is open, so their own keys
    ''' are not intercepted. e.Handled is set True first and reset to False for unmapped keys so
    ''' those keep bubbling.
    ''' </summary>
    Private Sub Tela_Transportadora_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If Not TypeOf e.OriginalSource Is UIElement Then Exit Sub

        'Caso algum dialogo esteja aberto, não trata os atalhos das telas
        Dim Dialogo As S9_Funcoes.Dialogo = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of S9_Funcoes.Dialogo)(CType(e.OriginalSource, FrameworkElement), Nothing)
        If Not Dialogo Is Nothing Then Exit Sub

        'Caso algum Pesquisa esteja aberto, não trata os atalhos das telas
        If Not _Pesquisa_Transportadora Is Nothing Then Exit Sub


        ' Resolves the screen that owns the focused element; shortcuts act on that instance.
        Dim Tela As UC_Tela_Transportadora = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of UC_Tela_Transportadora)(CType(e.OriginalSource, UIElement), Nothing)
        If Tela Is Nothing Then Exit Sub

        e.Handled = True

        If JaltaRio_Funcoes.Teclado.IsKeyDown(Keyboard.PrimaryDevice, JaltaRio_Funcoes.Teclado.Teclas_Sistema.Controle) = True Then

            Select Case e.Key


                ' Ctrl+P asks the general tab to fill the next code, only while Codigo is
                ' editable, that is on a new record.
                Case Key.P
                    If _UC_Geral.Codigo.IsEnabled = True Then
                        _UC_Geral.Codigo_Clicou_Proximo_Codigo()
                    End If

                Case Else
                    e.Handled = False

            End Select

        Else

            Select Case e.Key

                ' F1 opens help for this screen's Tela_Enum; F2 saves, F5 starts a new record,
                ' Escape closes, F11 goes to search, each only when its control is enabled.
                Case Key.F1
                    S9_Utilitarios_Dados.Arquivos_Ajuda.Abrir_Ajuda(Me.Tela_Enum)

                Case Key.F2
                    If Tela.B_Gravar.IsEnabled = True Then
                        Tela.B_Gravar.Focus()
                        Tela.B_Gravar.Gravar()
                    End If

                Case Key.F5
                    If B_Novo.IsEnabled = True Then
                        Tela.B_Novo.Focus()
                        Tela.B_Novo_Click()
                    End If

                Case Key.Escape
                    If Cabecalho.IsEnabled = True Then
                        Cabecalho.Fechar()
                    End If

                Case Key.F11
                    If B_Busca.IsEnabled = True Then
                        Tela.B_Busca_Click()
                    End If

                Case Else
                    e.Handled = False

            End Select


        End If

    End Sub
#End Region

#Region " Copiar Transportadora do Frete "

    ''' <summary>
    ''' Opens a carrier search so a new record can be filled from an existing carrier. It refuses
    ''' when a saved record is loaded (Ordem &gt; 0), so the copy always lands in a new row. The
    ''' search result arrives in Pesquisa_Transportadora_Copiar_Pesquisa_Concluida.
    ''' </summary>
    Private Sub B_Copiar_Frete_Click(sender As Object, e As RoutedEventArgs) Handles B_Copiar_Frete.Click

        'Impedindo de abrir uma transportadora, caso contrário iria gerar um Banco Inconsistente
        If _Controlador.Linha.Ordem > 0 Then
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", "Não é possível copiar transportadora com um registro selecionado." & vbCrLf & "Por favor, clique no botão Novo para utilizar essa função.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, B_Novo, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If


        'Carregando no Banco de Dados
        _DChecker.Forcar_Carregar(True)

        _Pesquisa_Transportadora = New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, Frete, Frete_Transportadora_Busca, Classe_Frete_Transportadora, UC_Tela_Frete)("Transportadoras - Busca", {"Busca_Simples_Frete"}, , , "Nome", New UC_Frete_Busca_Filtro_Transportadora)

        Dim CFiltro As Classe_Frete_Filtro

        ' The search's filter controller is cleared so a previous filter does not narrow this
        ' search.
        CFiltro = CType(_Pesquisa_Transportadora.Controlador, Classe_Frete).Controlador_Frete_Filtro

        CFiltro.Limpar_Propriedades()

        CFiltro = Nothing

        Dim UC_Pesquisa As UC_Frete_Busca_Filtro_Transportadora = _Pesquisa_Transportadora.UserControl_Filtro
        ' Hides the filter's save and clear buttons inside this selection search.
        UC_Pesquisa.B_Gravar.Visibility = Windows.Visibility.Collapsed
        UC_Pesquisa.B_Limpar.Visibility = Windows.Visibility.Collapsed


        ' Focus returns to B_Copiar_Frete when the selection closes.
        _Pesquisa_Transportadora.Abrir_Selecao(Tela_Raiz, Tela_em_Si, B_Gravar, , , B_Copiar_Frete)

    End Sub

    ''' <summary>
    ''' Clears the search field first so shortcuts work again even when the user cancels; a
    ''' selection copies the chosen carrier by its Ordem.
    ''' </summary>
    Private Sub Pesquisa_Transportadora_Copiar_Pesquisa_Concluida(Cancelado As Boolean, Entidade_Selecionada As Frete_Transportadora_Busca) Handles _Pesquisa_Transportadora.Terminou_Pesquisa

        _Pesquisa_Transportadora = Nothing

        If Cancelado Then
            Exit Sub
        End If

        Copiar_Transportadora(Entidade_Selecionada.Ordem)

    End Sub


#End Region

    ''' <summary>
    ''' The save button is enabled exactly while the dirty checker reports changes.
    ''' </summary>
    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Gravar.IsEnabled = e.Dirty
    End Sub

#Region " Gravar "

    ''' <summary>
    ''' Validates and saves the current row when B_Gravar asks to. A zero Ordem means an insert,
    ''' otherwise an update; the security check uses the matching permission. Any caught exception
    ''' sets e.Ocorreu_Erro and shows a dialog that selects the tab in Erro_Controle and focuses
    ''' ControleAba.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao

        ' Força o Foco no Botáo Gravar para Poder Validar os Campos
        B_Gravar.Focus()

        ' Default focus targets when an error names no known field: the new-record button on the
        ' general tab.
        Dim ControleAba As Object = B_Novo
        Dim Erro_Controle As UserControl = _UC_Geral

        Try

            Dim Incluir As Boolean = (_Tela_Busca.Controlador.Linha.Ordem = 0)

            ' Without insert or update permission for "Transportadoras" the save is flagged as
            ' failed and nothing is written.
            If Not Seguranca.Classe_Segurancas.Consultar_Seguranca(S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Ordem, "Transportadoras", If(Incluir, Classe_Segurancas.Tipo_Funcao.Incluir, Classe_Segurancas.Tipo_Funcao.Alterar), B_Gravar) Then
                e.Ocorreu_Erro = True
                Exit Sub
            End If

            'Limpa as mensagens de erro
            Funcoes.Limpa_Mensagens_Erro(Me)

            Dim cod_repetido As Long
            ' A positive result is the code of another record already using this name; execution
            ' continues to the save after the dialog is shown.
            cod_repetido = Controlador.Busca_Nome_Repetido(Controlador.Linha.Nome)

            If cod_repetido > 0 Then

                Dim Callback_DialogoNome As S9_Funcoes.Dialogo.CallBack_Opcional = Sub()

                                                                                        Slider_Menu.Seleciona_UserControl(Erro_Controle)
                                                                                        ControleAba.Focus()

                                                                                    End Sub

                S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", "O nome digitado já está em uso pelo código " & cod_repetido & ".", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, Nothing, Callback_DialogoNome, "", TextAlignment.Center, False, True, False)

            End If


            ' Detailed logging needs the branch setting and an existing record (Ordem > 0); old
            ' values are captured from the change tracker before Gravar_Linha so the log can
            ' compare Codigo, Nome and Inativo afterwards.
            Dim Gravar_Log_Detalhado As Boolean = (S9_Ambiente.Ambiente.Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado And Controlador.Linha.Ordem > 0)
            Dim log_detalhado As New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado
            If Gravar_Log_Detalhado Then
                log_detalhado.Registrar_Valores_Antigos(Controlador.Linha, Controlador.Contexto_Linha.ChangeTracker)

            End If

            ' Saving runs the controller's validation; the Catch blocks below map what it throws
            ' to field messages.
            _Tela_Busca.Controlador.Gravar_Linha()


            'Desabilita a textbox de Código
            _UC_Geral.Codigo.IsEnabled = False

            ' Restarts the dirty baseline so the just-saved values count as clean and B_Gravar is
            ' disabled again.
            _DChecker.Start()

            If Gravar_Log_Detalhado Then
                Dim Col_Comparar As New List(Of S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log)
                Col_Comparar.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log() With {.Nome_Campo_Comparar = "Codigo", .Nome_Campo_Apresentar = "Código"})
                Col_Comparar.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log() With {.Nome_Campo_Comparar = "Nome", .Nome_Campo_Apresentar = "Nome"})
                Col_Comparar.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log() With {.Nome_Campo_Comparar = "Inativo", .Nome_Campo_Apresentar = "Inativo"})

                log_detalhado.Gravar_Log_Detalhado(S9_Utilitarios_Dados.Funcoes_Util_Dados.Modulo_Log.Módulo_Outros,
                                                   S9_Ambiente.Enumerador.Tela_Origem_Logs.Tela_Transporte,
                                                   Col_Comparar,
                                                   " Registro " & _Controlador.Linha.Codigo)
            End If

            'Variável utilizada para a Gravação no Log
            If Incluir Then
                Dim Descricao As String = "Gravou o registro " & _Controlador.Linha.Codigo
                S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Outros,
                                                      S9_Classe_Dados.Util.Log.Enum.Telas.Transporte_Transportadora,
                                                      S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Atualizacao,
                                                      Descricao)
            Else

                Dim Descricao As String = "Alterou o registro " & _Controlador.Linha.Codigo
                S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Outros,
                                                     S9_Classe_Dados.Util.Log.Enum.Telas.Transporte_Transportadora,
                                                     S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Atualizacao,
                                                     Descricao)
            End If

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' For a blank required field, the matching control receives the message and becomes
            ' the focus target; unnamed fields keep the defaults.
            e.Ocorreu_Erro = True
            Select Case ex.Nome_Campo
                Case "Código"
                    ControleAba = _UC_Geral.Codigo
                    _UC_Geral.Codigo.Mensagem_Erro = ex.Message

                Case "Nome"
                    ControleAba = _UC_Geral.Nome
                    _UC_Geral.Nome.Mensagem_Erro = ex.Message

                Case "CNPJ"
                    ControleAba = _UC_Geral.CNPJ_Transportadora
                    _UC_Geral.CNPJ_Transportadora.Mensagem_Erro = ex.Message

                Case "Inscr. Estadual"
                    ControleAba = _UC_Geral.Ins_Estadual
                    _UC_Geral.Ins_Estadual.Mensagem_Erro = ex.Message

                Case "Telefone"
                    ControleAba = _UC_Geral.Telefone_Transportadora
                    _UC_Geral.Telefone_Transportadora.Mensagem_Erro = ex.Message

                Case "Fax"
                    ControleAba = _UC_Geral.Fax_Transportadora
                    _UC_Geral.Fax_Transportadora.Mensagem_Erro = ex.Message
                Case "CEP"
                    ControleAba = _UC_Geral.CEP
                    _UC_Geral.CEP.Mensagem_Erro = ex.Message

                Case "Endereço"
                    ControleAba = _UC_Geral.Endereco
                    _UC_Geral.Endereco.Mensagem_Erro = ex.Message

                Case "Número"
                    ControleAba = _UC_Geral.Numero
                    _UC_Geral.Numero.Mensagem_Erro = ex.Message

                Case "Complemento"
                    ControleAba = _UC_Geral.Complemento
                    _UC_Geral.Complemento.Mensagem_Erro = ex.Message

                Case "Bairro"
                    ControleAba = _UC_Geral.Bairro
                    _UC_Geral.Bairro.Mensagem_Erro = ex.Message

                Case "Estado"
                    ControleAba = _UC_Geral.Estado
                    _UC_Geral.Estado.Mensagem_Erro = ex.Message

                Case "Cidade"
                    ControleAba = _UC_Geral.Cidade
                    _UC_Geral.Cidade.Mensagem_Erro = ex.Message

                Case "País"
                    ControleAba = _UC_Geral.Pais_Busca
                    _UC_Geral.Pais_Busca.Mensagem_Erro = ex.Message

                ' For missing weight prices, the prices tab is selected on the first state whose
                ' prices are empty, when the controller reports one, and focus goes to the
                ' final-weight field.
                Case "Pesos"
                    If Controlador.Estado_Primeiro_Precos_Vazios IsNot Nothing Then
                        _UC_Precos.Combo_Estado.SelectedItem = Controlador.Estado_Primeiro_Precos_Vazios
                    End If

                    ControleAba = _UC_Precos.Peso_Final_Por_Peso
                    _UC_Precos.Peso_Final_Por_Peso.Mensagem_Erro = ex.Message
                    Erro_Controle = _UC_Precos

            End Select

            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, Nothing,
                                      Sub()


                                          Slider_Menu.Seleciona_UserControl(Erro_Controle)
                                          ControleAba.Focus()

                                      End Sub, "", TextAlignment.Center, False, True, False)

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            e.Ocorreu_Erro = True
            ' Incorrect-value errors only redirect focus for CNPJ and Nome; for Nome a fixed
            ' duplicate-name text replaces the exception message on the field.
            Select Case ex.Nome_Campo

                Case "CNPJ"
                    ControleAba = _UC_Geral.CNPJ_Transportadora
                    _UC_Geral.CNPJ_Transportadora.Mensagem_Erro = ex.Message

                Case "Nome"
                    ControleAba = _UC_Geral.Nome
                    _UC_Geral.Nome.Mensagem_Erro = "Já existe uma Transportadora com esse nome."

            End Select

            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, Nothing,
                                      Sub()


                                          Slider_Menu.Seleciona_UserControl(Erro_Controle)
                                          ControleAba.Focus()

                                      End Sub, "", TextAlignment.Center, False, True, False)

        Catch ex As JaltaRio_Classe_Dados.Excecoes.Chave_Duplicada
            ' A duplicate key is reported as a warning on the code field, and the dialog returns
            ' focus there.
            e.Ocorreu_Erro = True

            _UC_Geral.Codigo.Mensagem_Atencao = ex.Frase_Geral_Codigo

            Dim _Dialogo_Codigo As S9_Funcoes.Dialogo = Nothing

            _Dialogo_Codigo = New S9_Funcoes.Dialogo(Tela_Raiz, Tela_em_Si, "Atenção", ex.Frase_Geral_Codigo, Controle_Foco:=_UC_Geral.Codigo)

        Catch ex As Exception
            ' Any other failure shows its message and focuses ControleAba, which is still B_Novo
            ' unless a Catch changed it.
            e.Ocorreu_Erro = True
            Dim _Dialogo_Erro As S9_Funcoes.Dialogo = Nothing

            _Dialogo_Erro = New S9_Funcoes.Dialogo(Tela_Raiz, Tela_em_Si, "Atenção", ex.Message, Controle_Foco:=ControleAba)

        End Try


    End Sub

#End Region


#Region "Classe"


    ''' <summary>
    ''' Runs the handler body on the UI thread via the Dispatcher after the controller signals a
    ''' completed search, matching each Estados_Inserir entry to a Frete_Estado by Ordem.
    ''' </summary>
    Private Sub Classe_Frete_Transportadora_Pesquisa_Concluida(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles _Controlador.Classe_Frete_Transportadora_Pesquisa_Concluida

        Dispatcher.BeginInvoke(Sub()
                                   'Setando para os Estados o que estava gravado no registro
                                   For Each item As Classe_Frete_Transportadora.Classe_Estados_Inserir_Load In _Controlador.Estados_Inserir
                                       Dim cond As Predicate(Of S9_Classe_Dados.Frete_Estado) = Function(Estados As Frete_Estado) (Estados.Ordem = item.Cod_Estado)
                                       Dim elemento_selecionado As Frete_Estado = _Controlador.Frete_Estado.Find(cond)
                                   Next

                               End Sub)

    End Sub

#End Region

    ''' <summary>
    ''' Loads the record picked in the side list. An empty selection (-1), a refused discard, or
    ''' picking the record already shown are ignored. Editar searches by Ordem, and Setar_Foco with
    ''' that nonzero Ordem focuses Nome.
    ''' </summary>
    Private Sub Busca_Lateral_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Busca_Lateral.SelectionChanged

        If Busca_Lateral.SelectedIndex = -1 Then Exit Sub

        If DChecker.Confirma_Cancelar_Alteracoes(B_Gravar) = False Then Exit Sub

        If Controlador.Linha.Ordem = CType(Busca_Lateral.SelectedItem, Frete_Transportadora_Busca).Ordem Then Exit Sub

        Dim Ordem_Localizada As Integer = CType(Busca_Lateral.SelectedItem, Frete_Transportadora_Busca).Ordem

        ' Editar returns before its background lookup finishes, so the focus call below runs
        ' against the row being loaded.
        Editar(Ordem_Localizada, Volta_Primeira_Aba:=False, Procura_Codigo:=Ordem_Localizada, Usar_Ordem:=True)

        Setar_Foco(CType(Busca_Lateral.SelectedItem, Frete_Transportadora_Busca).Ordem)

    End Sub

#Region "Menu"

    ''' <summary>
    ''' Opens the carrier configuration screen with the controller's configuration object when the
    ''' configure-screen menu item is clicked; other menu items are ignored.
    ''' </summary>
    Private Sub Menu_Opcoes_Click(sender As Object, e As RoutedEventArgs)

        Dim Menu_Clicado As String = Funcoes.Menus.Retorna_Menu_Clicado(CType(e.OriginalSource, JaltaRioControls.JaltaRioMenuItem))

        '-----------------------------------------------------------------------------------
        'In Menu Configurar Tela
        If Menu_Clicado = "MENU_CONFIGURAR_TELA" Then


            'Abre a tela de Configuração
            Dim _Tela As New Tela_Transportadora_Configuracoes(Controlador.Controlador_Configuracoes)

            S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_Tela, Tela_Raiz, Tela_em_Si)

        End If
    End Sub

#End Region

    Private Sub Tela_Bloqueio_CTP_Loaded(sender As Object, e As RoutedEventArgs)

    End Sub

    ''' <summary>
    ''' Deletes the current record after a "Transporte" delete permission check and a Sim/Não
    ''' confirmation that defaults to Não. Deletion, logging and the return to a new record happen
    ''' inside the dialog's completion handler.
    ''' </summary>
    Private Sub B_Apagar_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar.Click

        If Not Seguranca.Classe_Segurancas.Consultar_Seguranca(S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Ordem, "Transporte", Classe_Segurancas.Tipo_Funcao.Apagar, B_Apagar) Then Exit Sub

        'Tela de Dialogo de Alerta
        Dim Dialogo As New S9_Funcoes.Dialogo(Tela_Raiz, Tela_em_Si, "Apagar", "Deseja apagar esse registro?",
                                              New String() {"Sim", "Não"},
                                              New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, Botao_Default:="Não")

        AddHandler Dialogo.Dialogo_Concluido, Sub(d As S9_Funcoes.Dialogo, args As S9_Funcoes.Dialogo_Concluido_EventArgs)

                                                  If d.Botao_Selecionado = "Não" Then
                                                      B_Apagar.Focus()
                                                      Exit Sub
                                                  End If

                                                  Try

                                                      '---------------------------------------------------------
                                                      Dim Codigo As Long = _Controlador.Linha.Codigo

                                                      Dim Descricao As String = "Ordem:" & _Controlador.Linha.Ordem _
                                                                                & " Código:" & _Controlador.Linha.Codigo _
                                                                                & " Nome:" & _Controlador.Linha.Nome


                                                      _Controlador.Apagar_Linha()


                                                      Grava_Log("Apagou registro: " & Codigo, S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log.Apagar)

                                                      S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Outros,
                                                                                         S9_Classe_Dados.Util.Log.Enum.Telas.Transporte_Transportadora,
                                                                                         S9_Classe_Dados.Util.Log.Enum.Acao_BASICO.Apagado,
                                                                                         Descricao)

                                                      'Inicializando para verificar Daqui pra Frente (Está em Modo de Edição/Insert)
                                                      _DChecker.Start()

                                                      B_Novo_Click()

                                                  Catch ex As JaltaRio_Classe_Dados.Excecoes.Falha_Insercao
                                                      S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, Me.B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)

                                                  Catch ex As JaltaRio_Classe_Dados.Excecoes.Falha_Exclusao
                                                      S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", ex.Mensagem_Geral, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, Me.B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)


                                                  Catch ex As Exception
                                                      S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, Me.B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)

                                                  End Try

                                              End Sub

    End Sub

    ''' <summary>
    ''' Writes an Info-level entry to the general log with this screen's Tela_Enum, the given type
    ''' and description, the current row's name and the current branch's Ordem.
    ''' </summary>
    Public Sub Grava_Log(Descricao As String, Tipo As S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log)
        Dim sTitulo As String = ""
        If Me.Tela_Busca Is Nothing Then
            Dim Pai As JaltaRioControls.JaltaRioTela_Acoplavel = _
                JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of JaltaRioControls.JaltaRioTela_Acoplavel)(Me)

            If Pai Is Nothing Then
                sTitulo = "[NÃO LOCALIZADO]"
            Else
                sTitulo = Pai.Titulo
            End If
        Else
            sTitulo = Me.Tela_Busca.Titulo
        End If

        S9_Utilitarios_Dados.Funcoes_Util_Dados.Gravar_Log(S9_Utilitarios_Dados.Funcoes_Util_Dados.Modulo_Log.Módulo_Outros,
                Me.Tela_Enum,
            Tipo, S9_Utilitarios_Dados.Funcoes_Util_Dados.Nivel_Log.Info,
            Descricao, Nothing, Nothing,
            _Controlador.Linha.Nome, S9_Ambiente.Ambiente.Filial_Atual.Instancia.Ordem, Nothing)
    End Sub

End Class
