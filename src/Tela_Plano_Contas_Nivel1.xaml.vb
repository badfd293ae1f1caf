' Code-level screen for editing first-level chart-of-accounts records. It lets the user create,
' load, save and delete rows through a controller that it borrows from its parent search screen.
' Configura must run first: it wires the controller, the data contexts and a dirty checker over
' Grid_Host, and Loaded then starts that checker. Records are loaded through Editar from the code
' box, the side list or next-code requests. Saving runs in B_Gravar's validation event, and
' _DChecker's dirty state drives B_Gravar.IsEnabled, so save is possible only while there are
' unsaved edits.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Classe_Dados.Excecoes
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Public Class Tela_Plano_Contas_Nivel1
    Implements ITela_Edicao_Local
    ''' <summary>
    ''' When True, Busca_Lateral_Preparando_Para_Mover refuses every move in the side list.
    ''' </summary>
    Private _Editando As Boolean = False

    ''' <summary>
    ''' Parent search screen; it owns the controller, shows and removes this screen, and is Nothing
    ''' until Configura runs, which makes Novo return False.
    ''' </summary>
    Private _Tela_Busca As Tela_Busca_Simples(Of S9DbContext, Plano_Contas1, Plano_Contas1, Classe_Plano_Contas1, Tela_Plano_Contas_Nivel1)
    Private _Controlador As Classe_Plano_Contas1
    Public Property Controlador As Classe_Plano_Contas1
        Get
            Return _Controlador
        End Get
        Set(value As Classe_Plano_Contas1)
            _Controlador = value
        End Set
    End Property
    ''' <summary>
    ''' Flag passed from Codigo_LostFocus to B_Gravar_Valida_Gravacao: while True, the next save
    ''' attempt is failed without a message and the flag is cleared.
    ''' </summary>
    Private _Carregando As Boolean = False

    ''' <summary>
    ''' Declared WithEvents so its DirtyChanged event can enable or disable B_Gravar.
    ''' </summary>
    Private WithEvents _DChecker As S9_DirtyChecker.DirtyChecker

    Public ReadOnly Property Tela_Pai As Tela_Busca_Simples(Of S9DbContext, Plano_Contas1, Plano_Contas1, Classe_Plano_Contas1, Tela_Plano_Contas_Nivel1)
        Get
            Return _Tela_Busca
        End Get
    End Property

    ''' <summary>
    ''' Must run before the screen loads, because Loaded calls _DChecker.Start on the checker
    ''' created here.
    ''' </summary>
    Public Sub Configura(Tela_Pai As Tela_Busca_Simples) Implements ITela_Edicao_Local.Configura
        _Tela_Busca = Tela_Pai

        _Controlador = _Tela_Busca.Controlador

        DataContext = _Controlador
        Busca_Lateral.DataContext = _Controlador

        _DChecker = New S9_DirtyChecker.DirtyChecker()
        _DChecker.Container = Grid_Host
    End Sub
    ''' <summary>
    ''' Focus is set on every load, but the Static flag keeps the remaining setup to the first load
    ''' of this instance, since VB Static locals in instance methods are per instance.
    ''' </summary>
    Private Sub Tela_PlanoContas_Nivel1_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Val of an empty code is 0, so a blank screen focuses Codigo and a screen already showing
        ' a code focuses Nome.
        Setar_Foco(Val(Codigo.Text))
        Static Dummy As Boolean
        If Dummy Then Exit Sub
        Dummy = True

        'se for executavel fiscal, oculta os botoes
        If Ambiente.Fiscal.Geral.Executando_Fiscal Then
            'oculta botoes controle tela
            Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar = False
        End If

        _DChecker.Start()
    End Sub

    ''' <summary>
    ''' Works only on a blank code box; the controller fills the next free code, capped at 9999, and
    ''' that code is then looked up with Procura_Codigo set, so a code that is not found raises no
    ''' dialog.
    ''' </summary>
    Public Sub Proximo_Codigo()
        If Codigo.Text <> "" Then Exit Sub

        Call _Tela_Busca.Controlador.Proximo_Codigo(9999, "Codigo", False)

        Editar(Codigo.Text, True, Codigo.Text)
    End Sub

#Region "_Controladores_Teclado"

    ''' <summary>
    ''' Screen-wide shortcuts: F1 help, F2 save, F5 new, Esc close, F11 back and Alt+P next code.
    ''' </summary>
    Private Sub Tela_Plano_Contas_Nivel1_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        'Esta variável verifica se a tecla foi verificada por este método. Isto é feito
        'para fechar o buraco que existe do GotKeyboardFocus do TAB, ou seja, se uma tecla
        'já foi validada ela não precisa passar pelo método Verifica_Teclas()
        e.Handled = True

        ' Every Alt combination stays marked handled, so Alt keys other than P are swallowed here.
        If Teclado.IsKeyDown(Keyboard.PrimaryDevice, Teclado.Teclas_Sistema.Alt) Then
            Select Case e.Key
                Case Key.P
                    If Codigo.IsEnabled Then Codigo_Clicou_Proximo_Codigo(sender, e)
            End Select
            Exit Sub
        End If

        Select Case e.Key
            Case Key.F1
                Call Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Case Key.F2
                If B_Gravar.IsEnabled Then
                    ' Focusing the save button first makes the edited field lose focus, so its
                    ' LostFocus logic (for example Codigo_LostFocus) runs before the save.
                    B_Gravar.Focus()
                    B_Gravar.Gravar()
                End If
            Case Key.F5
                Call B_Novo_Click()
            Case Key.Escape
                Botoes_Controle_Tela.Fechar()
            Case Key.F11
                Call B_Voltar_Click()
            Case Else
                e.Handled = False
        End Select

    End Sub

#End Region

#Region "Novo/Editar"

    ''' <summary>
    ''' Returns False when no parent is set or when the user refuses to drop pending edits; Return
    ''' Nothing in a Boolean function yields False.
    ''' </summary>
    Public Function Novo(Optional Verificar_DChecker As Boolean = False, Optional Novo_Codigo As Object = 0, Optional Ignorar_Foco As Boolean = False) As Boolean Implements ITela_Edicao_Local.Novo
        If _Tela_Busca Is Nothing Then Return False

        If Verificar_DChecker Then
            If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar) Then
                Return Nothing
            End If
        End If

        Funcoes.Limpa_Mensagens_Erro(Me)

        B_Gravar.Ocultar_Gravado()

        Busca_Lateral.Limpar()

        Animar_Fixo(False)

        ' With the default Novo_Codigo of 0, a fresh row is created while the checker is paused,
        ' and Start is called at the end so that clean row is the new baseline; a nonzero code
        ' only overwrites Codigo on the current row.
        If Novo_Codigo = 0 Then
            _DChecker.Pausado = True
            _Tela_Busca.Controlador.Nova_Linha()
        End If

        _Tela_Busca.Controlador.Linha.Codigo = Novo_Codigo

        _DChecker.Pausado = False

        Codigo.IsEnabled = True

        ' Rows flagged Fixo keep the content grid read-only.
        Grid_Conteudo.IsEnabled = Not _Tela_Busca.Controlador.Linha.Fixo

        Setar_Foco(Novo_Codigo, Ignorar_Foco)

        If Novo_Codigo = 0 Then _DChecker.Start()

        'Se estiver aberta de forma modal, não deve "dar visible" por que fica transparente
        If Me.Parent Is Nothing Then _Tela_Busca.Exibe_Tela_Edicao()


        Return True
    End Function

    ''' <summary>
    ''' Async Sub, so callers do not wait for the lookup. Procura_Codigo decides what happens when
    ''' nothing is found: with 0 a fresh row is made and the user is told, and with a typed code the
    ''' screen stays as it is, ready to create that code.
    ''' </summary>
    Public Async Sub Editar(Valor_Localizar As Object, Optional Volta_Primeira_Aba As Boolean = True, Optional Procura_Codigo As Object = 0, Optional Usar_Ordem As Boolean = False) Implements ITela_Edicao_Local.Editar
        ' The wait takes 300 as its delay argument; a False result abandons the load.
        Dim Executou As Boolean = Await DoEvents.HackDoEvents(New HackDoEvents.DoEventsParams(Of Object)(Valor_Localizar, Procura_Codigo, 300))

        'Se for vazio, é porque a pessoa apertou esc na hora que tava carregando
        If Not Executou Then Exit Sub

        ' Usar_Ordem makes Valor_Localizar be treated as an Ordem (as from the side list) rather
        ' than as a code.
        If Not _Tela_Busca.Controlador.Acha1(Valor_Localizar, Volta_Primeira_Aba, Usar_Ordem) Then
            ' The new row and dialog are queued on the dispatcher, so they run after the current
            ' UI work instead of inside it.
            Me.Dispatcher.BeginInvoke(New UiCallback(Sub()
                                                         If Procura_Codigo = 0 Then
                                                             _Tela_Busca.Controlador.Nova_Linha()
                                                             Dialogo_Modal.Mostrar("Atenção", "O registro não foi encontrado.", Codigo)
                                                         End If

                                                     End Sub))
        End If

        ' A nonzero Procura_Codigo moves focus on to Nome, so after typing code 15 and leaving the
        ' box the user goes straight to the name.
        Setar_Foco(Procura_Codigo)
    End Sub

#End Region

#Region "Outros metodos"

    ''' <summary>
    ''' Positive codes focus Nome, falling back to B_Novo; otherwise the order tried is Codigo,
    ''' Nome, then B_Novo, skipping disabled controls.
    ''' </summary>
    Public Sub Setar_Foco(Optional Procura_Codigo As Object = 0, Optional Ignorar_Foco As Boolean = False) Implements ITela_Edicao_Local.Setar_Foco
        If Ignorar_Foco Then Exit Sub

        If Procura_Codigo > 0 Then
            If Nome.IsEnabled Then
                Nome.Focus()
            Else
                B_Novo.Focus()
            End If
        Else
            If Codigo.IsEnabled Then
                Codigo.Focus()
            ElseIf Nome.IsEnabled Then
                Nome.Focus()
            Else
                B_Novo.Focus()
            End If
        End If
    End Sub
#End Region

#Region "Sub-rotinas"
    Private Sub Codigo_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Codigo.PreviewTextInput
        ' Characters that Verifica_Tecla_Integer rejects (returns an empty string for) are blocked
        ' before they reach the box.
        If Funcoes.Verifica_Tecla_Integer(e.Text) = "" Then e.Handled = True
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' Leaves the screen only after the user agrees to drop unsaved edits; disabling first
        ' stops further input while the parent removes it.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar) Then Exit Sub

        IsEnabled = False
        _Tela_Busca.Remove_Tela()
    End Sub

    Private Sub Codigo_Clicou_Proximo_Codigo(sender As Object, e As RoutedEventArgs) Handles Codigo.Clicou_Proximo_Codigo
        Proximo_Codigo()
    End Sub

    ''' <summary>
    ''' Runs when the code box is left. If focus went to Novo, Gravar or Voltar, that button's
    ''' action takes priority; otherwise the typed code is loaded.
    ''' </summary>
    Private Sub Codigo_LostFocus(sender As Object, e As RoutedEventArgs) Handles Codigo.LostFocus
        'Se n estiver habilitado, é porque n deve exibir nada 
        If Not Codigo.IsEnabled Or Not IsNumeric(Codigo.Text) Then Exit Sub

        ' Codes below 1 such as 0 or -3 pass IsNumeric but are not looked up.
        If Val(Codigo.Text) < 1 Then Exit Sub

        If TypeOf Keyboard.FocusedElement Is Button Then
            Select Case DirectCast(Keyboard.FocusedElement, Button).Name
                Case B_Novo.Name
                    Novo(True)
                    Exit Sub
                Case B_Gravar.Name
                    _Carregando = True
                    ' If the code already exists, the flag stays True and the Select falls through
                    ' to Editar, which loads the existing record, and the pending save is then
                    ' rejected by Valida_Gravacao.
                    If Controlador.Busca_Codigo_Repitido(Val(Codigo.Text)) Then Exit Select

                    _Carregando = False

                    B_Gravar.Gravar()
                    Exit Sub
                Case B_Voltar.Name
                    B_Voltar_Click()
                    Exit Sub
            End Select
        End If

        Editar(CInt(Codigo.Text), True, CInt(Codigo.Text))
    End Sub

    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Gravar.IsEnabled = e.Dirty
    End Sub
    Private Sub B_Gravar_IsEnabledChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles B_Gravar.IsEnabledChanged
        Dim K = 0
    End Sub
    ''' <summary>
    ''' Performs the save itself; setting e.Ocorreu_Erro tells B_Gravar that it failed. Con is where
    ''' focus goes after an error dialog and stays B_Novo unless a required field is named.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Dim Con As Control = B_Novo
        Try
            ' Read before Gravar_Linha so the log can tell an insert (Ordem 0, unsaved) from an
            ' update.
            Dim Novo As Boolean = _Tela_Busca.Controlador.Linha.Ordem = 0

            If _Carregando Then
                _Carregando = False
                e.Ocorreu_Erro = True
                Exit Sub
            End If

            ' Detailed field-by-field logging is done only for existing rows and only when the
            ' current branch enables it; old values must be captured before Gravar_Linha changes
            ' the row.
            Dim Gravar_Log_Detalhado As Boolean = Ambiente.Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado And _
                _Tela_Busca.Controlador.Linha.Ordem > 0

            Dim Log_Det As New Funcoes_Util_Dados.Log_Detalhado

            If Gravar_Log_Detalhado Then
                Call Log_Det.Registrar_Valores_Antigos(_Tela_Busca.Controlador.Linha, _Tela_Busca.Controlador.Contexto_Linha.ChangeTracker)
            End If

            _Tela_Busca.Controlador.Gravar_Linha()

            ' The duplicate-name warning set in Nome_LostFocus does not block the save; it is
            ' shown after the row has been written.
            If Nome.Mensagem_Atencao <> String.Empty Then
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Nome.Mensagem_Atencao, , , , , , , Nome)
            End If


            ' Once saved, the code cannot be changed; the checker is restarted so the saved state
            ' is the clean baseline and B_Gravar disables.
            Codigo.IsEnabled = False
            B_Novo.Focus()

            _DChecker.Start()

            Funcoes.Limpa_Mensagens_Erro(Me)

            If Novo Then
                Grava_Log("Código " & _Controlador.Linha.Codigo, Funcoes_Util_Dados.Tipo_Log.Inclusão)
            Else
                Grava_Log("Código " & _Controlador.Linha.Codigo, Funcoes_Util_Dados.Tipo_Log.Alteração)
            End If

            If Gravar_Log_Detalhado Then
                ' Only Codigo, Nome and Inativo are compared against the captured old values.
                Dim List_Comparar As New List(Of Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log)

                'Nome dos campos que deverão ser comparados 
                List_Comparar.Add(New Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {
                            .Nome_Campo_Comparar = "Codigo",
                            .Nome_Campo_Apresentar = "Código"})

                List_Comparar.Add(New Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {
                            .Nome_Campo_Comparar = "Nome",
                            .Nome_Campo_Apresentar = "Nome"})

                List_Comparar.Add(New Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {
                            .Nome_Campo_Comparar = "Inativo",
                            .Nome_Campo_Apresentar = "Inativo"})

                Call Log_Det.Gravar_Log_Detalhado(Funcoes_Util_Dados.Modulo_Log.Cadastros,
                            Tela_Enum,
                            List_Comparar,
                            " Registro " & _Controlador.Linha.Codigo)
            End If

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            e.Ocorreu_Erro = True

            ' Maps the missing field to its control for the error mark and focus; any other field
            ' name keeps focus on B_Novo.
            Select Case ex.Nome_Campo
                Case "Código"
                    Con = Codigo
                    Codigo.Mensagem_Erro = ex.Message
                Case "Nome"
                    Con = Nome
                    Nome.Mensagem_Erro = ex.Message
            End Select

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , , , , , Con)
        Catch ex As Chave_Duplicada
            e.Ocorreu_Erro = True

            Dim Dialogo As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Frase_Geral_Codigo, , , , , Tamanhos_Dialogo_Modal.Medio, ,
                                   Codigo)
        Catch ex As Exception
            e.Ocorreu_Erro = True

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, , , , , , , Con)
        End Try
    End Sub

    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar

        ' Closing is cancelled when the user chooses to keep unsaved edits.
        e.Cancelar = Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar)

    End Sub

    Private Sub B_Novo_Click() Handles B_Novo.Click
        Novo(True)
    End Sub

    ''' <summary>
    ''' e is ByRef so Cancelar_Mover gets back to the side list.
    ''' </summary>
    Private Sub Busca_Lateral_Preparando_Para_Mover(ByVal sender As Object, ByRef e As Preparando_Para_MoverEventArgs) Handles Busca_Lateral.Preparando_Para_Mover
        If Not Busca_Lateral.IsEnabled Or _Editando Then
            e.Cancelar_Mover = True
            Exit Sub
        End If

        e.Cancelar_Mover = Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar)

        'Se tudo ocorreu ok, deve pausar o dchecker para não ir pra outra tela
        If e.Cancelar_Mover = False Then
            _DChecker.Pausado = True
        End If
    End Sub

    Private Sub Busca_Lateral_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles Busca_Lateral.SelectionChanged
        If Busca_Lateral.SelectedIndex = -1 Then Exit Sub
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar) Then Exit Sub

        ' Picking the row already shown does not reload it.
        If _Tela_Busca.Controlador.Linha.Ordem = DirectCast(Busca_Lateral.SelectedItem, Plano_Contas1).Ordem Then Exit Sub

        ' Loads by Ordem with Procura_Codigo left at 0, so a missing row produces a fresh row and
        ' the not-found dialog.
        Editar(DirectCast(Busca_Lateral.SelectedItem, Plano_Contas1).Ordem, , , True)
    End Sub


    Private Sub Nome_LostFocus(sender As Object, e As RoutedEventArgs) Handles Nome.LostFocus
        ' Duplicate names are checked only for rows not yet saved (Ordem 0).
        If Controlador.Linha.Ordem <> 0 Then Exit Sub

        Dim Cod_Repetido As Long = Controlador.Busca_Nome_Repetido(Nome.Text)


        ' For example, if code 7 already uses the name, the warning reads "...em uso pelo código
        ' 7."; an empty result clears any earlier warning.
        If Cod_Repetido <> 0 Then
            Nome.Mensagem_Atencao = "O nome digitado já está em uso pelo código " & Cod_Repetido & "."
        Else
            Nome.Mensagem_Atencao = ""
        End If
    End Sub

    Private Sub B_Apagar_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar.Click
        ' Deletion requires the current user's Excluir permission on Plano_Contas1.
        If Not S9_Funcoes.Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem,
                                                                                "Plano_Contas1",
                                                                                S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao.Excluir,
                                                                                B_Apagar) Then Exit Sub

        Dim Dialogo As New Dialogo(Tela_Raiz, Tela_Em_Si, "Apagar", "Deseja apagar esse registro?",
                                   {"Sim", "Não"},
                                   {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                   False,
                                   "Não", Tamanhos_Dialogo_Modal.Medio, , , False)

        ' The work runs only after the user answers the dialog; "Não" returns focus to B_Apagar
        ' and deletes nothing.
        AddHandler Dialogo.Dialogo_Concluido, Sub(d, args)
                                                  If d.Botao_Selecionado = "Não" Then
                                                      B_Apagar.Focus()
                                                      Exit Sub
                                                  End If

                                                  Try
                                                      ' The code is read before Apagar_Linha so the log
                                                      ' names the row that was deleted.
                                                      Dim Cod_Antes As Integer = Controlador.Linha.Codigo
                                                      _Controlador.Apagar_Linha()
                                                      Grava_Log("Apagou registro: " & Cod_Antes, Funcoes_Util_Dados.Tipo_Log.Exclusão)

                                                      ' The checker is restarted before B_Novo_Click so
                                                      ' Novo(True) checks for changes against the
                                                      ' post-deletion state.
                                                      _DChecker.Start()

                                                      B_Novo_Click()
                                                  Catch ex As JaltaRio_Classe_Dados.Excecoes.Falha_Insercao
                                                      Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , , , , , Codigo)
                                                  Catch ex As JaltaRio_Classe_Dados.Excecoes.Falha_Exclusao
                                                      Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Mensagem_Geral, , , , , , , B_Apagar)
                                                  Catch ex As Exception
                                                      Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , , , , , B_Apagar)
                                                  End Try


                                              End Sub
    End Sub

    ''' <summary>
    ''' Plays the Desce_Fixo or Sobe_Fixo storyboard; if the resource is not found nothing happens.
    ''' </summary>
    Private Sub Animar_Fixo(Desce_Fixo As Boolean)
        Dim Animar As Animation.Storyboard = Nothing
        If Desce_Fixo Then
            Animar = Me.TryFindResource("Desce_Fixo")
        Else
            Animar = Me.TryFindResource("Sobe_Fixo")
        End If

        If Animar Is Nothing Then Exit Sub
        Animar.Begin()
    End Sub
#End Region

    ''' <summary>
    ''' Identifies this screen to the help files and to every log entry written here.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As Tela_Origem_Logs
        Get
            Return Tela_Origem_Logs.Plano_Contas1
        End Get
    End Property

    ''' <summary>
    ''' Writes a Cadastros log entry at button level, attaching the current row's Nome and the
    ''' current branch's Ordem.
    ''' </summary>
    Public Sub Grava_Log(Descricao As String,
                         Tipo As Funcoes_Util_Dados.Tipo_Log)

        Call Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Cadastros, Tela_Enum, Tipo, Funcoes_Util_Dados.Nivel_Log.Botao,
                                          Descricao, , , Controlador.Linha.Nome, Ambiente.Filial_Atual.Instancia.Ordem)
    End Sub

End Class
