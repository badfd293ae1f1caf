' Provides a docked WPF screen for registering cities, each with a name, a state and an IBGE code,
' held in the controller's current row `Linha`. A DirtyChecker watches the content grid and
' enables the save button only while the fields differ from its last snapshot. The checker is
' restarted after every load, save, new record or delete, so the values on screen become the new
' baseline. Saving checks permission, then calls the controller's validation and save, writes
' logs, and maps validation exceptions to the field that gets the message. Leaving the city or
' state field loads an existing record with that name and state. An expander shows a filtered list
' whose search ends through the controller's `Pesquisa_Concluida` event.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util
Imports S9_Ambiente
Imports JaltaRioControls
Imports S9_Utilitarios_Dados
Imports S9_DirtyChecker
Imports S9_Excecao.Excecoes
Imports S9_Funcoes
Imports S9_Classes
Imports JaltaRio_Classe_Dados
Public Class Tela_Cidades
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    ''' <summary>
    ''' Screen identifier passed to the help file, the detailed log and `Grava_Log`.
    ''' </summary>
    Property Tela_Enum As Enumerador.Tela_Origem_Logs = Enumerador.Tela_Origem_Logs.CidadeEstado


    ''' <summary>
    ''' Raises DirtyChanged when the watched fields change. `Pausado` is set before a record is
    ''' loaded in code, and `Start` takes a fresh snapshot afterwards, so a load never counts as an
    ''' edit.
    ''' </summary>
    Private WithEvents _DChecker As DirtyChecker
    ''' <summary>
    ''' Waiting animation of the running search. It is kept so that `Pesquisa_Concluida` can remove
    ''' it, or a new search can replace it.
    ''' </summary>
    Private WithEvents _Espera_Pesquisa As Espera_Circular
    ''' <summary>
    ''' Created at field initialisation, so it already exists when the constructor binds it as
    ''' DataContext. WithEvents lets this screen receive `Pesquisa_Concluida`.
    ''' </summary>
    Private WithEvents _Controlador As New Classe_Cidades_Cadastro
    ''' <summary>
    ''' Reentrancy guard set while a lookup or list selection loads a record. Loading and moving
    ''' focus can raise LostFocus again, and this flag stops a nested lookup.
    ''' </summary>
    Private _Nao_Valida_LostFocus As Boolean

    Public ReadOnly Property Controlador As Classe_Cidades_Cadastro
        Get
            Return _Controlador
        End Get
    End Property

    ''' <summary>
    ''' `InitializeComponent` must run first so that `Grid_Conteudo` exists. Container and
    ''' DataContext are assigned before `Start`, so the first snapshot is taken with the controller
    ''' already bound.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        _DChecker = New DirtyChecker
        _DChecker.Container = Grid_Conteudo
        Me.DataContext = Me.Controlador
        _DChecker.Start()
    End Sub
#Region " Botoes de Controle "
    Private Sub _DChecker_DirtyChanged(ByVal sender As System.Windows.DependencyObject, ByVal e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' Enables the save button only while the checker reports pending changes. After a
        ' successful save or load it disables again.
        B_Gravar.IsEnabled = e.Dirty
    End Sub

    ''' <summary>
    ''' Handles the save button's validation step. `e.Ocorreu_Erro` starts True and is cleared only
    ''' after `Gravar_Linha` returns, so a refused permission or any exception reports failure to
    ''' the button. `Ordem = 0` marks a record not yet saved, so the permission asked is Inclui for
    ''' new rows and Altera otherwise.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(ByVal sender As Object, ByVal e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Dim msg = ""
        ' Control handed to the final dialog. It stays `B_Gravar` unless a catch block picks a
        ' field.
        Dim Mostrar_Msg_Seguranca As Object = B_Gravar
        e.Ocorreu_Erro = True
        Try
            If Not S9_Funcoes.Seguranca.Classe_Segurancas.Consultar_Seguranca(S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Ordem, _
                                                                          "Cidades", _
                                                                          If(_Controlador.Linha.Ordem = 0, S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao.Inclui, S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao.Altera), _
                                                                          B_Gravar, _
                                                                          "", _
                                                                          True) Then
                e.Ocorreu_Erro = True
                Exit Sub
            End If
            _Controlador.Validar_Linha()
            Dim Novo As Boolean = (Me.Controlador.Linha.Ordem = 0)
            ' The detailed log applies only to records already saved (`Ordem > 0`) and only when
            ' the branch enables it. Old values are taken from the change tracker before the save,
            ' so the comparison has the values as they were before it.
            Dim gerar_log_detalhado As Boolean = (S9_Ambiente.Ambiente.Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado And Controlador.Linha.Ordem > 0)
            Dim log_detalhado As Funcoes_Util_Dados.Log_Detalhado = New Funcoes_Util_Dados.Log_Detalhado()
            If gerar_log_detalhado Then
                log_detalhado.Registrar_Valores_Antigos(Controlador.Linha, Controlador.Contexto_Linha.ChangeTracker)
            End If
            _Controlador.Gravar_Linha()
            e.Ocorreu_Erro = False
            ' Restarting the checker after the save makes the saved values the baseline, which
            ' disables the save button.
            _DChecker.Start()
            If gerar_log_detalhado Then
                ' Only Cidade, Cod_Ibge and UF are compared in the detailed log; each uses the
                ' same name for display.
                Dim lista_detalhes As List(Of Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log) = New List(Of Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log)
                lista_detalhes.Add(New Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Cidade", .Nome_Campo_Apresentar = "Cidade"})
                lista_detalhes.Add(New Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Cod_Ibge", .Nome_Campo_Apresentar = "Cod_Ibge"})
                lista_detalhes.Add(New Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "UF", .Nome_Campo_Apresentar = "UF"})
                log_detalhado.Gravar_Log_Detalhado(Funcoes_Util_Dados.Modulo_Log.Cadastros, Tela_Enum, lista_detalhes, " Registro " & Controlador.Linha.Cidade)
            End If
            Dim msg_gravou As String = "Gravou o registro " & Controlador.Linha.Cidade
            Log.Log.Escrever(Log.Enum.Modulo.CADASTROS, Log.Enum.Telas.Cidades_Estados, Log.Enum.Acao_INTERMEDIARIO.None, msg_gravou)
            ' Leaving here skips the shared error dialog at the end of the method.
            Exit Sub
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            msg = ex.Message
            Select Case ex.Nome_Campo
                Case "Cidade"
                    TextBox_Cidade.Mensagem_Erro = msg
                    Mostrar_Msg_Seguranca = TextBox_Cidade
                Case "Estado"
                    Combo_Estado.Mensagem_Erro = msg
                    Mostrar_Msg_Seguranca = Combo_Estado
                Case "Código do IBGE"
                    TextBox_IBGE.Mensagem_Erro = msg
                    Mostrar_Msg_Seguranca = TextBox_IBGE
            End Select
        Catch ex As Validacao.Campo_Incorreto
            msg = ex.Message
            Select Case ex.Nome_Campo
                Case "Cod_Ibge_Tamanho", "Cod_Ibge_UF"
                    Mostrar_Msg_Seguranca = TextBox_IBGE
            End Select
        Catch ex As JaltaRio_Classe_Dados.Excecoes.Chave_Duplicada
            e.Ocorreu_Erro = True
            TextBox_Cidade.Mensagem_Erro = ex.Frase_Geral_Codigo
            Dim msgdiag = New Dialogo(Tela_Raiz, _
                                      Tela_Em_Si, _
                                      "Atenção", _
                                      ex.Frase_Geral_Codigo, _
                                      Nothing, _
                                      Nothing, _
                                      False, _
                                      "", _
                                      Tamanhos_Dialogo_Modal.Pequeno, _
                                      Nothing, _
                                      TextBox_Cidade, _
                                      False, _
                                      "", _
                                      True, _
                                      False)
            Exit Sub
        Catch ex As Exception
            msg = ex.Message
        End Try
        ' Shared dialog for every catch path that did not return. It passes the message and the
        ' control chosen above.
        Dialogo.Exibir(Tela_Raiz, _
                       Tela_Em_Si, _
                       "Atenção", _
                       msg, _
                       Nothing, _
                       Nothing, _
                       False, _
                       "", _
                       Tamanhos_Dialogo_Modal.Pequeno, _
                       Nothing, _
                       Mostrar_Msg_Seguranca, _
                       Nothing, _
                       "", _
                       TextAlignment.Center, _
                       False, _
                       True, _
                       False)

    End Sub

    ''' <summary>
    ''' Starts a blank record. If there are unsaved changes and the user declines to discard them,
    ''' nothing changes. Also called after a delete; the checker was just restarted there, so no
    ''' question is asked.
    ''' </summary>
    Private Sub B_Novo_Click() Handles B_Novo.Click
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub
        Funcoes.Limpa_Mensagens_Erro(Me)
        _DChecker.Start()
        Me.Controlador.Nova_Linha()
        TextBox_Cidade.Focus()
    End Sub

    Private Sub Botoes_Controle_Tela_Antes_Fechar(ByVal sender As Object, e As JaltaRioControls.ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        ' Closing is cancelled when the user refuses to discard unsaved changes.
        e.Cancelar = Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)
    End Sub

    Private Sub Tela_Cidades_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Marks every key as handled up front. The Else branch resets this, so keys not listed
        ' still reach other handlers.
        e.Handled = True
        Select Case e.Key
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Case Key.F2
                ' Focus moves to the save button before saving, taking it off the field being
                ' edited.
                If B_Gravar.IsEnabled Then B_Gravar.Focus() : B_Gravar.Gravar(False)
            Case Key.F3
                ' F3 first opens the list. Once the list is open, it switches focus between the
                ' filter and the city field.
                If Not Expander_Cadastrados.IsExpanded Then
                    Expander_Cadastrados.IsExpanded = True
                Else
                    If Filtro.IsFocused Then
                        TextBox_Cidade.Focus()
                    Else
                        Filtro.Focus()
                    End If
                End If
            Case Key.F5
                If B_Novo.IsEnabled Then Call B_Novo_Click()
            Case Key.Escape
                ' Escape closes only while the control buttons are enabled.
                If Botoes_Controle_Tela.IsEnabled Then Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select
    End Sub

#End Region

    Private Sub TextBox_Cidade_PreviewKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles TextBox_Cidade.PreviewKeyDown
        If e.Key = Key.Down Then
        End If
    End Sub

    ''' <summary>
    ''' When focus leaves the city name, it looks up a record with this name and the selected state.
    ''' A non-zero Ordem loads that record with the checker paused, then restarts it so the loaded
    ''' record is clean. Focus moves to the state combo if the record is editable, otherwise to
    ''' `B_Novo`. For example, typing a name already registered for the chosen state switches the
    ''' screen to that record.
    ''' </summary>
    Private Sub TextBox_Cidade_LostFocus() Handles TextBox_Cidade.LostFocus
        If Me._Nao_Valida_LostFocus Then Exit Sub
        Me._Nao_Valida_LostFocus = True
        Dim Ordem As Integer? = Me._Controlador.Verifica_Cidade_Cadastrada(Me.TextBox_Cidade.Text, CStr(Me.Combo_Estado.SelectedValue))
        If Ordem.HasValue AndAlso Ordem.Value <> 0 Then
            Me._DChecker.Pausado = True
            Me._Controlador.Acha1(Ordem.Value)
            Me._DChecker.Start()
            If Me.Controlador.Linha.Editavel() Then
                Me.Combo_Estado.Focus()
            Else
                Me.B_Novo.Focus()
            End If
        End If
        Me._Nao_Valida_LostFocus = False
    End Sub

    ''' <summary>
    ''' Same lookup as for the city field, run when the state changes focus. On a match, focus goes
    ''' on to the IBGE field, or to `B_Novo` when the record is not editable.
    ''' </summary>
    Private Sub Combo_Estado_LostFocus(sender As Object, e As RoutedEventArgs) Handles Combo_Estado.LostFocus
        If Me._Nao_Valida_LostFocus Then Exit Sub
        Me._Nao_Valida_LostFocus = True
        Dim Ordem As Integer? = Me._Controlador.Verifica_Cidade_Cadastrada(Me.TextBox_Cidade.Text, CStr(Me.Combo_Estado.SelectedValue))
        If Ordem.HasValue AndAlso Ordem.Value <> 0 Then
            Me._DChecker.Pausado = True
            Me._Controlador.Acha1(Ordem.Value)
            Me._DChecker.Start()
            If Me.Controlador.Linha.Editavel() Then
                Me.TextBox_IBGE.Focus()
            Else
                Me.B_Novo.Focus()
            End If
        End If
        Me._Nao_Valida_LostFocus = False
    End Sub

    Private Sub Tela_Cidades_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' A Static local keeps its value between calls. A WPF element can raise Loaded more than
        ' once, and only the first call sets focus on the city field.
        Static Carregou_Primeira_Vez As Boolean = False
        If Carregou_Primeira_Vez Then
            Exit Sub
        End If
        Carregou_Primeira_Vez = True
        TextBox_Cidade.Focus()
    End Sub

    Private Sub Tela_Cidades_SizeChanged(ByVal sender As System.Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged
        ' Any resize collapses the list of registered cities.
        Expander_Cadastrados.IsExpanded = False
    End Sub


#Region " Pesquisa "
    ''' <summary>
    ''' Opening the list searches at once with the current filter text. This path does not apply the
    ''' empty-filter rule that the magnifier click enforces over the internet; it only shows a
    ''' tooltip.
    ''' </summary>
    Private Sub Expander_Cadastrados_Expanded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Expander_Cadastrados.Expanded
        If Ambiente.Sistema.Instancia.Rodando_Via_Internet = True Then
            Me.Filtro.ToolTip = "Sistema sendo utilizado via internet, busca limitada."
        End If
        Me.Filtro.Focus()
        Pesquisar_Lista()
    End Sub

    Private Sub Expander_Cadastrados_Collapsed(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Expander_Cadastrados.Collapsed
        Me.Filtro.ToolTip = Nothing
        ' After the list closes, focus moves to the next element in tab order.
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    ''' <summary>
    ''' Clicking the item that is already selected raises no SelectionChanged, so MouseUp reloads
    ''' it. The unsaved-changes question is still asked first.
    ''' </summary>
    Private Sub Lista_Cadastrados_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Lista_Cadastrados.MouseUp
        If Lista_Cadastrados.SelectedIndex < 0 OrElse Not Sair_Sem_Gravar() Then Exit Sub
        Selecionar_Item_da_Lista()
    End Sub

    Private Sub Lista_Cadastrados_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles Lista_Cadastrados.SelectionChanged
        If Lista_Cadastrados.SelectedIndex < 0 Then Exit Sub
        ' If the user keeps the pending edits, the selection is cleared. That raises
        ' SelectionChanged again, which stops at the index check above.
        If Not Sair_Sem_Gravar() Then
            Lista_Cadastrados.SelectedIndex = -1
            e.Handled = True
            Exit Sub
        End If
        Selecionar_Item_da_Lista()
    End Sub

    ''' <summary>
    ''' Loads the chosen list item. The checker is paused and the LostFocus guard set during
    ''' `Acha1`, so the load is not seen as an edit and does not trigger a name lookup. A null
    ''' selection does nothing. Error marks are cleared after the new record is shown.
    ''' </summary>
    Private Sub Selecionar_Item_da_Lista()
        Dim Linha = DirectCast(Lista_Cadastrados.SelectedItem, S9_Classe_Dados.Cidades)
        If Linha Is Nothing Then Exit Sub
        _DChecker.Pausado = True
        _Nao_Valida_LostFocus = True
        _Controlador.Acha1(Linha.Ordem)
        _Nao_Valida_LostFocus = False
        _DChecker.Start()
        If _Controlador.Linha.Editavel Then
            TextBox_Cidade.Focus()
        Else
            B_Novo.Focus()
        End If
        Funcoes.Limpa_Mensagens_Erro(Me)
    End Sub

    ''' <summary>
    ''' Returns True when there are no pending changes or the user agrees to discard them. Only the
    ''' answer "Não", which is also the default button, keeps the edits.
    ''' </summary>
    Private Function Sair_Sem_Gravar() As Boolean
        If _DChecker.Verifica_DirtyCheck(False).Dirty Then
            Dim dm = Dialogo_Modal.Mostrar("Atenção", "Existem alterações não gravadas. Deseja sair assim mesmo?", Lista_Cadastrados, New String() {"Sim", "Não"}, New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Pequeno)
            If dm = "Não" Then
                Return False
            End If
        End If
        Return True
    End Function

    Private Sub Pesquisar_Lista()
        ' Removes any animation still showing from an earlier search, so repeated searches leave
        ' only one.
        If _Espera_Pesquisa IsNot Nothing Then S9_Funcoes.Modulo_Animacoes.Remover_Tela(_Espera_Pesquisa)
        _Espera_Pesquisa = New S9_Funcoes.Espera_Circular()
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Me._Espera_Pesquisa, Me.Grid_Expander_Cadastros, Nothing,
                                                True, 300, 0, True,
                                                Nothing, Nothing,
                                                True, Nothing)

        ' The animation stays up until the controller raises `Pesquisa_Concluida`.
        _Controlador.Pesquisar(Filtro.Text)
    End Sub

    ''' <summary>
    ''' The removal goes through Dispatcher.BeginInvoke, so it runs on the UI thread. The null check
    ''' covers an animation already removed.
    ''' </summary>
    Private Sub _Controlador_Pesquisa_Concluida(ByVal sender As Object, ByVal e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles _Controlador.Pesquisa_Concluida
        e.Handled = True
        Dispatcher.BeginInvoke(Sub()
                                   If Me._Espera_Pesquisa Is Nothing Then Exit Sub
                                   S9_Funcoes.Modulo_Animacoes.Remover_Tela(Me._Espera_Pesquisa)
                                   Me._Espera_Pesquisa = Nothing
                               End Sub)
    End Sub

    Private Sub Filtro_Clicou_Lupa() Handles Filtro.Clicou_Lupa
        ' When running over the internet, an empty filter is rejected with a message on the filter
        ' box, and no search runs.
        If Trim(Me.Filtro.Text) = "" And Ambiente.Sistema.Instancia.Rodando_Via_Internet Then
            Me.Filtro.Mensagem_Erro = "Campo de filtro deve ser preenchido quando o sistema está sendo utilizado via internet."
            Me.Filtro.Focus()
            Exit Sub
        End If
        Pesquisar_Lista()
    End Sub

    Private Sub TextBox_IBGE_PreviewTextInput(ByVal sender As Object, ByVal e As TextCompositionEventArgs) Handles TextBox_IBGE.PreviewTextInput
        ' Rejects typed text whose first character `Verifica_Tecla_Integer` answers with an empty
        ' string, so the IBGE field keeps only accepted characters.
        If Funcoes.Verifica_Tecla_Integer(CChar(e.Text), False) = "" Then e.Handled = True
    End Sub

#End Region

    ''' <summary>
    ''' Deletes the current record. It checks the Exclui permission, then asks for confirmation with
    ''' "Não" as the default. The removal runs in the dialog's completion handler, not in this
    ''' method.
    ''' </summary>
    Private Sub B_Apagar_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar.Click
        If Not S9_Funcoes.Seguranca.Classe_Segurancas.Consultar_Seguranca(S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Ordem,
                                                                          "Cidades",
                                                                          S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao.Exclui,
                                                                          B_Apagar,
                                                                          "",
                                                                          True) Then Exit Sub

        Dim Dialogo_Apagar = New Dialogo(Tela_Raiz,
                                  Tela_Em_Si,
                                  "Apagar",
                                  "Deseja apagar esse registro?",
                                  New String() {"Sim", "Não"},
                                  New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                  False,
                                  "Não",
                                  Tamanhos_Dialogo_Modal.Pequeno,
                                  Nothing,
                                  Nothing,
                                  False,
                                  "",
                                  True,
                                  False)

        AddHandler Dialogo_Apagar.Dialogo_Concluido, Sub(d, args)
                                                  If d.Botao_Selecionado = "Não" Then
                                                      B_Apagar.Focus()
                                                      Exit Sub
                                                  End If
                                                  Try
                                                      ' The code, name and state are read before
                                                      ' `Apagar_Linha`, so both log entries describe the
                                                      ' record being deleted.
                                                      Dim Cod_Ibge = Me._Controlador.Linha.Cod_Ibge

                                                      Dim msg_Log As String = "Ordem:" & Me._Controlador.Linha.Ordem & " Código IBGE:" & Me._Controlador.Linha.Cod_Ibge & " Nome:" & Me._Controlador.Linha.Cidade & "/" & Me._Controlador.Linha.UF
                                                      Dim msg_detalhe As String = Me._Controlador.Linha.Cidade + "/" + Me._Controlador.Linha.UF
                                                      Me._Controlador.Apagar_Linha()
                                                      Grava_Log("Apagou registro: " + Cod_Ibge, Funcoes_Util_Dados.Tipo_Log.Cadastrado_Apagado, msg_detalhe)
                                                      Log.Log.Escrever(Log.Enum.Modulo.CADASTROS, Log.Enum.Telas.Cidades_Estados, Log.Enum.Acao_BASICO.Apagar, msg_Log)
                                                      ' The checker is restarted before `B_Novo_Click`, so
                                                      ' a blank record opens without the unsaved-changes
                                                      ' question.
                                                      Me._DChecker.Start()
                                                      B_Novo_Click()
                                                  Catch ex As JaltaRio_Classe_Dados.Excecoes.Falha_Insercao
                                                      Dialogo.Exibir(Me.Tela_Raiz,
                                                                     Me.Tela_Em_Si,
                                                                     "Atenção",
                                                                     ex.Message,
                                                                     Nothing, Nothing, False, "",
                                                                     Tamanhos_Dialogo_Modal.Pequeno, Nothing,
                                                                     Me.TextBox_Cidade,
                                                                     Nothing, "", TextAlignment.Center, False, True, False)
                                                  Catch ex As JaltaRio_Classe_Dados.Excecoes.Falha_Exclusao
                                                      Dialogo.Exibir(Me.Tela_Raiz,
                                                                     Me.Tela_Em_Si,
                                                                     "Atenção",
                                                                     ex.Mensagem_Geral,
                                                                     Nothing, Nothing, False, "",
                                                                     Tamanhos_Dialogo_Modal.Pequeno, Nothing,
                                                                     Me.B_Apagar,
                                                                     Nothing, "", TextAlignment.Center, False, True, False)
                                                  Catch ex As Exception
                                                      Dialogo.Exibir(Me.Tela_Raiz,
                                                                     Me.Tela_Em_Si,
                                                                     "Atenção",
                                                                     ex.Message,
                                                                     Nothing, Nothing, False, "",
                                                                     Tamanhos_Dialogo_Modal.Pequeno, Nothing,
                                                                     Me.B_Apagar,
                                                                     Nothing, "", TextAlignment.Center, False, True, False)
                                                  End Try

                                              End Sub

    End Sub

    ''' <summary>
    ''' Writes a Cadastros log entry for this screen with the current branch, the given type,
    ''' description and detail. Level is Nenhum and the remaining numeric arguments are zero.
    ''' </summary>
    Public Sub Grava_Log(ByVal Descricao As String, Tipo As Funcoes_Util_Dados.Tipo_Log, ByVal Detalhe As String)
        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Cadastros, Tela_Enum, Tipo, Funcoes_Util_Dados.Nivel_Log.Nenhum, Descricao, 0, 0, Detalhe, Ambiente.Filial_Atual.Instancia.Ordem, 0, False)
    End Sub

End Class
