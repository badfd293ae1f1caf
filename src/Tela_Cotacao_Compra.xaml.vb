' Edits one purchase quotation record inside a search screen. It ties together a controller, three
' tab user controls hosted by a slider menu, a side list of records and a dirty checker that
' tracks unsaved changes. Configura must run first: it takes the controller from the parent search
' screen (or creates one), links each tab back to this screen and binds the controller as
' DataContext. Editar and Novo load or reset the controller's current row, while the _Editando
' flag keeps the side list from starting a second load. Saving, deleting, closing the quotation
' and opening reports each pass through a permission check or an unsaved-changes confirmation and
' write log entries.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log
Imports S9_Excecao.Excecoes
Imports S9_Funcoes
Imports S9_Funcoes.Seguranca
Imports S9_Utilitarios_Dados
Imports Enum_Acao_BASICO = S9_Classe_Dados.Util.Log.Enum.Acao_BASICO
Imports Enum_Acao_INTERMEDIARIO = S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO

''' <summary>
''' Edit screen for a single purchase quotation; the parent search screen drives it through the
''' ITela_Edicao_Local members Configura, Editar, Novo and Setar_Foco.
''' </summary>
Public Class Tela_Cotacao_Compra

    Implements ITela_Edicao_Local

#Region "Atributos"
    ''' <summary>
    ''' Holds the current row (Linha) and its data context; when Configura receives a parent, this
    ''' is the same object as the parent's Controlador, so both screens see the same row.
    ''' </summary>
    Public WithEvents Controlador_Cotacao As Classe_Movimento_Cotacao_Compra

    Private _Espera_Circular As Espera_Circular
    ''' <summary>
    ''' Set only in Configura; Novo, Buscar, B_Fechar_Cotacao_Click and B_Apagar_Click dereference
    ''' it, so these need Configura to have been given a parent.
    ''' </summary>
    Private _Tela_Pai As Tela_Busca_Simples(Of S9DbContext, Movimento_Cotacao_Compra, Movimento_Cotacao_Compra, Classe_Movimento_Cotacao_Compra, Tela_Cotacao_Compra)

    Private _UC_Geral As PurchaseQuoteControl
    Private _UC_Gerar_Pedido As UC_Cotacao_Compra_Gerar_Pedido
    Private _UC_Lancar_Cotacoes As UC_Cotacao_Compra_Lancar_Cotacoes

    Public Event Editar_Terminou()

    Private _Espera_Circular_Editar As Espera_Circular
    ''' <summary>
    ''' True only while Editar runs; the side list's move and selection handlers check it so that
    ''' loading a record does not trigger another load or another discard prompt.
    ''' </summary>
    Private _Editando As Boolean = False

    ''' <summary>
    ''' Pausado suppresses change tracking during programmatic resets, and Start is called after a
    ''' record is created, loaded or saved; its IsDirty state drives B_Gravar through DirtyChanged.
    ''' </summary>
    Public WithEvents DChecker As New S9_DirtyChecker.DirtyChecker
#End Region


#Region "Propriedades"
    ''' <summary>
    ''' Always Cotacao_Compra; used to open the F1 help and to tag the legacy and detailed log
    ''' entries.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs
        Get

            Dim Origem As S9_Ambiente.Enumerador.Tela_Origem_Logs

            Origem = S9_Ambiente.Enumerador.Tela_Origem_Logs.Cotacao_Compra

            Return Origem

        End Get
    End Property

    Public ReadOnly Property Tela_Pai() As Tela_Busca_Simples(Of S9DbContext, Movimento_Cotacao_Compra, Movimento_Cotacao_Compra, Classe_Movimento_Cotacao_Compra, Tela_Cotacao_Compra)
        Get

            Return _Tela_Pai

        End Get

    End Property
#End Region


    ''' <summary>
    ''' The Static flag lives per instance, so focus and the dirty checker start only on the first
    ''' Loaded, even though WPF raises Loaded again each time the screen is re-added to the visual
    ''' tree.
    ''' </summary>
    Private Sub Tela_Cli_For_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Static Jah_Carregou_uma_vez As Boolean = False

        If Jah_Carregou_uma_vez Then Exit Sub
        Jah_Carregou_uma_vez = True

        Setar_Foco()

        DChecker.Start()

    End Sub


    ''' <summary>
    ''' Must run before any other member: it binds the controller and tab controls that every later
    ''' method uses.
    ''' </summary>
    Public Sub Configura(Tela_Pai As Tela_Busca_Simples) Implements ITela_Edicao_Local.Configura

        If Tela_Pai IsNot Nothing Then
            _Tela_Pai = Tela_Pai
            _Controlador_Cotacao = _Tela_Pai.Controlador
        End If

        ' Fallback when no parent was given or the parent had no controller, so later calls always
        ' have a controller to work with.
        If Controlador_Cotacao Is Nothing Then
            _Controlador_Cotacao = New S9_Classes.Classe_Movimento_Cotacao_Compra
        End If

        ' Each tab control is fetched from the slider menu by its type and given this screen as
        ' Tela_Pai so it can call back into it.
        _UC_Geral = Slider_Menu.Retorna_UserControl(Of PurchaseQuoteControl)()
        _UC_Geral.Tela_Pai = Me

        _UC_Gerar_Pedido = Slider_Menu.Retorna_UserControl(Of UC_Cotacao_Compra_Gerar_Pedido)()
        _UC_Gerar_Pedido.Tela_Pai = Me

        _UC_Lancar_Cotacoes = Slider_Menu.Retorna_UserControl(Of UC_Cotacao_Compra_Lancar_Cotacoes)()
        _UC_Lancar_Cotacoes.Tela_Pai = Me

        ' DataContext is the controller, so bindings in every tab resolve against its properties;
        ' the second assignment leaves Tela_Raiz as the container the checker watches.
        DChecker.Container = Me.Tela_Em_Si
        Me.DataContext = _Controlador_Cotacao
        DChecker.Container = Me.Tela_Raiz

    End Sub

    ''' <summary>
    ''' Loads a record by its Ordem. Novo clears the screen first, then a background task finds the
    ''' row, and focus is placed afterwards on the UI thread before Editar_Terminou is raised.
    ''' </summary>
    Public Async Sub Editar(Valor_Localizar As Object, Optional Volta_Primeira_Aba As Boolean = True, Optional Procura_Codigo As Object = 0, Optional Usar_Ordem As Boolean = False) Implements ITela_Edicao_Local.Editar

        If Valor_Localizar < 0 Then Exit Sub

        ' Sets pt-BR as the culture of the calling thread so dates and numbers format the
        ' Brazilian way.
        Dim lingua = System.Windows.Markup.XmlLanguage.GetLanguage("pt-BR")
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo(lingua.IetfLanguageTag)

        If IsNothing(Valor_Localizar) Then
            Valor_Localizar = 0
        End If

        Dim Codigo_Procurado As Object = Valor_Localizar

        ' Zero, -1 or a non-numeric value falls back to the Ordem of the side list's selected
        ' item; for example, Editar(0) with a selected item of Ordem 15 loads record 15.
        If Codigo_Procurado Is Nothing OrElse IsNumeric(Codigo_Procurado) = False OrElse Codigo_Procurado = 0 OrElse Codigo_Procurado = -1 Then
            Codigo_Procurado = DirectCast(Busca_Lateral.SelectedItem, Movimento_Cotacao_Compra).Ordem
        End If

        ' Raised before Novo so that the Busca_Lateral.Limpar call inside Novo cannot start a
        ' selection-driven load.
        _Editando = True

        ' A nonzero code makes Novo skip creating a new row and skip restarting the dirty checker,
        ' so only the screen is cleared.
        Novo(False, Codigo_Procurado)

        ' The lookup runs off the UI thread; the context is cleared first so Acha1 reads fresh
        ' data instead of cached entities.
        Await Task.Run(Sub()
                           Controlador_Cotacao.Limpa_Contexto_Linha()

                           If Controlador_Cotacao.Acha1(Codigo_Procurado) = False Then
                               ' UI work from the background task must be marshalled through the
                               ' Dispatcher; the not-found message only appears when the caller
                               ' passed 0.
                               Dispatcher.BeginInvoke(Sub()
                                                          If Valor_Localizar = 0 Then
                                                              Tela_Pai.Controlador.Nova_Linha()
                                                              Dialogo_Modal.Mostrar("Atenção", "O registro não foi encontrado.", B_Novo, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Pequeno)
                                                              Me._UC_Geral.Text_Descricao.Focus()
                                                          End If
                                                      End Sub)
                           Else
                               ' Runs on the worker thread, so Grava_Log_V2 is called there, not
                               ' on the UI thread.
                               Grava_Log_V2(Enum_Acao_INTERMEDIARIO.Consultado, "Encontrou um Registro Descrição:" & Me.Controlador_Cotacao.Linha.Descricao)
                           End If
                       End Sub)

        ' Ordem 0 means no saved row is loaded, so focus goes to the general tab's description;
        ' otherwise it moves to the next focusable control.
        If Controlador_Cotacao.Linha.Ordem = 0 Then
            Setar_Foco(Codigo_Procurado)
        Else
            Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
        End If

        _Editando = False

        ' Raised after _Editando is cleared, so handlers can already move the side list without
        ' being blocked.
        RaiseEvent Editar_Terminou()

    End Sub


    ''' <summary>
    ''' Returns False only when the user refuses to discard unsaved changes; in every other case it
    ''' resets the screen and returns True.
    ''' </summary>
    Public Function Novo(Optional Verificar_DChecker As Boolean = False, Optional Novo_Codigo As Object = 0, Optional Ignorar_Foco As Boolean = False) As Boolean Implements ITela_Edicao_Local.Novo

        ' With no parent element the screen is not shown yet, so the parent is asked to display
        ' the edit screen first.
        If Me.Parent Is Nothing Then
            Tela_Pai.Exibe_Tela_Edicao()
        End If

        If Verificar_DChecker = True Then
            If DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) = False Then Return False
        End If

        Funcoes.Limpa_Mensagens_Erro(_UC_Geral)

        B_Gravar.Ocultar_Gravado()

        Busca_Lateral.Limpar(True)

        ' A new row is only created when no code is given, and the checker is paused so that this
        ' reset does not count as a user change.
        If Novo_Codigo = 0 Then
            DChecker.Pausado = True
            Controlador_Cotacao.Nova_Linha()
        End If

        If Ignorar_Foco = False Then
            Me.Slider_Menu.Seleciona_UserControl(Of PurchaseQuoteControl)(DirectCast(Nothing, PurchaseQuoteControl), Nothing)
        End If

        ' Menu items stay disabled for an unsaved quotation; Libera_Menu re-enables them after a
        ' successful save.
        Slider_Menu.Habilita_Desabilita_Items(Of PurchaseQuoteControl)(False, Nothing)

        Setar_Foco(Novo_Codigo, Ignorar_Foco)

        DChecker.Pausado = False

        ' The checker restarts only for a new blank row; Editar's path leaves the restart to later
        ' code.
        If Novo_Codigo = 0 Then DChecker.Start()

        Grava_Log_V2(Enum_Acao_INTERMEDIARIO.Consultado, "Limpou a Tela")

        Return True

    End Function

    ''' <summary>
    ''' Cancels the move while the list is disabled or a load is running; otherwise the user
    ''' decides, and an accepted move pauses the checker so the incoming record is not marked dirty.
    ''' </summary>
    Private Sub Busca_Lateral_Preparando_Para_Mover(sender As Object, ByRef e As JaltaRioControls.Preparando_Para_MoverEventArgs) Handles Busca_Lateral.Preparando_Para_Mover

        If Busca_Lateral.IsEnabled = False OrElse _Editando = True Then e.Cancelar_Mover = True : Exit Sub

        e.Cancelar_Mover = Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)

        If e.Cancelar_Mover = False Then
            _DChecker.Pausado = True
        End If

    End Sub

    Private Sub Busca_Lateral_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Busca_Lateral.SelectionChanged

        ' Index -1 occurs when the list is cleared, for example by Busca_Lateral.Limpar in Novo.
        If Busca_Lateral.SelectedIndex = -1 Then Exit Sub
        If _Editando Then Exit Sub
        If _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) = False Then Exit Sub

        ' Selecting the record already on screen does not reload it.
        If Controlador_Cotacao.Linha.Ordem = DirectCast(Busca_Lateral.SelectedItem, Movimento_Cotacao_Compra).Ordem Then Exit Sub

        ' Volta_Primeira_Aba False keeps the current tab; Usar_Ordem True marks the value as an
        ' Ordem.
        Editar(DirectCast(Busca_Lateral.SelectedItem, Movimento_Cotacao_Compra).Ordem, False, 0, True)

    End Sub

    Public Sub Libera_Menu()

        Slider_Menu.Habilita_Desabilita_Items(True, Nothing)

    End Sub

    Public Sub Setar_Foco(Optional Valor_Localizar As Object = 0, Optional Ignorar_Foco As Boolean = False) Implements ITela_Edicao_Local.Setar_Foco

        ' Novo passes Ignorar_Foco through here, so a caller that wants no tab change also gets no
        ' focus change.
        If Ignorar_Foco = True Then Exit Sub

        ' On the general tab the description text is selected so typing replaces it; on any other
        ' tab focus moves into that tab's first focusable control.
        If Slider_Menu.SelectedItem IsNot Nothing AndAlso Me.Slider_Menu.SelectedItem.UserControl.Equals(_UC_Geral) Then
            _UC_Geral.Focus()
            _UC_Geral.Text_Descricao.Focus()
            _UC_Geral.Text_Descricao.SelectAll()
        Else
            DirectCast(Me.Slider_Menu.SelectedItem, JaltaRioControls.JaltaRioSliderItem).UserControl.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
        End If

    End Sub

    Public Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As JaltaRioControls.ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar

        ' Closing is cancelled when the user chooses to keep unsaved changes.
        e.Cancelar = Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)

    End Sub


    Private Sub Tela_Cotacao_Compra_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Marked handled up front; Case Else resets it so keys without a shortcut still reach
        ' other handlers.
        e.Handled = True

        Select Case e.Key

            Case Key.F1

                S9_Utilitarios_Dados.Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)

            Case Key.F2
                ' B_Gravar is enabled only while the checker reports changes, so F2 does nothing
                ' on a clean record.
                If B_Gravar.IsEnabled = True Then
                    B_Gravar.Gravar(False)
                    B_Novo.Focus()
                End If


            Case Key.Escape
                Me.Botoes_Controle_Tela.Fechar()

            Case Key.F11
                If B_Buscar.IsEnabled = True AndAlso Tela_Pai IsNot Nothing Then
                    B_Buscar_Click()
                End If


            Case Else
                e.Handled = False

        End Select

    End Sub

#Region "Rotinas"

    ''' <summary>
    ''' Runs when B_Gravar saves. e.Ocorreu_Erro starts True, so a failed permission check or an
    ''' exception both report failure; it becomes False only after Gravar succeeds.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao

        e.Ocorreu_Erro = True

        Dim Controle_Foco As Control = B_Gravar
        Dim UC_Foco As UserControl = _UC_Geral

        Dim D As Dialogo = Nothing

        Try

            ' Captured before Gravar so the branch after the save reflects whether the row was new
            ' before saving.
            Dim Eh_Nova_Cotacao As Boolean = (Me.Controlador_Cotacao.Linha.Ordem = 0)

            ' New rows need the Incluir right and existing ones the Alterar right; a denial leaves
            ' the error flag set.
            If Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem,
                               "Cotacao_Compra",
                               If(Me.Controlador_Cotacao.Linha.Ordem = 0, Classe_Segurancas.Tipo_Funcao.Incluir, Classe_Segurancas.Tipo_Funcao.Alterar),
                               B_Gravar, "", True) = False Then e.Ocorreu_Erro = True : Exit Sub

            Dim Grava_Log_Detalhado As Boolean = Ambiente.Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado

            Dim Log_Detalhado As New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado

            If Grava_Log_Detalhado Then
                ' Old values are read from the change tracker before Gravar, which is why the
                ' detailed log is written only after the save.
                Log_Detalhado.Registrar_Valores_Antigos(Me.Controlador_Cotacao.Linha, Me.Controlador_Cotacao.Contexto_Linha.ChangeTracker)
            End If

            Controlador_Cotacao.Gravar()

            Me.Libera_Menu()

            e.Ocorreu_Erro = False

            ' Restarted after the save so the checker tracks further edits of the saved record.
            DChecker.Start()

            Dim Log_Descricao As String

            Log_Descricao = "Ordem:" & Controlador_Cotacao.Linha.Ordem & " Nome:" & Me.Controlador_Cotacao.Linha.Descricao

            ' A new quotation sends focus to the product search; an existing one focuses according
            ' to the current tab.
            If Eh_Nova_Cotacao Then
                Seta_Foco_Produto()

                Grava_Log(Controlador_Cotacao.Linha.Descricao, Funcoes_Util_Dados.Tipo_Log.Inclusao)

                Grava_Log_V2(Enum_Acao_INTERMEDIARIO.Gravado, "Iniciada uma Cotação. Descrição: " & Me.Controlador_Cotacao.Linha.Descricao)
            Else

                Seta_Foco_Aba()

                Grava_Log(Controlador_Cotacao.Linha.Descricao, Funcoes_Util_Dados.Tipo_Log.Alteracao)

                Grava_Log_V2(Enum_Acao_INTERMEDIARIO.Gravado, "Gravou uma Cotação. Descrição: " & Me.Controlador_Cotacao.Linha.Descricao)
            End If

            If Grava_Log_Detalhado Then

                ' Each entry pairs a property name to compare with the label shown in the detailed
                ' log.
                Dim Lista_Coleta As New List(Of S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log)

                Lista_Coleta.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Data_Inicio", .Nome_Campo_Apresentar = "Data de Início"})
                Lista_Coleta.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Data_Fim", .Nome_Campo_Apresentar = "Data de Fim"})
                Lista_Coleta.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Descricao", .Nome_Campo_Apresentar = "Descrição"})
                Lista_Coleta.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Ordem_Filial", .Nome_Campo_Apresentar = "Ordem da Filial"})

                Log_Detalhado.Gravar_Log_Detalhado(S9_Utilitarios_Dados.Funcoes_Util_Dados.Modulo_Log.Movimentos, Tela_Enum, Lista_Coleta, " Registro " & Me.Controlador_Cotacao.Linha.Ordem)

            End If

        Catch ex As Exception

            D = New Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Gravar, False, "", True, False)

        End Try

        ' After the error dialog closes, the general tab is selected and focus returns to the save
        ' button.
        If D Is Nothing = False Then
            AddHandler D.Dialogo_Concluido, Sub(Dialogo_Mensagem As Dialogo, Parametros As Dialogo_Concluido_EventArgs)
                                                Slider_Menu.Seleciona_UserControl(UC_Foco, Controle_Foco)
                                            End Sub
        End If

    End Sub

    Public Sub Seta_Foco_Produto()

        Me._UC_Geral.Produto_Busca.Focus()
    End Sub

    Public Sub Seta_Foco_Aba()

        ' An index that no Case matches leaves focus where it is.
        Select Case Slider_Menu.SelectedIndex
            Case 0
                'aba Geral
                Me._UC_Geral.Produto_Busca.Focus()
            Case 1
                'aba Lançar Cotações
                _UC_Lancar_Cotacoes.Lista_Fornecedor.SelectedIndex = 0
                B_Novo.Focus()
            Case 3
                'aba Gerar Pedido
                _UC_Gerar_Pedido.Combo_Tipo.Focus()
        End Select

    End Sub

    Private Sub B_Novo_Click() Handles B_Novo.Click
        ' True makes Novo ask before discarding unsaved changes.
        Novo(True)
    End Sub

    Private Sub B_Buscar_Click() Handles B_Buscar.Click
        Buscar()
    End Sub

    ''' <summary>
    ''' Returns to the search list: the screen is disabled and removed from the parent, but only if
    ''' the user accepts losing unsaved changes.
    ''' </summary>
    Private Sub Buscar()

        If DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) = False Then Exit Sub

        Me.IsEnabled = False
        Tela_Pai.Remove_Tela()

    End Sub


    Private Sub DChecker_DirtyChanged(sender As DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles DChecker.DirtyChanged
        ' Keeps the save button enabled exactly while the record has unsaved changes.
        B_Gravar.IsEnabled = DChecker.IsDirty
    End Sub


    Private Sub B_Fechar_Cotacao_Click(sender As Object, e As RoutedEventArgs) Handles B_Fechar_Cotacao.Click

        '''-------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Esta tras bem simples, inicializa e exibe uma caixa de diálogo com 
        ''' duas opções Sim e Não. Quando terminar ele executa a função Fechar_Cotacao
        ''' do controlador da Cotação
        ''' </summary>
        '''-------------------------------------------------------------------------------------------------

        Dim D As New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Remover", "Após fechar a cotação nenhuma alteração poderá ser feita. Deseja continuar?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.B_Fechar_Cotacao, False, "", True, False)

        AddHandler D.Dialogo_Concluido, Sub(Dialogo_Mensagem As Dialogo, Parametros As Dialogo_Concluido_EventArgs)

                                            ' Any choice other than "Não" goes on to close the
                                            ' quotation.
                                            If Dialogo_Mensagem.Botao_Selecionado = "Não" Then Exit Sub

                                            Try
                                                ' Uses the parent's controller, which Configura made
                                                ' the same object as Controlador_Cotacao, so the log
                                                ' below describes the row just closed.
                                                Me.Tela_Pai.Controlador.Fechar_Cotacao()
                                                Grava_Log_V2(Enum_Acao_INTERMEDIARIO.Consultado, "Fechou a Cotação. Descrição: " &
                                                                       Me.Controlador_Cotacao.Linha.Descricao)
                                            Catch ex As Exception
                                                Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Erro", "Um erro ocorreu ao tentar fechar a cotação: " & ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
                                            End Try

                                        End Sub

    End Sub

    ''' <summary>
    ''' Each call replaces _Espera_Circular, so Remove_Espera_Circular hides the most recently shown
    ''' indicator.
    ''' </summary>
    Public Sub Insere_Espera_Circular()

        _Espera_Circular = New Espera_Circular With {
            .Focusable = False,
            .IsTabStop = False
        }

        Modulo_Animacoes.Exibir_Tela(_Espera_Circular, Me.Tela_Raiz, Me.Tela_Em_Si, False, 200, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    Public Sub Remove_Espera_Circular(Optional Callback_Retorno As Animacoes.Opacidade_CallBack = Nothing)

        Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 200, 0, True, Callback_Retorno, False, Nothing)

    End Sub

    Private Sub B_Relatorios_Click(sender As Object, e As RoutedEventArgs) Handles B_Relatorios.Click

        ' Reports are blocked while there are unsaved changes.
        If DChecker.IsDirty Then

            Dialogo.Exibir(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Atenção", "Existem alterações que não foram gravadas. Favor Corrigir.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Relatorios, Nothing, "", TextAlignment.Center, False, True, False)

            Exit Sub

        End If

        Try
            Dim UC_Rel As New PurchaseQuoteReportsControl

            UC_Rel.Tela_Pai = Me

            Modulo_Animacoes.Exibir_Tela(UC_Rel, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

            ' Focus returns to the reports button when the reports screen closes.
            AddHandler UC_Rel.Fechou_Tela, Sub() B_Relatorios.Focus()


            Grava_Log_V2(Enum_Acao_INTERMEDIARIO.Consultado, "Abriu a Tela de Relatórios de Cotação de compra. Descrição: " &
                            Me.Controlador_Cotacao.Linha.Descricao)
        Catch ex_v As Validacao.Campo_Incorreto
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex_v.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Relatorios, Nothing, "", TextAlignment.Center, False, True, False)
        Catch ex As Exception
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Relatorios, Nothing, "", TextAlignment.Center, False, True, False)
        End Try

    End Sub

    Private Sub B_Apagar_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar.Click

        ' Deleting needs the Excluir right; a denial exits before the confirmation dialog is
        ' created.
        If Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem,
                               "Cotacao_Compra",
                               Classe_Segurancas.Tipo_Funcao.Excluir,
                               B_Apagar, "", True) = False Then
            Exit Sub
        End If

        Try

            Dim D As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", "Tem certeza que deseja apagar esta cotação?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, False, "", True, False)

            AddHandler D.Dialogo_Concluido, Sub(Dialogo_Apagar As Dialogo, Ret As Dialogo_Concluido_EventArgs)

                                                If Dialogo_Apagar.Botao_Selecionado = "Não" Then Exit Sub

                                                Try

                                                    ' Built before Apagar_Linha so the log still has the
                                                    ' deleted row's Ordem and description.
                                                    Dim Log_Descricao As String = "Ordem:" & Controlador_Cotacao.Linha.Ordem & " Nome:" & Me.Controlador_Cotacao.Linha.Descricao

                                                    Controlador_Cotacao.Apagar_Linha()

                                                    Grava_Log_V2(Enum_Acao_BASICO.Excluido, Log_Descricao)

                                                    ' The list is refreshed with the parent's current
                                                    ' search text, then Buscar returns to the search
                                                    ' screen.
                                                    Me.Controlador_Cotacao.Pesquisar(Me.Tela_Pai.Buscar.Text)
                                                    Me.Buscar()

                                                Catch ex As Exception

                                                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)

                                                End Try

                                            End Sub

        Catch ex As Exception

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)

        End Try

    End Sub


    ''' <summary>
    ''' Legacy log entry in the Compras module, keyed by the current row's Ordem and the current
    ''' branch.
    ''' </summary>
    Public Sub Grava_Log(Descricao As String, Tipo As Funcoes_Util_Dados.Tipo_Log)
        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Compras, Me.Tela_Enum, Tipo, 0, Descricao, Me.Controlador_Cotacao.Linha.Ordem, 0, "", Ambiente.Filial_Atual.Instancia.Ordem, 0, False)
    End Sub

    ''' <summary>
    ''' Overloads differ only by the action enum type; both write to the Compras module under the
    ''' Cotacao_Compra screen.
    ''' </summary>
    Public Sub Grava_Log_V2(Tipo As S9_Classe_Dados.Util.Log.Enum.Acao_BASICO, Texto As String)
        S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Compras, S9_Classe_Dados.Util.Log.Enum.Telas.Cotacao_Compra, Tipo, Texto)
    End Sub

    Public Sub Grava_Log_V2(Tipo As S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO, Texto As String)
        S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Compras, S9_Classe_Dados.Util.Log.Enum.Telas.Cotacao_Compra, Tipo, Texto)
    End Sub

#End Region


End Class
