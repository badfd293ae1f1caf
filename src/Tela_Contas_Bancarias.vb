' Provides a WPF editor for bank account records, split into three tabs held by Slider_Menu:
' general data (index 0), boleto settings (1) and advanced settings (2). Configura either attaches
' the screen to a search host and shares that host's controller, or, on the modal path started by
' Exibir_Sem_Tela_Busca, creates a controller of its own. A DirtyChecker watching Grid_Host
' enables the save button and is paused while records load. Novo and Editar reset and load the
' record, and Setar_Foco picks the starting field. B_Gravar's validation event runs the save,
' writes the logs and maps validation exceptions to the field and tab at fault.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Utilitarios_Dados
Imports S9_Classe_Dados.Util.Log
Imports S9_Classes
Imports S9_Ambiente
Imports S9_DirtyChecker
Imports S9_Funcoes

Public Class Tela_Contas_Bancarias
    Implements ITela_Edicao_Local

    ''' <summary>
    ''' Raised with the saved row. When Nome carries a warning, it fires when that warning dialog
    ''' closes, whatever the mode. With no warning, it fires right after the save, and only in modal
    ''' mode.
    ''' </summary>
    Public Event Gravou_Conta_Bancaria(Conta As S9_Classe_Dados.Contas_Bancarias)
    ''' <summary>
    ''' True while Editar is loading a record. Busca_Lateral_Preparando_Para_Mover refuses to move
    ''' during that time. Editar clears the flag in its final dispatcher callback.
    ''' </summary>
    Private _Editando As Boolean = False
    ''' <summary>
    ''' Search host, set only by Configura when it receives a host. Tela_Pai and Grava_Log read it.
    ''' </summary>
    Public Tela_Busca As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Contas_Bancarias, S9_Classe_Dados.Contas_Bancarias, Classe_Contas_Bancarias, Tela_Contas_Bancarias)
    Public Property Controlador As Classe_Contas_Bancarias
    ''' <summary>
    ''' Declared WithEvents so that DChecker_DirtyChanged is wired up. Configura creates a new
    ''' instance over Grid_Host, and Loaded, Novo, the save and the delete start it.
    ''' </summary>
    Public WithEvents DChecker As DirtyChecker
    Private _Tela_Configuracao As Tela_Contas_Bancarias_Configuracoes
    Private _Espera_Cinza As New Espera_Cinza
    Private _UC_Contas_Bancarias_Geral As UC_Contas_Bancarias_Geral
    Private _UC_Contas_Bancarias_Avancado As UC_Contas_Bancarias_Avancado
    Private _UC_Contas_Bancarias_Boleto As UC_Contas_Bancarias_Boleto
    ''' <summary>
    ''' Chooses the closing path. False removes the screen through Tela_Busca, and True hides it
    ''' with an animation and hands focus back to Retorno_Foco_Sair.
    ''' </summary>
    Public Property Abriu_Sem_Tela_Busca As Boolean
    ''' <summary>
    ''' Control that gets focus once the modal-mode hide animation in B_Voltar_Click has finished.
    ''' </summary>
    Private Property Retorno_Foco_Sair As Control
    Public Event Fechou_Tela()
    ''' <summary>
    ''' Read once when the instance is built. MenuItem_Click checks it before opening the
    ''' configuration screen.
    ''' </summary>
    Private _Permite_Abrir_Configuracao As Boolean = Classe_Permissoes_Telas_Configuracao.CADASTRO_CONTAS_BANCARIAS

    Public Property Menu_Pai As JaltaRioControls.JaltaRioMenu_Principal = Nothing
    Public ReadOnly Property Tela_Pai As JaltaRioControls.JaltaRioTela_Acoplavel
        Get
            Return Tela_Busca
        End Get
    End Property

    ''' <summary>
    ''' With a host, the host is cast to the concrete generic search type, and its menu and
    ''' controller are shared, with the controller bound as DataContext. Without a host, a new
    ''' controller is created if none exists yet. Then the tab controls are taken from Slider_Menu
    ''' and given a back reference; the advanced one is null-checked. The DirtyChecker is created
    ''' here but not started, so Configura has to run before the Loaded handler uses it.
    ''' </summary>
    Public Sub Configura(ByVal Tela_Pai As Tela_Busca_Simples) Implements ITela_Edicao_Local.Configura
        If Tela_Pai IsNot Nothing Then
            Me.Tela_Busca = CType(Tela_Pai, Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Contas_Bancarias, S9_Classe_Dados.Contas_Bancarias, Classe_Contas_Bancarias, Tela_Contas_Bancarias))
            Me.Menu_Pai = Me.Tela_Busca.Menu_Pai
            Me._Controlador = Me.Tela_Busca.Controlador
            Me.DataContext = Me.Controlador
        End If
        If Me.Controlador Is Nothing Then
            Me._Controlador = New Classe_Contas_Bancarias
        End If

        Me._UC_Contas_Bancarias_Geral = Me.Slider_Menu.Retorna_UserControl(Of UC_Contas_Bancarias_Geral)()
        Me._UC_Contas_Bancarias_Geral.Tela_Pai = Me

        Me._UC_Contas_Bancarias_Boleto = Me.Slider_Menu.Retorna_UserControl(Of UC_Contas_Bancarias_Boleto)()

        Me._UC_Contas_Bancarias_Avancado = Me.Slider_Menu.Retorna_UserControl(Of UC_Contas_Bancarias_Avancado)()
        If Me._UC_Contas_Bancarias_Avancado IsNot Nothing Then
            Me._UC_Contas_Bancarias_Avancado.Tela_Pai = Me
        End If

        Me.DChecker = New DirtyChecker
        Me.DChecker.Container = Me.Grid_Host
    End Sub

    Public Sub New()
        InitializeComponent()

        ' In fiscal mode the tab strip is hidden. Tornar_Collapsed is used so that the Visibility
        ' binding does not decide the final state.
        If Ambiente.Fiscal.Geral.Executando_Fiscal Then
            Me.Tornar_Collapsed(Me.Slider_Menu)
        End If
    End Sub

    Public ReadOnly Property Tela_Enum As Enumerador.Tela_Origem_Logs
        Get
            Return Enumerador.Tela_Origem_Logs.Conta_Bancaria
        End Get
    End Property

    ''' <summary>
    ''' A Static local in an instance method is kept per instance, so this body runs once even
    ''' though WPF raises Loaded again each time the element re-enters the visual tree.
    ''' </summary>
    Private Sub Tela_Cartoes_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Static _loadedOnce As Boolean = False
        If _loadedOnce Then Exit Sub
        _loadedOnce = True

        If Ambiente.Fiscal.Geral.Executando_Fiscal Then
            Me.Botoes_Controle_Tela2.Mostra_Acoplar_Desacoplar = False
        End If

        ' Focus is set first on tab 0, on Código if it is enabled and on Nome if not. Dirty
        ' tracking starts only after that.
        Me.Setar_Foco(0)
        DChecker.Start()
    End Sub

    Private Sub Tornar_Collapsed(ByVal Elemento As FrameworkElement)
        If Elemento IsNot Nothing Then
            ' Replaces the Visibility binding before assigning Collapsed as a local value, so the
            ' element ends up collapsed.
            Elemento.SetBinding(VisibilityProperty, CStr(Nothing))
            Elemento.Visibility = Visibility.Collapsed
        End If
    End Sub

#Region "Botões"

    ''' <summary>
    ''' Asks before discarding unsaved changes. The screen is disabled before closing so it takes no
    ''' more input while it is removed or animated away.
    ''' </summary>
    Public Sub B_Voltar_Click() Handles B_Voltar.Click
        If Not Me.DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?") Then
            Exit Sub
        End If

        Me.IsEnabled = False

        If Me.Abriu_Sem_Tela_Busca = False Then
            Me.Tela_Busca.Remove_Tela()
        Else
            ' Modal path: hides the screen over 200 ms, then focuses the control that opened it.
            Modulo_Animacoes.Ocultar_Tela(Me, 200, 0, True, Sub()
                                                                Me.Retorno_Foco_Sair.Focus()
                                                            End Sub, False, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Docked mode cancels the close only when the user keeps the changes. Modal mode never lets
    ''' the control close itself: after confirmation it raises Fechou_Tela for the owner and sets
    ''' Cancelar. If the user declines, it returns without raising the event.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_Antes_Fechar(ByVal sender As Object, ByVal e As JaltaRioControls.ControleTelaEventArgs) Handles Botoes_Controle_Tela2.Antes_Fechar
        If Me.Abriu_Sem_Tela_Busca = False Then
            e.Cancelar = Not Me.DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?")
        Else
            If Not Me.DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?") Then
                Exit Sub
            End If

            RaiseEvent Fechou_Tela()

            e.Cancelar = True
        End If
    End Sub

    ''' <summary>
    ''' Passes True so that Novo asks before dropping unsaved edits.
    ''' </summary>
    Public Sub B_Novo_Click() Handles B_Novo.Click
        Me.Novo(True)
    End Sub

    ''' <summary>
    ''' Runs the save: a permission check, a snapshot of old values for the detailed log,
    ''' Gravar_Linha, then the UI reset and three kinds of logging. Every failure sets
    ''' e.Ocorreu_Erro so that B_Gravar knows the save did not complete. The catch blocks turn
    ''' validation exceptions into a message, a focused control and, where needed, a tab switch.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(ByVal sender As Object, ByVal e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Dim Ctrl_Dono_Foco As Control = Me.B_Gravar

        Try
            ' Ordem 0 marks a row that has never been saved, such as the one made by Nova_Linha.
            ' It selects the Incluir permission and the insert log texts; any other value selects
            ' Alterar.
            Dim EInsert As Boolean = (Me.Controlador.Linha.Ordem = 0)

            If Not Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem,
                                                                   "Contas_Bancarias",
                                                                   If(EInsert, Seguranca.Classe_Segurancas.Tipo_Funcao.Incluir, Seguranca.Classe_Segurancas.Tipo_Funcao.Alterar),
                                                                   Me.B_Gravar) Then
                e.Ocorreu_Erro = True
                Exit Sub
            End If

            ' Detailed logging applies only to existing rows (Ordem > 0) and only when the current
            ' filial enables it. New rows have no old values to compare.
            Dim Registrar_Log_Detalhado As Boolean = (Ambiente.Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado And Me.Controlador.Linha.Ordem > 0)

            Dim Log_Detalhado As New Funcoes_Util_Dados.Log_Detalhado

            If Registrar_Log_Detalhado Then
                ' Has to run before Gravar_Linha, because the old values are read from the
                ' context's change tracker before the save takes place.
                Log_Detalhado.Registrar_Valores_Antigos(Of S9_Classe_Dados.Contas_Bancarias)(Me.Controlador.Linha, Me.Controlador.Contexto_Linha.ChangeTracker)
            End If

            Me.Controlador.Gravar_Linha()
            ' Restarting the checker after the save makes the saved values count as clean, which
            ' turns the save button off again.
            Me.DChecker.Start()

            ' Re-enables the tabs that Novo switched off for a new record. Código is locked
            ' because the row now exists.
            Me.Slider_Menu.Habilita_Desabilita_Items(True, Nothing)
            Me._UC_Contas_Bancarias_Geral.Codigo.IsEnabled = False

            Dim Dialogo As Dialogo = Nothing
            ' A warning left on Nome is shown after a successful save. Gravou_Conta_Bancaria is
            ' then deferred to the dialog's completion.
            If Me._UC_Contas_Bancarias_Geral.Nome.Mensagem_Atencao <> String.Empty Then
                Dialogo = New Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", Me._UC_Contas_Bancarias_Geral.Nome.Mensagem_Atencao, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me._UC_Contas_Bancarias_Geral.Nome, False, "", True, False)
                AddHandler Dialogo.Dialogo_Concluido, Sub(Dlg, args)
                                                          RaiseEvent Gravou_Conta_Bancaria(Me.Controlador.Linha)
                                                      End Sub
            End If
            S9_Funcoes.Funcoes.Limpa_Mensagens_Erro(Me)

            If Dialogo Is Nothing AndAlso Me.Abriu_Sem_Tela_Busca = True Then
                RaiseEvent Gravou_Conta_Bancaria(Me.Controlador.Linha)
            End If

            If Ambiente.Filial_Atual.Instancia.Gravar_Log Then
                ' IIf returns Object, so the phrase is cast back to String.
                Dim Frase As String = CType(IIf(EInsert, "Gravou um novo registro", "Alterou um registro"), String)
                Me.Grava_Log(Frase & " - Código " & Me.Controlador.Linha.Codigo, Funcoes_Util_Dados.Tipo_Log.Gravou)
            End If

            If Registrar_Log_Detalhado Then
                ' Only Codigo, Nome and Inativo are compared in the detailed log, each with the
                ' label shown to the user.
                Dim Campos_Comparar As New List(Of Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log)
                With Campos_Comparar
                    .Add(New Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Codigo", .Nome_Campo_Apresentar = "Código"})
                    .Add(New Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Nome", .Nome_Campo_Apresentar = "Nome"})
                    .Add(New Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Inativo", .Nome_Campo_Apresentar = "Inativo"})
                End With

                Log_Detalhado.Gravar_Log_Detalhado(Funcoes_Util_Dados.Modulo_Log.Administrativo, Enumerador.Tela_Origem_Logs.Conta_Bancaria, Campos_Comparar, " Registro " & Me.Controlador.Linha.Codigo)
            End If

            ' This second log channel is written on every successful save, whatever the filial's
            ' Gravar_Log setting.
            If EInsert Then
                Dim Texto As String = "Gravou o registro " & Me.Controlador.Linha.Codigo
                Log.Escrever([Enum].Modulo.Cadastros, [Enum].Telas.Contas_Bancarias, [Enum].Acao_INTERMEDIARIO.Incluir, Texto)
            Else
                Dim Texto As String = "Alterou o registro " & Me.Controlador.Linha.Codigo
                Log.Escrever([Enum].Modulo.Cadastros, [Enum].Telas.Contas_Bancarias, [Enum].Acao_INTERMEDIARIO.Alterar, Texto)
            End If
        Catch det_Erro As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Nome_Campo selects the control to focus and the tab to show (0 general, 1 boleto, 2
            ' advanced). For example, a missing "Carteira" sets the error on Carteira, focuses it
            ' and sets Tab to 1, and closing the dialog switches to the boleto tab. An unmatched
            ' name keeps focus on B_Gravar and stays on tab 0.
            e.Ocorreu_Erro = True

            Dim Tab As Integer = 0
            Select Case det_Erro.Nome_Campo
                Case "Código" : Ctrl_Dono_Foco = Me._UC_Contas_Bancarias_Geral.Codigo : Me._UC_Contas_Bancarias_Geral.Codigo.Mensagem_Erro = det_Erro.Message
                Case "Nome" : Ctrl_Dono_Foco = Me._UC_Contas_Bancarias_Geral.Nome : Me._UC_Contas_Bancarias_Geral.Nome.Mensagem_Erro = det_Erro.Message
                Case "Agência" : Ctrl_Dono_Foco = Me._UC_Contas_Bancarias_Geral.Agencia : Me._UC_Contas_Bancarias_Geral.Agencia.Mensagem_Erro = det_Erro.Message
                Case "Conta" : Ctrl_Dono_Foco = Me._UC_Contas_Bancarias_Geral.Conta : Me._UC_Contas_Bancarias_Geral.Conta.Mensagem_Erro = det_Erro.Message
                Case "Banco" : Ctrl_Dono_Foco = Me._UC_Contas_Bancarias_Geral.Banco_Busca : Me._UC_Contas_Bancarias_Geral.Banco_Busca.Mensagem_Erro = det_Erro.Message
                Case "Fornecedor" : Ctrl_Dono_Foco = Me._UC_Contas_Bancarias_Geral.Fornecedor_Busca : Me._UC_Contas_Bancarias_Geral.Fornecedor_Busca.Mensagem_Erro = det_Erro.Message
                ' "Funcionários" sets no error text. It only points focus at the add-employee
                ' button on the advanced tab.
                Case "Funcionários" : Ctrl_Dono_Foco = Me._UC_Contas_Bancarias_Avancado.B_Adicionar_Funcionario : Tab = 2
                Case "Layout" : Ctrl_Dono_Foco = Me._UC_Contas_Bancarias_Boleto.Combo_Layout : Tab = 1 : Me._UC_Contas_Bancarias_Boleto.Combo_Layout.Mensagem_Erro = det_Erro.Message
                Case "Filial Boleto" : Ctrl_Dono_Foco = Me._UC_Contas_Bancarias_Boleto.Filial_Busca : Tab = 1 : Me._UC_Contas_Bancarias_Boleto.Filial_Busca.Mensagem_Erro = det_Erro.Message
                Case "Nosso Número" : Ctrl_Dono_Foco = Me._UC_Contas_Bancarias_Boleto.Nosso_Numero : Tab = 1 : Me._UC_Contas_Bancarias_Boleto.Nosso_Numero.Mensagem_Erro = det_Erro.Message
                Case "Carteira" : Ctrl_Dono_Foco = Me._UC_Contas_Bancarias_Boleto.Carteira : Tab = 1 : Me._UC_Contas_Bancarias_Boleto.Carteira.Mensagem_Erro = det_Erro.Message
                Case "Código do Beneficiário" : Ctrl_Dono_Foco = Me._UC_Contas_Bancarias_Boleto.Codigo_Beneficiario : Tab = 1 : Me._UC_Contas_Bancarias_Boleto.Codigo_Beneficiario.Mensagem_Erro = det_Erro.Message
                Case "Local de Pagamento" : Ctrl_Dono_Foco = Me._UC_Contas_Bancarias_Boleto.Local_Pgto : Tab = 1 : Me._UC_Contas_Bancarias_Boleto.Local_Pgto.Mensagem_Erro = det_Erro.Message
            End Select

            Dim Dialogo As New Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", det_Erro.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Ctrl_Dono_Foco, False, "", True, False)
            AddHandler Dialogo.Dialogo_Concluido, Sub(d, Argumentos)
                                                      ' The tab switch waits until the dialog has been
                                                      ' dismissed.
                                                      If Me.Slider_Menu.SelectedIndex <> Tab Then
                                                          Me.Slider_Menu.SelectedIndex = Tab
                                                      End If
                                                  End Sub
        Catch dlg As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            ' Any incorrect-field error is shown on Código. The screen returns to the first tab
            ' and the error text is set after the dialog closes.
            e.Ocorreu_Erro = True
            Dim Dialogo As New Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", dlg.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me._UC_Contas_Bancarias_Geral.Codigo, False, "", True, False)
            AddHandler Dialogo.Dialogo_Concluido, Sub(d, Argumentos)
                                                      If Me.Slider_Menu.SelectedIndex > 0 Then
                                                          Me.Slider_Menu.SelectedIndex = 0
                                                      End If
                                                      Me._UC_Contas_Bancarias_Geral.Codigo.Mensagem_Erro = dlg.Message
                                                  End Sub
        Catch dlg As JaltaRio_Classe_Dados.Excecoes.Chave_Duplicada
            ' A duplicate key is reported on Código at once, using the exception's own phrase for
            ' codes.
            e.Ocorreu_Erro = True
            Me._UC_Contas_Bancarias_Geral.Codigo.Mensagem_Erro = dlg.Frase_Geral_Codigo
            Dim Dialogo As New Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", dlg.Frase_Geral_Codigo, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me._UC_Contas_Bancarias_Geral.Codigo, False, "", True, False)
        Catch ex As Exception
            ' Any other exception is shown under the title "Erro", with focus returned to the tab
            ' strip.
            e.Ocorreu_Erro = True
            Dim Dialogo As New Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.Slider_Menu, False, "", True, False)
        End Try
    End Sub

    ''' <summary>
    ''' The save button is enabled exactly while the checker reports unsaved changes.
    ''' </summary>
    Private Sub DChecker_DirtyChanged(sender As Object, e As DirtyChangedEventArgs) Handles DChecker.DirtyChanged
        Me.B_Gravar.IsEnabled = e.Dirty
    End Sub
#End Region

#Region "Funções da Tela"

    ''' <summary>
    ''' Acts only when Código is blank. The controller fills in the next code, then Código.Text is
    ''' read again and passed to Editar both as the value to find and as Procura_Codigo. Novo
    ''' therefore keeps that code on the row before the search runs.
    ''' </summary>
    Public Sub Proximo_Codigo()
        If Me._UC_Contas_Bancarias_Geral.Codigo.Text = "" Then
            Me.Controlador.Proximo_Codigo()

            Me.Editar(Me._UC_Contas_Bancarias_Geral.Codigo.Text, True, Me._UC_Contas_Bancarias_Geral.Codigo.Text)
        End If
    End Sub


#End Region

#Region "Busca Lateral"
    ''' <summary>
    ''' Moving is refused while the list is disabled or Editar is still loading. Otherwise the user
    ''' confirms, and the checker is paused so that the load does not count as an edit. Novo,
    ''' reached through Editar, unpauses it.
    ''' </summary>
    Private Sub Busca_Lateral_Preparando_Para_Mover(ByVal sender As Object, ByRef e As JaltaRioControls.Preparando_Para_MoverEventArgs) Handles Busca_Lateral.Preparando_Para_Mover
        If Me.Busca_Lateral.IsEnabled = False OrElse Me._Editando = True Then
            e.Cancelar_Mover = True
            Exit Sub
        End If

        e.Cancelar_Mover = Not Me.DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?")

        If e.Cancelar_Mover = False Then
            Me.DChecker.Pausado = True
        End If
    End Sub

    ''' <summary>
    ''' An index of -1 comes from the list being cleared, as Novo does, and is ignored. Choosing the
    ''' row already shown (same Ordem) skips the reload. Any other row is loaded by Ordem, and
    ''' Procura_Codigo 0 makes Novo start a blank row first.
    ''' </summary>
    Private Sub Busca_Lateral_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles Busca_Lateral.SelectionChanged
        If Me.Busca_Lateral.SelectedIndex <> -1 Then
            If Not Me.DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?") Then
                Exit Sub
            End If

            If Me.Controlador.Linha.Ordem = CType(Me.Busca_Lateral.SelectedItem, S9_Classe_Dados.Contas_Bancarias).Ordem Then
                Exit Sub
            End If

            Me.Editar(CType(Me.Busca_Lateral.SelectedItem, S9_Classe_Dados.Contas_Bancarias).Ordem, False, 0, True)
        End If
    End Sub

#End Region

#Region "Controle Teclado"
    ''' <summary>
    ''' Handled is set up front and reset only in the last Case of the plain-key branch. Every
    ''' Ctrl/Command combination is therefore consumed, including ones with no action. Ctrl+P asks
    ''' for the next code only while Código is editable and still 0.
    ''' </summary>
    Private Sub Tela_Caixas_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        e.Handled = True

        If Teclado.IsKeyDown(Keyboard.PrimaryDevice, Teclado.Teclas_Sistema.Key_Apple_Control_Command) Then
            Select Case e.Key
                Case Key.P
                    If _UC_Contas_Bancarias_Geral.Codigo.IsEnabled AndAlso Me.Controlador.Linha.Codigo = 0 Then
                        Me._UC_Contas_Bancarias_Geral.Codigo_Clicou_Proximo_Codigo(sender, e)
                    End If

                    Exit Sub
            End Select
        Else
            Select Case e.Key
                Case Key.F1
                    Arquivos_Ajuda.Abrir_Ajuda(Me.Tela_Enum)

                ' Moving focus to the save button first takes it away from the field being edited
                ' before Gravar runs.
                Case Key.F2
                    If Me.B_Gravar.IsEnabled Then
                        Me.B_Gravar.Focus()
                        Me.B_Gravar.Gravar()
                    End If

                Case Key.F5
                    If Me.B_Novo.IsEnabled Then
                        Me.B_Novo_Click()
                    End If

                Case Key.Escape
                    If Me.Botoes_Controle_Tela2.IsEnabled Then
                        Me.Botoes_Controle_Tela2.Fechar()
                    End If

                Case Key.F11
                    If Me.B_Voltar.Visibility = Visibility.Visible AndAlso Me.B_Voltar.IsEnabled Then
                        Me.B_Voltar_Click()
                    End If
                Case Else
                    e.Handled = False
            End Select
        End If
    End Sub

#End Region

#Region "Botões Gerais dentro da Tela"
    ''' <summary>
    ''' Needs the Excluir permission, then asks for confirmation with "Não" as the default. On "Sim"
    ''' the code and the log phrase are read before Apagar_Linha, because the row is used
    ''' afterwards. Restarting the checker before B_Novo_Click keeps Novo from prompting about
    ''' unsaved changes. An insert failure sends focus to B_Voltar; other failures send it to
    ''' B_Apagar.
    ''' </summary>
    Private Sub B_Apagar_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Apagar.Click
        If Not Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Contas_Bancarias", Seguranca.Classe_Segurancas.Tipo_Funcao.Excluir, Me.B_Apagar) Then
            Exit Sub
        End If

        Dim Dialogo As New Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si, "Apagar",
                                   "Deseja apagar esse registro?",
                                   {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, False, "", True, False)

        AddHandler Dialogo.Dialogo_Concluido, Sub(d, args)
                                                  If d.Botao_Selecionado = "Não" Then
                                                      Me.B_Apagar.Focus()
                                                  Else
                                                      Try
                                                          Dim Codigo As Short = Me.Controlador.Linha.Codigo
                                                          Dim Frase_Log As String = "Ordem:" & Me.Controlador.Linha.Ordem & " Código:" & Me.Controlador.Linha.Codigo & " Nome:" & Me.Controlador.Linha.Nome

                                                          Me._Controlador.Apagar_Linha()
                                                          Me.Grava_Log("Apagou registro: " & Codigo, Funcoes_Util_Dados.Tipo_Log.Excluiu)

                                                          Log.Escrever([Enum].Modulo.Cadastros, [Enum].Telas.Contas_Bancarias, [Enum].Acao_BASICO.Excluir, Frase_Log)

                                                          Me._DChecker.Start()
                                                          Me.B_Novo_Click()
                                                      Catch ex As JaltaRio_Classe_Dados.Excecoes.Falha_Insercao
                                                          Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.B_Voltar, Nothing, "", TextAlignment.Center, False, True, False)
                                                      Catch ex2 As JaltaRio_Classe_Dados.Excecoes.Falha_Exclusao
                                                          Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex2.Mensagem_Geral, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)
                                                      Catch ex3 As Exception
                                                          Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex3.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)
                                                      End Try
                                                  End If
                                              End Sub
    End Sub
#End Region

#Region "Tela de Configuração"
    ''' <summary>
    ''' Handles only the screen-configuration entry, which is blocked when
    ''' _Permite_Abrir_Configuracao is False.
    ''' </summary>
    Private Sub MenuItem_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim Nome_Menu As String = S9_Funcoes.Funcoes.Menus.Retorna_Menu_Clicado(DirectCast(e.OriginalSource, JaltaRioControls.JaltaRioMenuItem))
        Select Case Nome_Menu
            Case "MENU_CONFIGURAR_TELA"
                If Me._Permite_Abrir_Configuracao = False Then
                    Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para abrir a tela de configurações.",
                                   Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.B_Novo, Nothing, "", TextAlignment.Center, False, True, False)
                Else : Me.Exibe_Tela_Configuracao()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' The grey wait layer is added before the configuration screen so that the configuration
    ''' screen sits above it. Both start at opacity 0 and fade in over 300 ms while the main content
    ''' is disabled. Focus goes to Faixa_Inicio or B_Voltar, depending on Habilita_Corporate.
    ''' </summary>
    Private Sub Exibe_Tela_Configuracao()
        Me._Tela_Configuracao = New Tela_Contas_Bancarias_Configuracoes
        Me._Tela_Configuracao.Tela_Pai = Me
        Me._Tela_Configuracao.Opacity = 0
        Me._Espera_Cinza.Opacity = 0
        Me.Tela_Em_Si.IsEnabled = False
        Me.Tela_Raiz.Children.Add(Me._Espera_Cinza)
        Me.Tela_Raiz.Children.Add(Me._Tela_Configuracao)
        Me._Espera_Cinza.Exibir(300)
        Me._Tela_Configuracao.Exibir(300, 0, Sub()
                                                 If Ambiente.Seguranca.Habilita_Corporate Then
                                                     Me._Tela_Configuracao.Faixa_Inicio.Focus()
                                                 Else
                                                     Me._Tela_Configuracao.B_Voltar.Focus()
                                                 End If
                                             End Sub, True)
    End Sub

    ''' <summary>
    ''' Reverses Exibe_Tela_Configuracao. Both elements are removed only in the completion callback,
    ''' after the fade-out, and focus then goes to Setar_Foco or B_Novo.
    ''' </summary>
    Public Sub Remove_Tela_Configuracao()
        Me.Tela_Em_Si.IsEnabled = True
        Me._Tela_Configuracao.Ocultar(300, 0, Sub()
                                                  Me.Tela_Raiz.Children.Remove(Me._Tela_Configuracao)
                                                  Me.Tela_Raiz.Children.Remove(Me._Espera_Cinza)

                                                  If Ambiente.Seguranca.Habilita_Corporate Then
                                                      Me.Setar_Foco()
                                                  Else
                                                      Me.B_Novo.Focus()
                                                  End If
                                              End Sub, True)
        Me._Espera_Cinza.Ocultar(300)
    End Sub
#End Region

    ''' <summary>
    ''' Modal setup: marks the mode, stores where focus returns, builds its own controller through
    ''' Configura(Nothing), hides the docking and navigation controls, and shrinks the minimum size
    ''' by 20 in each direction. It then shows the screen and starts a blank record.
    ''' </summary>
    Public Sub Exibir_Sem_Tela_Busca(ByVal Container As Grid, ByVal Container_Desabilitar As Grid, ByVal Retorno_Foco As Control, Optional ByVal Exibir_Botao_Novo As Boolean = False, Optional Menu_Pai As JaltaRioControls.JaltaRioMenu_Principal = Nothing)
        ' MUDANÇAS NA TELA PARA SER USADA NO MODAL, MANTER AQUI E NÃO INICIALIZAR NO LOAD
        Me.Abriu_Sem_Tela_Busca = True
        Me.Retorno_Foco_Sair = Retorno_Foco
        Me.Menu_Pai = Menu_Pai

        Me.Configura(Nothing)
        Me.DataContext = Me.Controlador
        Me.Botoes_Controle_Tela2.Mostra_Acoplar_Desacoplar = False
        Me.Botoes_Controle_Tela2.Mostra_Fechar = True
        Me.Botoes_Controle_Tela2.Mostra_Maximizar_Restaurar = False
        Me.Botoes_Controle_Tela2.Mostra_Minimizar = False
        Me.Botoes_Controle_Tela2.Mostrar_Chanfro = False

        ' TROCAR BOTOES GRAVAR, EXCLUIR E PESQUISAR
        Me.Busca_Lateral.Visibility = Visibility.Collapsed
        Me.B_Apagar.Visibility = Visibility.Collapsed
        Me.B_Novo.Visibility = If(Exibir_Botao_Novo, Visibility.Visible, Visibility.Collapsed)
        Me.B_Voltar.Visibility = Visibility.Collapsed

        ' TROCA MARGEM DO BOTAO GRAVAR
        Me.B_Gravar.Margin = New Thickness(0, 0, 0, 0)

        ' TROCAR ALTURAS E LARGURAS
        Me.MinHeight = Me.MinHeight - 20
        Me.MinWidth = Me.MinWidth - 20

        ' AJUSTA MARGEM DA TELA
        Me.Padding = New Thickness(15, 12.5, 15, 12.5)

        Modulo_Animacoes.Exibir_Tela(Me, Container, Container_Desabilitar, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        ' CHAMAR NOVO SEM PERGUNTAR SE DESEJA SAIR OU NAO
        Me.Novo(False)
    End Sub

#Region "Funçoes Públicas da Tela"
    ''' <summary>
    ''' Returns False only when the user chooses to keep unsaved changes. When Novo_Codigo is 0, the
    ''' checker is paused, a blank row is created, tab 0 is selected, tab items are switched off,
    ''' and tracking restarts at the end. A non-zero value keeps the current row and only sets its
    ''' code. For example, Editar with Procura_Codigo 15 leaves Codigo = 15 before the search. A
    ''' value above 32767 makes CShort throw.
    ''' </summary>
    Public Function Novo(Optional ByVal VerificarDChecker As Boolean = False,
                         Optional ByVal Novo_Codigo As Object = 0,
                         Optional ByVal Ignorar_Foco As Boolean = False) As Boolean Implements ITela_Edicao_Local.Novo

        ' When the screen is not yet in the visual tree, the search host is asked to display it
        ' first.
        If Me.Parent Is Nothing Then Me.Tela_Busca.Exibe_Tela_Edicao()

        If VerificarDChecker AndAlso Not Me.DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?") Then Return False

        S9_Funcoes.Funcoes.Limpa_Mensagens_Erro(Me)
        Me.B_Gravar.Ocultar_Gravado()
        Me.Busca_Lateral.Limpar(True)
        Me._UC_Contas_Bancarias_Geral.Codigo.IsEnabled = True

        If Novo_Codigo = 0 Then
            Me.DChecker.Pausado = True

            Me.Controlador.Nova_Linha()
            Me.Slider_Menu.SelectedIndex = 0
            Me.Slider_Menu.Habilita_Desabilita_Items(Of UC_Contas_Bancarias_Geral)(False, Nothing)
        End If

        Me.Controlador.Linha.Codigo = CShort(Novo_Codigo)

        Setar_Foco(Novo_Codigo, Ignorar_Foco)

        Me.DChecker.Pausado = False

        If Novo_Codigo = 0 Then
            Me.DChecker.Start()
        End If

        Return True
    End Function

    ''' <summary>
    ''' The caller regains control at the Await. _Editando blocks list moves until the final
    ''' callback. Novo resets the screen without confirmation and without focusing. Acha1 runs on a
    ''' pool thread, and all UI work is sent back through Dispatcher.BeginInvoke. A missed search
    ''' with Valor_Localizar 0 creates a blank row and shows a "not found" message.
    ''' </summary>
    <DebuggerStepThrough>
    Public Async Sub Editar(ByVal Valor_Localizar As Object, Optional ByVal Volta_Primeira_Aba As Boolean = True, Optional ByVal Procura_Codigo As Object = 0, Optional ByVal Usar_Ordem As Boolean = False) Implements ITela_Edicao_Local.Editar

        Dim Valor_Buscar As Object = Valor_Localizar

        Me._Editando = True

        Me.Novo(Novo_Codigo:=Procura_Codigo, Ignorar_Foco:=True)

        Me.Busca_Lateral.Limpar(True)

        Await System.Threading.Tasks.Task.Factory.StartNew(Sub()
                                                               If Me.Controlador.Acha1(CInt(Valor_Buscar), Usar_Ordem) = False Then
                                                                   Me.Dispatcher.BeginInvoke(Sub()
                                                                                                 If Valor_Localizar = 0 Then
                                                                                                     Me.Controlador.Nova_Linha()

                                                                                                     Dialogo_Modal.Mostrar("Atenção", "O registro não foi encontrado.", Me.B_Novo)
                                                                                                 End If
                                                                                             End Sub)
                                                               End If
                                                           End Sub)

        ' Queued after the background search ends. At equal priority it therefore runs after any
        ' not-found handling queued from inside the task.
        Me.Dispatcher.BeginInvoke(Sub()
                                      If Me.Parent Is Nothing Then
                                          Me.Tela_Busca.Exibe_Tela_Edicao()
                                      End If

                                      Me.Setar_Foco(Valor_Localizar)

                                      Me._Editando = False
                                  End Sub)
    End Sub

    ''' <summary>
    ''' On tab 0 a non-zero code focuses Nome. A zero code focuses Código when it is editable, or
    ''' focuses Nome and selects its text when it is not. Tab 1 focuses the boleto Configuracao
    ''' field, and any other tab focuses Tipo_Conta.
    ''' </summary>
    Public Sub Setar_Foco(Optional ByVal Procura_Codigo As Object = 0, Optional ByVal Ignorar_Foco As Boolean = False) Implements ITela_Edicao_Local.Setar_Foco
        If Ignorar_Foco Then Exit Sub

        If Me.Slider_Menu.SelectedIndex = 0 Then
            Me._UC_Contas_Bancarias_Geral.Focus()

            If Procura_Codigo <> 0 Then
                Me._UC_Contas_Bancarias_Geral.Nome.Focus()
            Else
                If Me._UC_Contas_Bancarias_Geral.Codigo.IsEnabled Then
                    Me._UC_Contas_Bancarias_Geral.Codigo.Focus()
                Else
                    Me._UC_Contas_Bancarias_Geral.Nome.Focus()
                    Me._UC_Contas_Bancarias_Geral.Nome.SelectAll()
                End If
            End If
        ElseIf Me.Slider_Menu.SelectedIndex = 1 Then
            Me.Slider_Menu.Retorna_UserControl(Of UC_Contas_Bancarias_Boleto)().Configuracao.Focus()
        Else
            Me.Slider_Menu.Retorna_UserControl(Of UC_Contas_Bancarias_Avancado)().Tipo_Conta.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Plays the storyboard resource named for the chosen direction. FindResource throws if that
    ''' key is missing.
    ''' </summary>
    Public Sub Sobe_Desce_Inativo(ByVal Desce As Boolean)
        Dim Sb As Storyboard
        If Desce Then
            Sb = DirectCast(Me.FindResource("Desce_Inativo"), Storyboard)
        Else
            Sb = DirectCast(Me.FindResource("Sobe_Inativo"), Storyboard)
        End If

        Sb.Begin()
    End Sub

    ''' <summary>
    ''' Writes an administrative log entry tagged with this screen's enum. It carries the current
    ''' row's Nome and the active filial's Ordem.
    ''' </summary>
    Public Sub Grava_Log(ByVal Descricao As String, ByVal Tipo As Funcoes_Util_Dados.Tipo_Log)
        Dim Titulo As String = ""

        If Me.Tela_Busca Is Nothing Then
            Dim Tela_Aberta = Arvore_Visual.Localiza_Visual_Parent(Of JaltaRioControls.JaltaRioTela_Acoplavel)(Me, Nothing)
            If Tela_Aberta Is Nothing Then
                Titulo = "[NÃO LOCALIZADO]"
            Else
                Titulo = Tela_Aberta.Titulo
            End If
        Else
            Titulo = Me.Tela_Busca.Titulo
        End If

        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Administrativo,
                                       Me.Tela_Enum,
                                       Tipo,
                                       Funcoes_Util_Dados.Nivel_Log.Nao_Definido_0,
                                       Descricao,
                                       0,
                                       0,
                                       Me.Controlador.Linha.Nome,
                                       Ambiente.Filial_Atual.Instancia.Ordem,
                                       0,
                                       False)
    End Sub
#End Region
End Class
