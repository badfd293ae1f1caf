' Edits one price table record inside a parent search screen that owns the shared controller
' (`Controlador`). `Configura` must run first: it takes the controller from the parent and binds
' it to this screen and to three user controls (basic data, payment plan, payment methods). It
' also creates the dirty checker that the other methods pause, restart and consult before leaving
' unsaved changes. Loading (`Editar`, `Acha`) runs `Acha1` on a worker thread and then adjusts
' tabs and focus on the UI thread. Saving happens in the `Valida_Gravacao` handler, which checks
' permissions, writes logs and, for new records, can offer to grant access to all employees.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_DirtyChecker
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util
Imports S9_Classes
Imports S9_Excecao
Imports S9_Funcoes
Imports S9_Sync_Classes
Imports S9_Utilitarios_Dados
Imports JaltaRioControls
Imports S9_Funcoes.Classes
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados

Partial Public Class Tela_Configura_Preco

    Implements ITela_Edicao_Local

    ''' <summary>
    ''' Identifies this screen to the help files (F1) and to the log calls in `Grava_Log`.
    ''' </summary>
    Public Property Tela_Enum As Enumerador.Tela_Origem_Logs = Enumerador.Tela_Origem_Logs.Tabela_de_Preco
    ''' <summary>
    ''' Typed view of the parent passed to `Configura`; it supplies the controller and shows or
    ''' removes this screen.
    ''' </summary>
    Private _Tela_Pai As Tela_Busca_Simples(Of S9DbContext, Tabelas_Preco, Tabelas_Preco, Classe_Tabelas_Preco, Tela_Configura_Preco)


    ''' <summary>
    ''' Re-entrancy guard for `Editar`, so a second load cannot start while one is still awaiting
    ''' `Acha1`; it is reset in `Finally`.
    ''' </summary>
    Private _Editando As Boolean = False
    Private _Espera_Circular_Editar As New Espera_Circular


    ''' <summary>
    ''' Declared `WithEvents` so `_DChecker_DirtyChanged` can toggle the save button. It is only
    ''' created in `Configura`, so every handler that touches it needs `Configura` to have run.
    ''' </summary>
    Public WithEvents _DChecker As DirtyChecker

    Private _UC_Configura_Preco_Formas_Pagamento As UC_Configura_Preco_Formas_Pagamento

    Public ReadOnly Property Controlador As Classe_Tabelas_Preco

    Public ReadOnly Property UC_Configura_Preco_Plano_Pagamento As UC_Configura_Preco_Plano_Pagamento

    Public ReadOnly Property UC_Configura_Preco_Basico As UC_Configura_Preco_Basico


    ''' <summary>
    ''' Método que comtém toda a lógica de configuração da tela. 
    ''' </summary>
    Public Sub Configura(Tela_Pai As Tela_Busca_Simples) Implements ITela_Edicao_Local.Configura

        ' The cast fails if the parent was built with other type arguments; this screen works only
        ' with a price table search.
        _Tela_Pai = CType(Tela_Pai, Tela_Busca_Simples(Of S9DbContext, Tabelas_Preco, Tabelas_Preco, Classe_Tabelas_Preco, Tela_Configura_Preco))

        _Controlador = _Tela_Pai.Controlador
        Me.DataContext = Controlador

        ' The user controls come from `Slider_Menu` rather than being created here. Each one gets
        ' the same controller as `DataContext` and a back reference to this screen.
        _UC_Configura_Preco_Basico = Slider_Menu.Retorna_UserControl(Of UC_Configura_Preco_Basico)()
        _UC_Configura_Preco_Basico.DataContext = Controlador
        _UC_Configura_Preco_Basico.Tela_Pai = Me

        _UC_Configura_Preco_Plano_Pagamento = Slider_Menu.Retorna_UserControl(Of UC_Configura_Preco_Plano_Pagamento)()
        _UC_Configura_Preco_Plano_Pagamento.DataContext = Controlador
        _UC_Configura_Preco_Plano_Pagamento.Tela_Pai = Me

        _UC_Configura_Preco_Formas_Pagamento = Slider_Menu.Retorna_UserControl(Of UC_Configura_Preco_Formas_Pagamento)()
        _UC_Configura_Preco_Formas_Pagamento.DataContext = Controlador
        _UC_Configura_Preco_Formas_Pagamento.Tela_Pai = Me

        ' `Container = Me` makes the checker watch this screen's visual tree, which includes the
        ' slider's user controls.
        _DChecker = New DirtyChecker
        _DChecker.Container = Me

    End Sub

    ''' <summary>
    ''' `Async Sub`: callers get control back at the first `Await`, before the record has loaded.
    ''' `Valor_Localizar` must convert with `CInt`; if it doesn't, the `Finally` still clears
    ''' `_Editando`.
    ''' </summary>
    Public Async Sub Editar(Valor_Localizar As Object, Optional Volta_Primeira_Aba As Boolean = True, Optional Procura_Codigo As Object = 0, Optional Usar_Ordem As Boolean = False) Implements ITela_Edicao_Local.Editar

        If _Editando Then Exit Sub

        _Editando = True

        Try
            Dim Ordem As Integer = CInt(Valor_Localizar)

            ' Paused so that filling the bound controls with the loaded record is not counted as a
            ' user change.
            _DChecker.Pausado = True

            If Volta_Primeira_Aba Then Aba_Basico.IsSelected = True

            ' The lookup runs off the UI thread; the UI changes after it are marshalled through
            ' `Dispatcher.Invoke`.
            Await Task.Run(Sub() _Tela_Pai.Controlador.Acha1(Ordem))

            Dispatcher.Invoke(Sub()

                                  ' The payment plan tab is enabled only for a record that has
                                  ' been saved (`Ordem > 0`). For example, after loading a table
                                  ' whose `Ordem` is 7 it is enabled; on an unsaved line with
                                  ' `Ordem` 0 it stays disabled.
                                  Aba_Plano_Pagamento.IsEnabled = Controlador.Linha.Ordem > 0

                                  ' If the user was on the plan tab: reset the equal-installments
                                  ' box and focus `Parcela`, or go back to the basic tab when the
                                  ' plan tab has just been disabled.
                                  If Aba_Plano_Pagamento.IsSelected Then
                                      _UC_Configura_Preco_Plano_Pagamento.Check_Parc_Iguais.IsChecked = False
                                      If Aba_Plano_Pagamento.IsEnabled Then
                                          FocusManager.SetFocusedElement(_UC_Configura_Preco_Plano_Pagamento, _UC_Configura_Preco_Plano_Pagamento.Parcela)
                                      Else
                                          Aba_Basico.IsSelected = True
                                      End If
                                  End If
                                  If Slider_Menu.SelectedIndex = 0 Then
                                      Setar_Foco(Valor_Localizar)
                                  Else
                                      MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                                  End If

                              End Sub)

            _DChecker.Pausado = False

            ' A screen with no parent is not shown yet, so the search parent is asked to display
            ' it.
            If Parent Is Nothing Then _Tela_Pai.Exibe_Tela_Edicao()

            ' Tracking resumes only after the checker is unpaused and the record is on screen.
            _DChecker.Start()
        Finally
            _Editando = False
        End Try

    End Sub

    ''' <summary>
    ''' Returns `False` only when the user declines to discard pending changes; otherwise it
    ''' prepares the screen and returns `True`.
    ''' </summary>
    Public Function Novo(Optional Verificar_DChecker As Boolean = False, Optional Novo_Codigo As Object = 0, Optional Ignorar_Foco As Boolean = False) As Boolean Implements ITela_Edicao_Local.Novo

        If Verificar_DChecker Then
            ' Counts as unsaved when the checker reports changes, or when the split list size
            ' differs from `Quantidade_Parcelas`. For example, 3 split rows with
            ' `Quantidade_Parcelas` = 4 triggers the question even if no bound field changed.
            If _DChecker.Verifica_DirtyCheck(False).Dirty OrElse (Controlador.Controlador_Configura_Tabela_Divisao.Lista IsNot Nothing AndAlso Controlador.Controlador_Configura_Tabela_Divisao.Lista.Count <> Controlador.Quantidade_Parcelas) Then
                Dim Result = Dialogo_Modal.Mostrar("Atenção", "Existem alterações não gravadas. Deseja sair assim mesmo?", B_Gravar, {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Normal)
                If Result = "Não" Then
                    Return False
                End If
            End If
        End If

        Limpa_Mensagens_Erro(Me)
        B_Gravar.Ocultar_Gravado()

        ' With `Novo_Codigo` 0, a fresh line is created under a paused checker and the basic tab
        ' is selected. Any other code keeps the current line and only overwrites its `Ordem`.
        If Novo_Codigo = 0 Then
            _DChecker.Pausado = True
            Controlador.Nova_Linha()
            Aba_Basico.IsSelected = True
        End If

        Controlador.Linha.Ordem = Novo_Codigo

        _DChecker.Pausado = False

        If Parent Is Nothing Then _Tela_Pai.Exibe_Tela_Edicao()
        ' The checker is restarted only for a fresh line; with a given code it is just unpaused.
        If Novo_Codigo = 0 Then _DChecker.Start()

        _UC_Configura_Preco_Basico.Nome.Focus()

        ' A new record has no saved `Ordem`, so its payment plan cannot be edited yet.
        Aba_Plano_Pagamento.IsEnabled = False

        ' Raises the property-changed notification so bindings on `Tabela_Preco_Atual` refresh for
        ' the new line.
        Controlador.Envia_Propriedade_Alterada("Tabela_Preco_Atual")

        Return True

    End Function

    ''' <summary>
    ''' Runs before the side search moves to another row. Declining to discard changes cancels the
    ''' move. Otherwise the checker is paused so that reloading the bound line is not flagged as
    ''' dirty.
    ''' </summary>
    Private Sub Busca_Lateral_Preparando_Para_Mover(sender As Object, ByRef e As Preparando_Para_MoverEventArgs) Handles Busca_Lateral.Preparando_Para_Mover

        e.Cancelar_Mover = Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)

        If Not e.Cancelar_Mover Then _DChecker.Pausado = True

    End Sub

    Private Sub Busca_Lateral_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Busca_Lateral.SelectionChanged

        ' -1 means the selection was cleared; there is nothing to load.
        If Busca_Lateral.SelectedIndex = -1 Then Exit Sub
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub
        ' Exits when the selected row is the record already loaded, which avoids reloading it.
        If Not Controlador.Linha.Ordem <> CType(Busca_Lateral.SelectedItem, Tabelas_Preco).Ordem Then Exit Sub

        Dim Ordem As Integer = CType(Busca_Lateral.SelectedItem, Tabelas_Preco).Ordem

        ' `Volta_Primeira_Aba` is `False` so the user stays on the current tab. Because `Editar`
        ' is `Async Sub`, the lines below run before the load finishes.
        Editar(Ordem, False, Ordem, True)


        ' No removed items means this is the first selection in the list, so focus is placed
        ' explicitly.
        If e.RemovedItems.Count = 0 Then Setar_Foco(Ordem)

        Limpa_Mensagens_Erro(Me)


    End Sub

    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar

        ' Closing is cancelled when the user chooses to keep pending changes.
        e.Cancelar = Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)

    End Sub

    Private Sub Tela_Configura_Preco_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' The key is marked handled up front; `Case Else` reverses this so keys not listed here
        ' keep routing.
        e.Handled = True

        Select Case e.Key
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Case Key.F2
                ' Focus moves to the save button before saving so the field being edited loses
                ' focus first. The shortcut does nothing while the button is disabled, that is,
                ' with no pending changes.
                If B_Gravar.IsEnabled Then
                    B_Gravar.Focus()
                    B_Gravar.Gravar(False)
                End If
            Case Key.F5
                If B_Novo.IsEnabled Then B_Novo_Click()
            Case Key.Escape
                Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select

    End Sub

    Private Sub _DChecker_DirtyChanged(ByVal sender As DependencyObject, ByVal e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged

        ' The save button is available only while the checker reports changes.
        B_Gravar.IsEnabled = e.Dirty

    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao

        ' Default control to focus after an error dialog; the catch blocks replace it with the
        ' offending field when they know it.
        Dim Ctrl As Control = Slider_Menu

        Try
            ' `Ordem` 0 before saving means a new record. This flag selects the permission kind
            ' (`Incluir` or `Editar`), the log wording and the later access dialog.
            Dim Apresentar_Msg = (Controlador.Linha.Ordem = 0)

            If Not Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Cadastro_Tabelas_Precos", If(Apresentar_Msg, Seguranca.Classe_Segurancas.Tipo_Funcao.Incluir, Seguranca.Classe_Segurancas.Tipo_Funcao.Editar), B_Gravar, "", True) Then

                e.Ocorreu_Erro = True
                Exit Sub

            End If

            ' Detailed logging applies only to existing records, and only when the branch asks for
            ' it.
            Dim Gravar_Log = Ambiente.Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado And Controlador.Linha.Ordem > 0

            Dim Log_Detalhado As New Log_Detalhado

            ' Old values must be captured before `Gravar_Linha`; the comparison afterwards uses
            ' the `Nome` field listed below.
            If Gravar_Log Then Log_Detalhado.Registrar_Valores_Antigos(Controlador.Linha, Controlador.Contexto_Linha.ChangeTracker)
            Controlador.Gravar_Linha()
            If Gravar_Log Then

                Dim Lista_Detalhe_Valores As New List(Of Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log)

                Lista_Detalhe_Valores.Add(New Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Nome", .Nome_Campo_Apresentar = "Nome"})

                Log_Detalhado.Gravar_Log_Detalhado(Modulo_Log.Cadastro, Enumerador.Tela_Origem_Logs.Tabela_de_Preco, Lista_Detalhe_Valores, " Registro " & Controlador.Linha.Nome)

            End If
            ' Restarts the checker so the just-saved values become the clean state.
            _DChecker.Start()

            ' After a save the record has an `Ordem`, so the payment plan tab can be opened.
            Aba_Plano_Pagamento.IsEnabled = True

            If Ambiente.Filial_Atual.Instancia.Gravar_Log Then
                Dim Mensagem = CType(IIf(Apresentar_Msg, "Gravou um novo registro", "Alterou um registro"), String)

                Grava_Log(Mensagem & " - Ordem " & Controlador.Linha.Ordem, Tipo_Log.Basico_Gravacao)
            End If

            If Apresentar_Msg Then
                Dim Mensagem_Log = "Gravou o registro " & Controlador.Linha.Nome
                Log.Log.Escrever(Log.Enum.Modulo.Cadastro, Log.Enum.Telas.Tabela_Preco, Log.Enum.Acao_INTERMEDIARIO.Intermediario_Gravacao, Mensagem_Log)

            Else
                Dim Mensagem_Log = "Alterou o registro " & Controlador.Linha.Nome
                Log.Log.Escrever(Log.Enum.Modulo.Cadastro, Log.Enum.Telas.Tabela_Preco, Log.Enum.Acao_INTERMEDIARIO.Intermediario_Gravacao, Mensagem_Log)

            End If

            ' Only for new records: asks whether to give every employee access to the new table.
            ' If the user declines, permissions must be granted per employee.
            If Apresentar_Msg Then

                Dim Mensagem = $"Deseja que o sistema habilite as permissões de acesso/visualização da tabela '{Controlador.Linha.Nome}' para todos os funcionários cadastrados?"
                Mensagem &= vbCrLf & vbCrLf & "Caso não seja feito, será necessário adicionar as permissões manualmente no cadastro de cada funcionário."

                Dim D As New Dialogo(Tela_Raiz,
                                     Tela_Em_Si,
                                     "Atenção",
                                     Mensagem,
                                     {"Sim", "Não"},
                                     {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                     False,
                                     "",
                                     Tamanhos_Dialogo_Modal.Normal,
                                     Nothing,
                                     B_Novo,
                                     False,
                                     "",
                                     True,
                                     False)

                ' The handler runs when the non-blocking dialog closes. On "Sim", a sync screen is
                ' configured with the saved line and the parent's search, then started; its
                ' completion handler returns focus to `B_Novo`.
                AddHandler D.Dialogo_Concluido, Async Sub(Sender_Dialogo As Dialogo, ev As Dialogo_Concluido_EventArgs)

                                                    If Sender_Dialogo.Resultado = "Sim" Then
                                                        Dim TC = New S9_Sync_Classes.Tela_Sincronizacao(Tela_Raiz, _Tela_Pai, True, Tela_Em_Si)
                                                        Dim Espera_Circular = New S9_Funcoes.Espera_Circular

                                                        AddHandler TC.Tela_Sincronizacao_Concluida, Sub()

                                                                                                        B_Novo.Focus()

                                                                                                        Espera_Circular = Nothing

                                                                                                    End Sub

                                                        TC.Configura_Busca_Linha_Busca(Controlador.Linha, _Tela_Pai.Buscar)

                                                        TC.Sincroniza_Acessar_Todos_Funcionarios()


                                                    End If

                                                End Sub

            End If
        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' A blank required field is reported on `Nome`, and the dialog callback switches the
            ' slider to the basic tab.
            e.Ocorreu_Erro = True
            Ctrl = _UC_Configura_Preco_Basico.Nome
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, Ctrl, New Dialogo.CallBack_Opcional(Sub() Slider_Menu.Seleciona_UserControl(Of UC_Configura_Preco_Basico)(Nothing, Nothing)), "", TextAlignment.Center, False, True, False)
        Catch ex As Excecoes.Validacao.Campo_Incorreto
            e.Ocorreu_Erro = True

            ' Only "Percentual do Total" has a known field (`Parcela`); other field names leave
            ' `Ctrl` as the slider. Either way, the callback opens the payment plan tab.
            Select Case ex.Nome_Campo
                Case "Percentual do Total"
                    Ctrl = _UC_Configura_Preco_Plano_Pagamento.Parcela
            End Select
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, Ctrl, New Dialogo.CallBack_Opcional(Sub() Slider_Menu.Seleciona_UserControl(Of UC_Configura_Preco_Plano_Pagamento)(Nothing, Nothing)), "", TextAlignment.Center, False, True, False)
        Catch ex As JaltaRio_Classe_Dados.Excecoes.Chave_Duplicada
            e.Ocorreu_Erro = True
            Ctrl = Slider_Menu.Retorna_UserControl(Of UC_Configura_Preco_Basico)().Nome

            ' A duplicate key means the name is taken: the error text is set on the `Nome` field
            ' itself as well as shown in the dialog.
            Slider_Menu.Retorna_UserControl(Of UC_Configura_Preco_Basico)().Nome.Mensagem_Erro = ex.Frase_Geral_Codigo
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O nome informado já está em uso. Favor corrigir.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, Ctrl, New Dialogo.CallBack_Opcional(Sub() Slider_Menu.Seleciona_UserControl(Of UC_Configura_Preco_Basico)(Nothing, Nothing)), "", TextAlignment.Center, False, True, False)
        Catch ex As Exception
            e.Ocorreu_Erro = True
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, Ctrl, Nothing, "", TextAlignment.Center, False, True, False)
        End Try

    End Sub

    Private Sub Tela_Configura_Preco_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' `Static` keeps this flag across calls on this instance, so the setup below runs on the
        ' first `Loaded` only, even if the screen is reloaded into the tree.
        Static Configurado As Boolean = False

        If Configurado Then Exit Sub

        Configurado = True

        ' In fiscal mode the payment plan tab is hidden and the dock/undock button is removed.
        If Ambiente.Fiscal.Geral.Executando_Fiscal Then

            Aba_Plano_Pagamento.Visibility = Visibility.Collapsed
            Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar = False
        End If

        Setar_Foco()

    End Sub

    Private Sub Slider_Menu_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Slider_Menu.SelectionChanged

        ' Reacts only when the slider reaches index 2.
        If Slider_Menu.SelectedIndex <> 2 Then Exit Sub

        ' On non-Corporate editions, focus goes to the installment field with equal installments
        ' cleared. On Corporate, the slider's focus target becomes the Corporate icon.
        If Ambiente.Sistema.Instancia.Versao_ACP_Rodando <> Ambiente.Versao_Shop.Corporate Then
            _UC_Configura_Preco_Plano_Pagamento.Check_Parc_Iguais.IsChecked = False
            FocusManager.SetFocusedElement(_UC_Configura_Preco_Plano_Pagamento, _UC_Configura_Preco_Plano_Pagamento.Parcela)
        Else
            Slider_Menu.Objeto_Foco = _UC_Configura_Preco_Plano_Pagamento.Icone_Corporate
        End If

    End Sub

    Public Sub B_Novo_Click() Handles B_Novo.Click

        ' `Verificar_DChecker` is `True` so pending changes are confirmed before the screen is
        ' cleared.
        Novo(True)

    End Sub

    Public Sub B_Voltar_Click() Handles B_Voltar.Click

        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub

        ' Disabled before removal so no further input reaches the screen while the parent takes it
        ' away.
        IsEnabled = False
        _Tela_Pai.Remove_Tela()

    End Sub

    Private Sub B_Apagar_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar.Click

        ' The delete permission is checked before the confirmation screen is shown.
        If Not Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Cadastro_Tabelas_Precos", Seguranca.Classe_Segurancas.Tipo_Funcao.Excluir, B_Gravar, "", True) Then Exit Sub

        Dim T = New Tela_Confirmar_Apagar

        AddHandler T.Confirmou_Exclusao, Sub()

                                             Try
                                                 ' Name and log text are read before `Apagar_Linha`
                                                 ' so the logs describe the record that was removed.
                                                 Dim Nome_Linha = Controlador.Linha.Nome
                                                 Dim Texto_Log As String = "Ordem:" & Controlador.Linha.Ordem & " Nome:" & Controlador.Linha.Nome

                                                 Controlador.Apagar_Linha()

                                                 Grava_Log("Apagou registro: " & Nome_Linha, Tipo_Log.Basico_Apagar)
                                                 Log.Log.Escrever(Log.Enum.Modulo.Cadastro, Log.Enum.Telas.Tabela_Preco, Log.Enum.Acao_BASICO.Basico_Apagar, Texto_Log)

                                                 ' The checker is restarted before `B_Novo_Click`, so
                                                 ' `Novo(True)` does not treat the deleted record's
                                                 ' state as unsaved changes.
                                                 _DChecker.Start()
                                                 B_Novo_Click()
                                             Catch ex As Exception
                                                 Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)
                                             End Try
                                         End Sub

        T.Mostar(Tela_Raiz, Tela_Em_Si, "Configurar_Tabelas_Precos", B_Apagar, True)

    End Sub

    ''' <summary>
    ''' Both parameters are ignored; focus simply moves to the next element in tab order.
    ''' </summary>
    Public Sub Setar_Foco(Optional Valor_Localizar As Object = 0, Optional Ignorar_Foco As Boolean = False) Implements ITela_Edicao_Local.Setar_Foco

        MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

    End Sub

    ''' <summary>
    ''' Runs `Acha1` on a worker thread and returns its result.
    ''' </summary>
    Public Async Function Acha(Ordem_Tabela_Preco As Integer) As Task(Of Boolean)

        Dim Encontrou As Boolean

        Await Task.Run(Sub() Encontrou = Controlador.Acha1(Ordem_Tabela_Preco))

        Return Encontrou

    End Function

    Public Async Sub Acha_Configuracao_Tabela_Preco(Ordem_Tabela_Preco As Integer)

        ' A failed lookup is reported to the user as lacking permission to edit the selected
        ' table. The message is anchored to the parent's search control, and no tab or focus
        ' changes are made.
        If Not Await Acha(Ordem_Tabela_Preco) Then
            Dispatcher.Invoke(Sub() Dialogo_Modal.Mostrar("Atenção", "O usuário atual não possui permissão suficiente para editar a tabela selecionada.", _Tela_Pai.Buscar, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Normal))
            Exit Sub
        End If

        ' Same tab rules as in `Editar`, but focus always goes through `Setar_Foco` afterwards.
        Dispatcher.Invoke(Sub()

                              Aba_Plano_Pagamento.IsEnabled = Controlador.Linha.Ordem > 0

                              If Aba_Plano_Pagamento.IsSelected Then
                                  _UC_Configura_Preco_Plano_Pagamento.Check_Parc_Iguais.IsChecked = False
                                  If Aba_Plano_Pagamento.IsEnabled Then
                                      FocusManager.SetFocusedElement(_UC_Configura_Preco_Plano_Pagamento, _UC_Configura_Preco_Plano_Pagamento.Parcela)
                                  Else
                                      Aba_Basico.IsSelected = True
                                  End If
                              End If

                              Setar_Foco()

                          End Sub)

    End Sub

    Public Sub Grava_Log(Descricao As String, Tipo As Funcoes_Util_Dados.Tipo_Log)

        ' Each entry uses the cadastro module, this screen's `Tela_Enum` and the detailed level.
        ' The current record's `Ordem` and the branch's `Ordem` are added to every entry, so the
        ' record must be loaded before this is called.
        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Cadastro, Tela_Enum, Tipo, Funcoes_Util_Dados.Nivel_Log.Detalhado, Descricao, Controlador.Linha.Ordem, 0, "Ordem Tabela de Preço: " & Controlador.Linha.Ordem, Ambiente.Filial_Atual.Instancia.Ordem, 0, False)

    End Sub

End Class
