' Edit screen for one level-3 chart-of-accounts record, hosted by a generic search screen that
' supplies the shared controller. Configura must run first: it stores the host, takes its
' controller as the data context of the form and of the side search list, and creates the dirty
' checker over Grid_Host. Records are loaded through Editar, which is reached from the code field,
' the next-code action or the side list. New rows come from Novo. Saving runs through the save
' button's validation event, which calls the controller and writes logs. The dirty checker enables
' the save button and asks for confirmation before any action that would discard edits.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Public Class Tela_Plano_Contas_Nivel3
    Implements ITela_Edicao_Local
    ''' <summary>
    ''' Read by the side list to refuse moves while set; nothing in this class sets it to True.
    ''' </summary>
    Dim _Editando As Boolean = False
    ''' <summary>
    ''' Host search screen, set only by Configura; most methods dereference it, so they need
    ''' Configura to have run.
    ''' </summary>
    Dim _Tela_Busca As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Plano_Contas3, S9_Classe_Dados.Plano_Contas3, S9_Classes.Classe_Plano_Contas3, Tela_Plano_Contas_Nivel3)
    Dim _Controlador As S9_Classes.Classe_Plano_Contas3
    ''' <summary>
    ''' Set by Codigo_LostFocus when focus leaves toward the save button with a repeated code. The
    ''' next save validation clears it and fails without saving.
    ''' </summary>
    Dim _Carregando As Boolean = False

#Region "Auxiliares"
    Public ReadOnly Property Tela_Enum As Enumerador.Tela_Origem_Logs
        Get
            Return Enumerador.Tela_Origem_Logs.Tela_Plano_Contas_Nivel3
        End Get
    End Property
    Public Property Controlador As S9_Classes.Classe_Plano_Contas3
        Get
            Return _Controlador
        End Get
        Set(ByVal value As S9_Classes.Classe_Plano_Contas3)
            _Controlador = value
        End Set
    End Property

    ''' <summary>
    ''' Created in Configura. Its DirtyChanged event drives the save button, and it is paused around
    ''' programmatic row changes and restarted to take a new baseline.
    ''' </summary>
    Dim WithEvents _DChecker As S9_DirtyChecker.DirtyChecker


    Public ReadOnly Property Tela_Pai As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Plano_Contas3, S9_Classe_Dados.Plano_Contas3, S9_Classes.Classe_Plano_Contas3, Tela_Plano_Contas_Nivel3)
        Get
            Return _Tela_Busca
        End Get
    End Property


    ''' <summary>
    ''' The popup is kept in a Static local, so repeated clicks reuse it. A new one opens only when
    ''' none exists yet or the previous one is already closing.
    ''' </summary>
    Private Sub B_Ajuda_Nao_Mostrar_Rel_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Nao_Mostrar_Rel.MouseUp
        Static Janela_Ajuda As Ajuda_Nao_Mostrar_Rel_Plano_Contas

        If Janela_Ajuda Is Nothing OrElse Janela_Ajuda.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechando Then
            Janela_Ajuda = New Ajuda_Nao_Mostrar_Rel_Plano_Contas
            Janela_Ajuda.Mostrar(Me, Me.B_Ajuda_Nao_Mostrar_Rel)
        End If
    End Sub
#End Region

#Region "Executar"
    ''' <summary>
    ''' Order matters: the controller must be read from the host before it is bound as DataContext,
    ''' and the checker watches Grid_Host from here on.
    ''' </summary>
    Public Sub Configura(Tela_Pai As Tela_Busca_Simples) Implements ITela_Edicao_Local.Configura
        _Tela_Busca = Tela_Pai

        _Controlador = _Tela_Busca.Controlador
        Me.DataContext = _Controlador
        Me.Busca_Lateral.DataContext = _Controlador

        _DChecker = New S9_DirtyChecker.DirtyChecker
        _DChecker.Container = Me.Grid_Host
    End Sub

    ''' <summary>
    ''' Procura_Codigo only matters when the lookup fails. With 0, the deferred block creates a
    ''' blank row and shows the not-found dialog. With any other value it does nothing, so the
    ''' current row stays on screen. The Try only covers Acha1 itself, because the deferred block
    ''' runs later, outside it.
    ''' </summary>
    Public Async Sub Editar(Valor_Localizar As Object, Optional Volta_Primeira_Aba As Boolean = True, Optional Procura_Codigo As Object = 0, Optional Usar_Ordem As Boolean = False) Implements ITela_Edicao_Local.Editar
        ' Acha1 runs on the UI thread, so the controller and its context are not used by two
        ' threads at once. The not-found handling is sent through the Dispatcher.
        Try
            If Not _Tela_Busca.Controlador.Acha1(Valor_Localizar, Usar_Ordem) _
            Then
                Me.Dispatcher.BeginInvoke(Sub()
                                              If Procura_Codigo = 0 Then
                                                  _Tela_Busca.Controlador.Nova_Linha()
                                                  S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", "O registro não foi encontrado.", Me.B_Novo)
                                              End If
                                          End Sub)
            Else
                ' A stored record is shown: its code can no longer be edited and the checker
                ' baseline is reset to the loaded values.
                Codigo.IsEnabled = False
                _DChecker.Pausado = False
                _DChecker.Start()
            End If
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro" _
                           , ex.Message _
                           , Modal:=Tamanhos_Dialogo_Modal.Medio _
                           , Controle_Foco:=B_Novo _
                           , TextAlignment:=TextAlignment.Center)
        End Try
    End Sub


    ''' <summary>
    ''' Returns False without changing anything if there is no host, or if Verificar_DChecker is set
    ''' and the user refuses to discard edits.
    ''' </summary>
    Public Function Novo(Optional Verificar_DChecker As Boolean = False _
                         , Optional Novo_Codigo As Object = 0, Optional Ignorar_Foco As Boolean = False) As Boolean _
    Implements ITela_Edicao_Local.Novo
        If _Tela_Busca Is Nothing Then
            Return False
        End If

        If Verificar_DChecker AndAlso Not _DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar) Then
            Return False
        End If

        S9_Funcoes.Funcoes.Limpa_Mensagens_Erro(Me)
        Me.B_Gravar.Ocultar_Gravado()
        Me.Busca_Lateral.Limpar(True)
        Animar_Fixo(False)
        Animar_Inativo(False)

        ' With the default 0 a fresh row is created while the checker is paused. With a non-zero
        ' code the current row is kept and only its code is overwritten.
        If Novo_Codigo = 0 Then
            _DChecker.Pausado = True

            Controlador.Nova_Linha()
        End If
        ' For a fresh row this sets Codigo to 0. For example, Novo(True) leaves code 0, and
        ' Setar_Foco then puts the cursor in the code field.
        Controlador.Linha.Codigo = Novo_Codigo

        Codigo.IsEnabled = True
        Grid_Conteudo.IsEnabled = True

        Setar_Foco(Novo_Codigo, Ignorar_Foco)
        _DChecker.Pausado = False
        ' The baseline is retaken only for a fresh row, so a row kept with a new code still counts
        ' as changed.
        If Novo_Codigo = 0 Then
            _DChecker.Start()
        End If

        ' A screen that is not yet in the visual tree asks the host to show it.
        If Me.Parent Is Nothing Then _Tela_Busca.Exibe_Tela_Edicao()

        Return True
    End Function


    ''' <summary>
    ''' Procura_Codigo is an Object compared late-bound with "0". The integer 0 therefore equals "0"
    ''' and sends focus to Codigo when that field is enabled. Any other code, or a locked code
    ''' field, sends focus to Nome, or to B_Novo when Nome is disabled.
    ''' </summary>
    Public Sub Setar_Foco(Optional Procura_Codigo As Object = 0, Optional Ignorar_Foco As Boolean = False) Implements ITela_Edicao_Local.Setar_Foco
        If Ignorar_Foco Then
            Return
        End If

        If Not Codigo.IsEnabled Or Procura_Codigo <> "0" Then
            If Nome.IsEnabled Then
                Nome.Focus()
            Else
                B_Novo.Focus()
            End If
        Else
            Codigo.Focus()
        End If
    End Sub

#End Region

#Region "Controle da tela"
    Private Sub Inativo_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles Inativo.Checked
        Sobe_Desce_Inativo(Inativo.IsChecked)
    End Sub
    Private Sub Inativo_Unchecked(sender As Object, e As System.Windows.RoutedEventArgs) Handles Inativo.Unchecked
        Sobe_Desce_Inativo(Inativo.IsChecked)
    End Sub


    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        If Not _DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar) Then
            Exit Sub
        End If

        Me.IsEnabled = False
        _Tela_Busca.Remove_Tela()
    End Sub


    ''' <summary>
    ''' Works only on an empty code field. After the controller proposes the next code, whatever
    ''' Codigo now shows is looked up with a non-zero Procura_Codigo, so a code that is not found
    ''' leaves the current row in place without a dialog.
    ''' </summary>
    Private Sub Codigo_Clicou_Proximo_Codigo(sender As Object, e As System.Windows.RoutedEventArgs) Handles Codigo.Clicou_Proximo_Codigo
        If Codigo.Text <> "" Then
            Exit Sub
        End If

        Controlador.Proximo_Codigo()

        Editar(Codigo.Text, True, Codigo.Text)
    End Sub

    ''' <summary>
    ''' Runs only for an enabled field holding a number other than 0.
    ''' </summary>
    Private Sub Codigo_LostFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles Codigo.LostFocus
        If Not Codigo.IsEnabled Or Not IsNumeric(Codigo.Text) Then
            Exit Sub
        End If

        If Codigo.Text = "0" Then
            Exit Sub
        End If

        ' If focus moved to a command button, that button's action is handled here, because the
        ' lookup below could otherwise replace the row first.
        If TypeOf Keyboard.FocusedElement Is Button Then
            Select Case CType(Keyboard.FocusedElement, Button).Name
                Case B_Novo.Name
                    Novo(True)
                    Exit Sub
                Case B_Gravar.Name
                    _Carregando = True
                    ' With a repeated code the flag stays set and execution falls through to
                    ' Editar, which loads the existing record, and the pending save is then
                    ' refused.
                    If Not Controlador.Busca_Codigo_Repitido(Val(Codigo.Text)) Then
                        _Carregando = False
                        B_Gravar.Gravar()
                        Exit Sub
                    End If
                Case B_Voltar.Name
                    B_Voltar_Click()
                    Exit Sub
            End Select
        End If

        ' Typing a code that exists loads that record. For example, 15 not found gives
        ' Procura_Codigo 15, so nothing is reset and the user keeps filling the new row.
        Editar(CInt(Codigo.Text), True, CInt(Codigo.Text))
    End Sub


    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' Save is possible only while the checker reports unsaved changes.
        B_Gravar.IsEnabled = e.Dirty
    End Sub

    ''' <summary>
    ''' Setting e.Ocorreu_Erro tells the save button that saving failed. Each catch sets it, and
    ''' validation errors point focus at the field named by the exception.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Dim Controle_Foco_Erro As Control = B_Novo
        Dim Ordem_Zero As Boolean

        Try
            ' Taken before Gravar_Linha, so the log text follows the row's state before saving:
            ' Ordem 0 gives "Gravou um novo registro", anything else gives "Alterou um registro".
            Ordem_Zero = (_Tela_Busca.Controlador.Linha.Ordem = 0)

            If _Carregando Then _Carregando = False : e.Ocorreu_Erro = True : Exit Sub

            ' Detailed logging applies only to stored rows (Ordem > 0) when the branch setting
            ' asks for it. Old values are captured from the change tracker before saving, so they
            ' can be compared afterwards.
            Dim Log_Detalhado = (Ambiente.Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado And _
                (Controlador.Linha.Ordem > 0))
            Dim log As New Funcoes_Util_Dados.Log_Detalhado
            If Log_Detalhado Then log.Registrar_Valores_Antigos(Controlador.Linha _
                                                      , Controlador.Contexto_Linha.ChangeTracker)
            _Tela_Busca.Controlador.Gravar_Linha()

            ' The repeated-name warning set by Nome_LostFocus does not block saving; it is only
            ' shown after a successful save.
            If Me.Nome.Mensagem_Atencao <> String.Empty Then
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção" _
                   , Nome.Mensagem_Atencao _
                   , TextAlignment:=TextAlignment.Center)
            End If

            ' After a save the code is locked, and the checker takes the saved values as its new
            ' baseline, which disables the save button again.
            B_Novo.Focus()
            Codigo.IsEnabled = False
            _DChecker.Start()

            Funcoes.Limpa_Mensagens_Erro(Me)

            Dim Texto = IIf(Ordem_Zero, "Gravou um novo registro", "Alterou um registro")

            If Ambiente.Filial_Atual.Instancia.Gravar_Log Then
                Grava_Log(Texto & " - Código " & Controlador.Linha.Codigo _
                        , Funcoes_Util_Dados.Tipo_Log.Alteracao)
            End If

            If Log_Detalhado Then
                ' The detailed log compares only Codigo, Nome and Inativo, each paired with the
                ' label shown to the user.
                Dim Valores_Comparar_Log As New List(Of Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log)
                Valores_Comparar_Log.Add(New Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Codigo" _
                                                                                                                        , .Nome_Campo_Apresentar = "Código"})
                Valores_Comparar_Log.Add(New Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Nome" _
                                                                                                                        , .Nome_Campo_Apresentar = "Nome"})
                Valores_Comparar_Log.Add(New Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Inativo" _
                                                                                                                        , .Nome_Campo_Apresentar = "Inativo"})
                log.Gravar_Log_Detalhado(Funcoes_Util_Dados.Modulo_Log.Cadastro _
                             , Enumerador.Tela_Origem_Logs.Tela_Plano_Contas_Nivel3 _
                             , Valores_Comparar_Log _
                             , " Registro " & Controlador.Linha.Codigo)
            End If
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            e.Ocorreu_Erro = True

            ' A field name not listed here leaves focus on B_Novo.
            Select Case ex.Nome_Campo
                Case "Código"
                    Controle_Foco_Erro = Codigo
                    Codigo.Mensagem_Erro = ex.Message
                Case "Nome"
                    Controle_Foco_Erro = Nome
                    Nome.Mensagem_Erro = ex.Message
                Case "Plano de Contas Nível 2"
                    Controle_Foco_Erro = Plano2
                    Plano2.Mensagem_Erro = ex.Message
            End Select

            Dim Dlg As New Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message _
                    , Modal:=Tamanhos_Dialogo_Modal.Medio _
                    , Controle_Foco:=Controle_Foco_Erro)
        Catch ex As JaltaRio_Classe_Dados.Excecoes.Chave_Duplicada
            e.Ocorreu_Erro = True
            Codigo.Mensagem_Erro = ex.Frase_Geral_Codigo
            Dim Dlg As New Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Frase_Geral_Codigo _
                          , Modal:=Tamanhos_Dialogo_Modal.Medio _
                          , Controle_Foco:=Codigo)
        Catch ex As Exception
            e.Ocorreu_Erro = True
            Dim Dlg As New Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si, "Erro", ex.Message _
                          , Modal:=Tamanhos_Dialogo_Modal.Medio _
                          , Controle_Foco:=Controle_Foco_Erro)
        End Try
    End Sub
#End Region

#Region "Botões de controle"
    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As JaltaRioControls.ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        ' Closing is cancelled when the user keeps the unsaved edits.
        e.Cancelar = Not _DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar)
    End Sub

    Private Sub B_Novo_Click() Handles B_Novo.Click
        Novo(True)
    End Sub
#End Region

#Region "Trata busca lateral"
    Private Sub Busca_Lateral_Preparando_Para_Mover(sender As Object, ByRef e As JaltaRioControls.Preparando_Para_MoverEventArgs) _
    Handles Busca_Lateral.Preparando_Para_Mover
        ' Moving is refused while the list is disabled or the flag is set.
        If Not Me.Busca_Lateral.IsEnabled OrElse _Editando Then
            e.Cancelar_Mover = True
            Exit Sub
        End If

        e.Cancelar_Mover = Not _DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar)
        If e.Cancelar_Mover Then Exit Sub
        ' Pausing keeps the row change made by the move from counting as an edit. Editar restarts
        ' the checker once the record is found.
        _DChecker.Pausado = True
    End Sub

    Private Sub Busca_Lateral_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) _
    Handles Busca_Lateral.SelectionChanged
        ' An index of -1 (selection cleared) is ignored.
        If Busca_Lateral.SelectedIndex = -1 Then
            Exit Sub
        End If

        If Not _DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar) Then
            Exit Sub
        End If

        ' Reselecting the row already shown does nothing. Otherwise the lookup is by Ordem, and a
        ' not-found result creates a blank row and shows the dialog.
        If Controlador.Linha.Ordem = CType(Busca_Lateral.SelectedItem, View_Plano_Contas3).Ordem Then
            Exit Sub
        End If

        Editar(CType(Busca_Lateral.SelectedItem, View_Plano_Contas3).Ordem, False, 0, True)
    End Sub
#End Region

#Region "Controle de teclado"
    Private Sub Tela_Plano_Contas_Nivel3_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles MyBase.KeyDown
        ' Every key is marked handled up front. Only keys that reach Case Else are released, so
        ' Ctrl+P is consumed even when the code field is locked, while other Ctrl combinations
        ' fall through to the function keys.
        e.Handled = True

        If JaltaRio_Funcoes.Teclado.IsKeyDown(Keyboard.PrimaryDevice, JaltaRio_Funcoes.Teclado.Teclas_Sistema.Ctrl) Then
            Select Case e.Key
                Case Key.P
                    If Codigo.IsEnabled Then
                        Codigo_Clicou_Proximo_Codigo(sender, e)
                    End If
                    Exit Sub
            End Select
        End If

        Select Case e.Key
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Case Key.F2
                ' F2 saves only while there are unsaved changes. Focus moves to the button first
                ' so that pending field LostFocus handlers run before saving.
                If Me.B_Gravar.IsEnabled Then
                    B_Gravar.Focus()
                    B_Gravar.Gravar()
                End If
            Case Key.F5
                B_Novo_Click()
            Case Key.Escape
                Botoes_Controle_Tela.Fechar()
            Case Key.F11
                B_Voltar_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub
#End Region

#Region "Trata campos"
    Private Sub Nome_LostFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles Nome.LostFocus
        ' The duplicate-name check runs only for rows not yet stored (Ordem 0). The controller
        ' returns the code of the record already using the name, or 0 when there is none.
        If Controlador.Linha.Ordem <> 0 Then Exit Sub

        Dim rep = Controlador.Busca_Nome_Repetido(Nome.Text)

        If rep = 0 Then
            Nome.Mensagem_Atencao = ""
        Else
            Nome.Mensagem_Atencao = "O nome digitado já está em uso pelo código " & rep & "."
        End If
    End Sub

    Private Sub Plano2_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Plano2.Clicou_Lupa
        Controlador.Detalhe_Plano_Contas2.Selecionar(Tela_Raiz, Tela_Em_Si, "Planos de Contas Nível 2 - Busca", Me.Plano2 _
                                                     , Nothing, Plano2.Text, Nothing, Nothing, Nothing, "", Nothing _
                                                     , New Double() {300, 25, 100}, New Thickness(150, 50, 150, 50) _
                                                     , Nothing, False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub
#End Region

#Region "Botões passiveis de segurança"

    Private Sub B_Apagar_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Apagar.Click
        ' The delete permission check happens before any confirmation is shown. "Não" is the
        ' default button of the dialog.
        If Not Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Plano_Contas3", Seguranca.Classe_Segurancas.Tipo_Funcao.Excluir, Me.B_Apagar, "", True) Then
            Exit Sub
        End If

        Dim Dlg As New Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si, "Apagar", "Deseja apagar esse registro?", New String() {"Sim", "Não"} _
                                    , New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não" _
                                    , Modal:=Tamanhos_Dialogo_Modal.Medio)

        AddHandler Dlg.Dialogo_Concluido, Sub(d, args)
                                              If d.Botao_Selecionado = "Não" Then
                                                  B_Apagar.Focus()
                                                  Exit Sub
                                              End If

                                              Try
                                                  ' The code is read before Apagar_Linha, so the log
                                                  ' names the deleted record.
                                                  Dim Log_Cod = Controlador.Linha.Codigo
                                                  _Controlador.Apagar_Linha()

                                                  Grava_Log("Apagou registro: " & Log_Cod _
                                                            , Funcoes_Util_Dados.Tipo_Log.Exclusao)
                                                  ' The baseline is retaken before B_Novo_Click, so
                                                  ' Novo(True) finds nothing to discard and opens a
                                                  ' blank row without asking.
                                                  _DChecker.Start()
                                                  B_Novo_Click()
                                              Catch Ex As JaltaRio_Classe_Dados.Excecoes.Falha_Insercao
                                                  Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção" _
                                                                                , Ex.Message _
                                                                                , Modal:=Tamanhos_Dialogo_Modal.Medio _
                                                                                , Controle_Foco:=Codigo _
                                                                                , TextAlignment:=TextAlignment.Center)
                                              Catch ex As JaltaRio_Classe_Dados.Excecoes.Falha_Exclusao
                                                  Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção" _
                                                                                , ex.Mensagem_Geral _
                                                                                , Modal:=Tamanhos_Dialogo_Modal.Medio _
                                                                                , Controle_Foco:=B_Apagar _
                                                                                , TextAlignment:=TextAlignment.Center)
                                              Catch ex As Exception
                                                  Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção" _
                                                                                , ex.Message _
                                                                                , Modal:=Tamanhos_Dialogo_Modal.Medio _
                                                                                , Controle_Foco:=B_Apagar _
                                                                                , TextAlignment:=TextAlignment.Center)
                                              End Try
                                          End Sub
    End Sub
#End Region

#Region "Animações"
    Sub Sobe_Desce_Inativo(ByVal Desce As Boolean)
        Dim Sb As Storyboard

        If Desce Then
            ' Uses FindResource, which throws if the storyboard is missing, unlike Animar_Inativo,
            ' which skips a missing one.
            Sb = FindResource("Desce_Inativo")
        Else
            Sb = FindResource("Sobe_Inativo")
        End If
        Sb.Begin()
    End Sub

    ''' <summary>
    ''' Returns True as soon as any of Nome, Plano2, Inativo or Nao_Mostrar_Relatorio holds a value.
    ''' All four empty or unchecked gives False.
    ''' </summary>
    Private Function Verifica_Campos_Preenchidos() As Boolean
        If Me.Nome.Text <> "" Then
            Return True
        End If

        If Me.Plano2.Text <> "" Then
            Return True
        End If

        If Me.Inativo.IsChecked Then
            Return True
        End If

        If Me.Nao_Mostrar_Relatorio.IsChecked Then
            Return True
        End If

        Return False
    End Function

    Private Sub Tela_Plano_Contas_Nivel3_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        ' Val of an empty code field gives 0, so a blank screen opens with the cursor in Codigo.
        Setar_Foco(Val(Codigo.Text))
        ' In fiscal mode the dock and undock control is hidden.
        If Ambiente.Fiscal.Geral.Executando_Fiscal Then
            Me.Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar = False
        End If
    End Sub

    ''' <summary>
    ''' Looks the storyboard up with TryFindResource and does nothing when it is absent.
    ''' </summary>
    Private Sub Animar_Fixo(ByVal Desce_Fixo As Boolean)
        Dim Sb As Storyboard = Nothing

        If Desce_Fixo Then
            Sb = CType(Me.TryFindResource("Desce_Fixo"), Storyboard)
        Else
            Sb = CType(Me.TryFindResource("Sobe_Fixo"), Storyboard)
        End If
        If Sb Is Nothing Then
            Exit Sub
        End If

        Sb.Begin()
    End Sub
    Private Sub Animar_Inativo(ByVal Desce_Inativo As Boolean)
        Dim Sb As Storyboard = Nothing

        If Desce_Inativo Then
            Sb = CType(Me.TryFindResource("Desce_Inativo"), Storyboard)
        Else
            Sb = CType(Me.TryFindResource("Sobe_Inativo"), Storyboard)
        End If
        If Sb Is Nothing Then
            Exit Sub
        End If

        Sb.Begin()
    End Sub
#End Region

    Private Sub Codigo_PreviewTextInput(sender As Object, e As System.Windows.Input.TextCompositionEventArgs) Handles Codigo.PreviewTextInput
        ' Rejects any typed text for which the integer check returns an empty string, keeping
        ' Codigo numeric.
        If Funcoes.Verifica_Tecla_Integer(e.Text) = "" Then e.Handled = True
    End Sub

    ''' <summary>
    ''' Writes a normal-level register log for this screen. It includes the controller row's Nome as
    ''' read at call time and the current branch's Ordem.
    ''' </summary>
    Public Sub Grava_Log(ByVal Descricao As String, ByVal Tipo As Funcoes_Util_Dados.Tipo_Log)
        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Cadastro _
                                                          , Tela_Enum _
                                                          , Tipo _
                                                          , Funcoes_Util_Dados.Nivel_Log.Normal _
                                                          , Descricao _
                                                          , 0 _
                                                          , 0 _
                                                          , Controlador.Linha.Nome _
                                                          , Ambiente.Filial_Atual.Instancia.Ordem _
                                                          , 0)
    End Sub
End Class
