' Drives an editing screen for one record, which has a configuration name and a text, split across
' three panels hosted in a slider menu. Each panel shares one controller, which is set as the
' screen's DataContext and holds the current row. A change detector watches the host grid to
' enable saving and to guard leaving with unsaved edits. Saving and deleting first pass a per-user
' permission check and then write an audit log entry. The Loaded handler must run before the other
' methods, because it wires the panel fields, the controller row and the change detector that they
' use.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class Tela_Envio_Email_Impressao_Cartas
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

#Region "Propriedades"

    ''' <summary>
    ''' Screen identifier passed to the help lookup on F1 and to every audit log entry written by
    ''' Grava_Log.
    ''' </summary>
    Public Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs = S9_Ambiente.Enumerador.Tela_Origem_Logs.Tela_Envio_Email_Impressao_Cartas

    ' Variável para Espera Circular
    ' Criação: 06/07/2023
    Dim _Espera_Circular As S9_Funcoes.Espera_Circular

    ' Variável do detector de alterações
    ' Criação: 03/08/2023
    Private WithEvents _DChecker As S9_DirtyChecker.DirtyChecker
    ''' <summary>
    ''' Exposes the change detector, which stays Nothing until the Loaded handler creates it.
    ''' </summary>
    Public ReadOnly Property DChecker As S9_DirtyChecker.DirtyChecker
        Get
            Return _DChecker
        End Get
    End Property

    ' Controladora de Dados
    ' Criação: 06/07/2023
    Private WithEvents _Controlador As S9_Classes.Classe_Envia_Emails_Impressao_Cartas
    ''' <summary>
    ''' Created lazily on first access, so every caller, including the background task in Editar,
    ''' shares the same instance.
    ''' </summary>
    Public ReadOnly Property Controlador As S9_Classes.Classe_Envia_Emails_Impressao_Cartas
        Get
            If _Controlador Is Nothing Then _Controlador = New S9_Classes.Classe_Envia_Emails_Impressao_Cartas

            Return _Controlador
        End Get
    End Property

#End Region

    ''' <summary>
    ''' References to the three hosted panels, filled once in the Loaded handler; Editar, Novo and
    ''' Setar_Foco dereference them and so need Loaded to have run.
    ''' </summary>
    Private _UC_Texto As UC_Envio_Email_Impressao_Cartas_Texto
    Private _UC_Substituicoes As UC_Envio_Email_Impressao_Cartas_Substituicoes
    Private _UC_Finalizar As UC_Envio_Email_Impressao_Cartas_Finalizar

#Region "Métodos"

    ''' <summary>
    ''' Loads the record found by Valida_Localizar into the controller off the UI thread, then
    ''' re-selects the current panel and focuses the first field when an existing row is shown.
    ''' </summary>
    Public Shadows Async Sub Editar(ByVal Valor_Localizar As Object, Optional ByVal Volta_Primeira_Aba As Boolean = True, Optional Procura_Codigo As Object = 0, Optional Usar_Ordem As Boolean = False)

        Try
        ' The lookup runs on a worker thread; an exception thrown inside it resurfaces at this
        ' Await and is caught below.
        Await Task.Run(
            Sub()
                If Not Controlador.Acha1(CInt(Valor_Localizar), Usar_Ordem) Then
                    ' UI work is marshalled back to the dispatcher and is queued rather than
                    ' awaited, so it can run after the rest of Editar has already continued.
                    Dispatcher.BeginInvoke(
                        Sub()
                            ' When no code to search was given, an unmatched lookup resets to a
                            ' blank row and tells the user; otherwise the not-found case stays
                            ' silent.
                            If Procura_Codigo = 0 Then
                                Controlador.Nova_Linha()

                                S9_Funcoes.Dialogo_Modal.Mostrar("Atenção",
                                                                 "O registro não foi encontrado.",
                                                                 B_Novo,
                                                                 Nothing,
                                                                 Nothing,
                                                                 False, "OK",
                                                                 S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno)
                            End If
                        End Sub)
                End If
            End Sub)

        Catch ex As Exception

            S9_Funcoes.Dialogo.Exibir(Tela_Raiz,
                                      Tela_Em_Si,
                                      "Atenção",
                                      ex.Message,
                                      Nothing,
                                      Nothing,
                                      False,
                                      "",
                                      S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno,
                                      Nothing,
                                      B_Novo,
                                      Nothing,
                                      "",
                                      TextAlignment.Center,
                                      False,
                                      True,
                                      False)
            ' Stops here so that panel re-selection and focusing are skipped after a failed
            ' lookup.
            Return

        End Try

        ' Captura o UserControl que está selecionado
        Dim UC = CType(Slider_Menu.SelectedItem, JaltaRioControls.JaltaRioSliderItem).UserControl

        ' Matches the selected panel by control name and selects that same panel again by type, so
        ' the slider refreshes whichever page the user was on.
        Select Case CType(UC, Object).Name
            Case _UC_Texto.Name
                Slider_Menu.Seleciona_UserControl(Of UC_Envio_Email_Impressao_Cartas_Texto)()
            Case _UC_Substituicoes.Name
                Slider_Menu.Seleciona_UserControl(Of UC_Envio_Email_Impressao_Cartas_Substituicoes)()
            Case _UC_Finalizar.Name
                Slider_Menu.Seleciona_UserControl(Of UC_Envio_Email_Impressao_Cartas_Finalizar)()
        End Select

        Dispatcher.BeginInvoke(
            Sub()
                ' A row with Ordem above zero is a stored record, so focus only moves for a found
                ' record; for example, a blank row from Nova_Linha keeps Ordem 0 and is skipped
                ' here.
                If Controlador.Linha.Ordem > 0 Then Setar_Foco(False)
            End Sub)

    End Sub

    ''' <summary>
    ''' Resets the screen to a blank record on the first panel; with Verificar_DChecker set, the
    ''' user can abort the reset if there are unsaved changes.
    ''' </summary>
    Public Overloads Sub Novo(Optional ByVal Verificar_DChecker As Boolean = False,
                                 Optional Novo_Codigo As Object = 0,
                                 Optional Ignorar_Foco As Boolean = False)

        '''''''''''''''''''''''''''''''
        ' Confere Dirty antes de sair '
        '''''''''''''''''''''''''''''''
        If Verificar_DChecker Then
            ' Returning here leaves the current record and panel untouched when the user chooses
            ' to keep the pending edits.
            If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Return
        End If

        ' Seleciona o primeiro menu na hora de dar um novo
        Slider_Menu.Seleciona_UserControl(Of UC_Envio_Email_Impressao_Cartas_Texto)(Nothing, Nothing)

        ' A nonzero Novo_Codigo keeps the current row and leaves the change detector as it is, so
        ' it is neither paused nor restarted.
        If Novo_Codigo = 0 Then
            ' Pausa o DirtyChecker para evitar notificação de alterações
            _DChecker.Pausado = True

            ' The detector is paused around Nova_Linha so that clearing the bound fields does not
            ' count as a user edit.
            Controlador.Nova_Linha()
        End If

        ' Limpa todas as mensagens de erro
        Call S9_Funcoes.Funcoes.Limpa_Mensagens_Erro(Me)

        ' Oculta a mensagem de Gravado com Sucesso
        B_Gravar.Ocultar_Gravado()

        ' Deixa o campo Código Editável
        _UC_Texto.Nome_Configuracao.IsEnabled = True

        ' Restarting after the reset makes the blank row the new baseline, so B_Gravar stays
        ' disabled until the user types.
        If Novo_Codigo = 0 Then
            ' Despausa o DirtyChecker
            _DChecker.Start()
        End If

        ''''''''''''''''''''''''''''
        '  Seta o Controle de Foco '
        ''''''''''''''''''''''''''''
        Setar_Foco(Ignorar_Foco)

    End Sub

    ''' <summary>
    ''' Puts the cursor on the name field of the text panel, switching to that panel first if
    ''' another one is showing.
    ''' </summary>
    Sub Setar_Foco(Optional ByVal Ignorar_Foco As Boolean = False)

        If Not Slider_Menu.SelectedItem Is Nothing AndAlso
            Slider_Menu.SelectedItem.UserControl.Equals(_UC_Texto) Then

            _UC_Texto.Focus()
            _UC_Texto.Nome_Configuracao.Focus()
            ' Selecting all text lets the user overwrite the name by typing straight away.
            _UC_Texto.Nome_Configuracao.SelectAll()
        Else
            ' Troca o selecionado para o UC_Texto
            Slider_Menu.Seleciona_UserControl(Of UC_Envio_Email_Impressao_Cartas_Texto)(Nothing, Nothing)

            ' After the switch, focus goes to the first focusable element inside the newly
            ' selected panel, because the name field may not be ready to take focus directly.
            CType(Slider_Menu.SelectedItem, JaltaRioControls.JaltaRioSliderItem).UserControl.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))

        End If

    End Sub

#End Region

#Region "Botões de Ação"

    '''''''''''''''''''''''''''''''''''
    ' DChecker ativa e desativa botão '
    '''''''''''''''''''''''''''''''''''
    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged

        ' Without the corporate security flag the save button's enabled state is left unchanged by
        ' edits.
        If Not S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate Then Return

        ' The save button follows the dirty state, so it is enabled only while unsaved changes
        ' exist.
        B_Gravar.IsEnabled = e.Dirty

    End Sub

    Private Sub B_Novo_Click() Handles B_Novo.Click

        ' Passes True so that pressing New asks before discarding unsaved edits.
        Call Novo(True)

    End Sub

    ''' <summary>
    ''' Handles the save request: it checks permission, saves, resets the change baseline and logs
    ''' the save; on failure it sets e.Ocorreu_Erro and shows the message, focusing the offending
    ''' field.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao

        ' The save button is the default focus target for the error dialog unless a required-field
        ' error points to a specific field.
        Dim Ctrl_Foco As Control = B_Gravar
        Dim Ocorreu_Erro As String = String.Empty

        Try
            ' Captured before Gravar_Linha so that the permission check and the log wording both
            ' reflect whether the row was new when saving began.
            Dim Insercao As Boolean = Controlador.Linha.Ordem = 0

            If Not S9_Funcoes.Seguranca.Classe_Segurancas.Consultar_Seguranca(S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Ordem,
                                                                              "Envio_Email_Impressao_Cartas",
                                                                              If(Insercao,
                                                                                 S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao.Insercao,
                                                                                 S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao.Edicao),
                                                                              B_Gravar,
                                                                              "",
                                                                              True) Then

                ' Marks the save as failed and skips the error dialog below, because the
                ' permission check is given the save button and a flag to handle its own feedback.
                e.Ocorreu_Erro = True
                Return
            End If

            ' Exceptions from here, including required-field validation, jump to the Catch blocks
            ' and then fall through to the error dialog.
            Controlador.Gravar_Linha()

            ' Como toda gravação é feita via transaction, o DirtyChecker irá reinicar, removendo alterações
            _DChecker.Start()

            ' Desabilita o campo Codigo
            _UC_Texto.Nome_Configuracao.IsEnabled = False

            ''''''''''''''''''''''''''''''
            ' Seta o Foco do Novo Botão '
            ''''''''''''''''''''''''''''''
            B_Novo.Focus()

            'Grava log -------------------------------------------------------------------------------
            'Data: 14/02/2024 ********************************************************************
            If S9_Ambiente.Ambiente.Filial_Atual.Instancia.Gravar_Log Then
                ' A log entry is written only when the current branch has logging turned on.
                Dim _Desc_Log As String

                ' For example, a row that had Ordem 0 logs "Gravou um novo registro - Configuração
                ' " followed by its name.
                _Desc_Log = IIf(Insercao, "Gravou um novo registro", "Alterou um registro")

                Grava_Log(_Desc_Log + " - Configuração " + Controlador.Linha.Nome_Configuracao, S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log.Alteracao)

            End If

            ' The success path returns here so that the shared error dialog after the Try is shown
            ' only when an exception occurred.
            Return

        Catch exp As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco

            e.Ocorreu_Erro = True
            Ocorreu_Erro = exp.Message

            ' Maps the reported field name to its control so that the dialog returns focus there;
            ' only the name field also gets an inline error message.
            Select Case exp.Nome_Campo
                Case "Nome"
                    Ctrl_Foco = _UC_Texto.Nome_Configuracao
                    _UC_Texto.Nome_Configuracao.Mensagem_Erro = exp.Message

                Case "Texto"
                    Ctrl_Foco = _UC_Texto.Texto_Configuracao

            End Select

        Catch ex As Exception
            e.Ocorreu_Erro = True

            Ocorreu_Erro = ex.Message

        End Try

        ' Reached only from the Catch blocks, and shows the captured message before focusing
        ' Ctrl_Foco.
        S9_Funcoes.Dialogo.Exibir(Tela_Raiz,
                                  Tela_Em_Si,
                                  "Atenção",
                                  Ocorreu_Erro,
                                  Nothing,
                                  Nothing,
                                  False,
                                  "",
                                  S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno,
                                  Nothing,
                                  Ctrl_Foco,
                                  Nothing,
                                  "",
                                  TextAlignment.Center,
                                  False,
                                  True,
                                  False)

    End Sub

    ''' <summary>
    ''' Cancels closing the screen when unsaved changes exist and the user declines to discard them.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As JaltaRioControls.ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar

        ''''''''''''''''''''''''''''''''
        '   Verifica antes de cancelar '
        ''''''''''''''''''''''''''''''''
        e.Cancelar = Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)

    End Sub

    ''' <summary>
    ''' Keyboard shortcuts: F1 opens help, F2 saves, F5 starts a new record and Escape closes; F11
    ''' is swallowed with no action, and all other keys pass through.
    ''' </summary>
    Private Sub Tela_Envio_Email_Impressao_Cartas_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Every key is marked handled up front, and only the Else branch gives unlisted keys back
        ' to the rest of the window.
        e.Handled = True

        Select Case e.Key
            Case Key.F1

                S9_Utilitarios_Dados.Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)

            Case Key.F2

                If B_Gravar.IsEnabled Then
                    ' Moving focus to the button first takes focus away from the text box being
                    ' edited, so a binding that updates on lost focus pushes its value into the
                    ' controller before the save runs.
                    B_Gravar.Focus()
                    B_Gravar.Gravar(False)
                End If

            Case Key.F5

                ' This goes through the same path as clicking New, so the unsaved-changes prompt
                ' still applies.
                If B_Novo.IsEnabled Then Me.B_Novo_Click()

            Case Key.Escape

                ' Closing this way still raises Antes_Fechar, where unsaved changes can cancel the
                ' close.
                If Botoes_Controle_Tela.IsEnabled Then Botoes_Controle_Tela.Fechar()

            Case Key.F11

            Case Else
                e.Handled = False
        End Select

    End Sub

    ''' <summary>
    ''' One-time setup: it links the panels to the screen, creates the blank row, binds the
    ''' controller and starts change detection.
    ''' </summary>
    Private Sub Tela_Envio_Email_Impressao_Cartas_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' WPF can raise Loaded more than once, for example when the control is re-attached to the
        ' visual tree, and this static flag keeps the setup from repeating and replacing the row
        ' or the detector.
        Static _Inicializado As Boolean = False

        If _Inicializado Then Return
        _Inicializado = True

        _UC_Texto = Slider_Menu.Retorna_UserControl(Of UC_Envio_Email_Impressao_Cartas_Texto)()
        ' Each panel gets a reference back to this screen through Tela_Pai.
        _UC_Texto.Tela_Pai = Me

        _UC_Substituicoes = Slider_Menu.Retorna_UserControl(Of UC_Envio_Email_Impressao_Cartas_Substituicoes)()
        _UC_Substituicoes.Tela_Pai = Me

        _UC_Finalizar = Slider_Menu.Retorna_UserControl(Of UC_Envio_Email_Impressao_Cartas_Finalizar)()
        _UC_Finalizar.Tela_Pai = Me

        ' The screen starts on a new letter.
        Controlador.Nova_Linha()

        ' Binding happens after Nova_Linha, so the panels first render the blank row.
        DataContext = Controlador

        ''''''''''''''''''''''''''''''''''''''
        'Detecta se panel foi alterado '
        ''''''''''''''''''''''''''''''''''''''
        Me._DChecker = New S9_DirtyChecker.DirtyChecker
        ' The detector watches only the controls inside Grid_Host, and starting it after the row
        ' is bound makes the blank values its baseline.
        Me._DChecker.Container = Grid_Host
        Me._DChecker.Start()

        ''''''''''''''''''''''
        ' Seta o Controle de Foco '
        ''''''''''''''''''''''
        _UC_Texto.Nome_Configuracao.Focus()

        ' The screen is ready: its panels are joined to it and to the controller.
        Tela_Em_Si.IsEnabled = True

    End Sub

    ''' <summary>
    ''' Deletes the current record after a permission check and a Yes/No confirmation, then logs the
    ''' deletion and resets the screen to a blank record.
    ''' </summary>
    Private Sub B_Apagar_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar.Click

        If Not S9_Funcoes.Seguranca.Classe_Segurancas.Consultar_Seguranca(S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Ordem,
                                                                          "Envio_Email_Impressao_Cartas",
                                                                          S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao.Exclusao,
                                                                          B_Apagar,
                                                                          "",
                                                                          True) Then

            ' Without delete permission nothing happens here beyond whatever the permission check
            ' itself showed.
            Return
        End If

        ' The confirmation dialog defaults to "Não", so accepting the default keeps the record.
        Dim Botao As S9_Funcoes.Dialogo =
            New S9_Funcoes.Dialogo(Tela_Raiz,
                                   Tela_Em_Si,
                                   "Apagar",
                                   "Deseja apagar esse registro?",
                                   New String() {"Sim", "Não"},
                                   New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                   False,
                                   "Não", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno,
                                   Nothing,
                                   Nothing,
                                   False,
                                   "",
                                   True,
                                   False)

        ' The deletion runs in this completion handler, after the user has answered the dialog.
        AddHandler Botao.Dialogo_Concluido,
            Sub(d, args)

                If d.Botao_Selecionado = "Não" Then
                    B_Apagar.Focus()
                    Return
                End If

                Try
                    ' The name is read before Apagar_Linha so the log can still describe the
                    ' record after it is removed.
                    Dim _Descricao As String = Me.Controlador.Linha.Nome_Configuracao

                    Me._Controlador.Apagar_Linha()

                    'Grava log -------------------------------------------------------------------------------
                    'Data: 14/02/2024 ********************************************************************
                    Grava_Log("Apagou registro: " + _Descricao, S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log.Exclusao)

                    ' Como toda exclusão é feita via transaction, o DirtyChecker irá reinicar, removendo alterações
                    Me._DChecker.Start()

                    ' Because the detector was restarted just above, the unsaved-changes check
                    ' inside Novo finds nothing pending and resets without asking.
                    Me.B_Novo_Click()

                Catch exp As JaltaRio_Classe_Dados.Excecoes.Falha_Insercao

                    ' Data-layer failures are caught separately; a deletion failure shows its
                    ' Mensagem_Geral rather than Message, and every error dialog returns focus to
                    ' the delete button.
                    S9_Funcoes.Dialogo.Exibir(Tela_Raiz,
                                              Tela_Em_Si,
                                              "Atenção",
                                              exp.Message,
                                              Nothing,
                                              Nothing,
                                              False,
                                              "",
                                              S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno,
                                              Nothing,
                                              B_Apagar,
                                              Nothing,
                                              "",
                                              TextAlignment.Center,
                                              False,
                                              True,
                                              False)

                Catch exp As JaltaRio_Classe_Dados.Excecoes.Falha_Exclusao

                    S9_Funcoes.Dialogo.Exibir(Tela_Raiz,
                                              Tela_Em_Si,
                                              "Atenção",
                                              exp.Mensagem_Geral,
                                              Nothing,
                                              Nothing,
                                              False,
                                              "",
                                              S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno,
                                              Nothing,
                                              B_Apagar,
                                              Nothing,
                                              "",
                                              TextAlignment.Center,
                                              False,
                                              True,
                                              False)

                Catch ex As Exception

                    S9_Funcoes.Dialogo.Exibir(Tela_Raiz,
                                              Tela_Em_Si,
                                              "Atenção",
                                              ex.Message,
                                              Nothing,
                                              Nothing,
                                              False,
                                              "",
                                              S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno,
                                              Nothing,
                                              B_Apagar,
                                              Nothing,
                                              "",
                                              TextAlignment.Center,
                                              False,
                                              True,
                                              False)

                End Try

            End Sub

    End Sub

#End Region

#Region "Log de Acesso/Alteração"

    ''' <summary>
    ''' Writes an audit entry under the Cadastros module for this screen, tagging it with the
    ''' current row's Ordem, its configuration name and the current branch.
    ''' </summary>
    Public Overloads Sub Grava_Log(Descricao As String, Tipo As S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log)

        ' Values are read from Controlador.Linha at call time, so the entry reflects whatever row
        ' the controller holds at that moment.
        S9_Utilitarios_Dados.Funcoes_Util_Dados.Gravar_Log(S9_Utilitarios_Dados.Funcoes_Util_Dados.Modulo_Log.Cadastros,
                                                           Tela_Enum, Tipo,
                                                           S9_Utilitarios_Dados.Funcoes_Util_Dados.Nivel_Log.N_A,
                                                           Descricao,
                                                           Controlador.Linha.Ordem,
                                                           0,
                                                           Controlador.Linha.Nome_Configuracao,
                                                           S9_Ambiente.Ambiente.Filial_Atual.Instancia.Ordem,
                                                           0,
                                                           False)

    End Sub

#End Region

End Class
