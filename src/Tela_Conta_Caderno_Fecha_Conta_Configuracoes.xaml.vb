' Runs a WPF settings panel that edits the Configuracoes object held by the parent screen's
' Controlador. A DirtyChecker watches Grid_Conteudo_Config and enables the save button only while
' there are unsaved edits. Saving calls Salvar_Configuracoes, writes a log entry and restarts the
' checker. Leaving asks for confirmation when there are edits, then discards and reloads the
' settings, hides the panel and moves focus back into the parent. The three lookup buttons open
' selection dialogs through the same Configuracoes object.
Imports S9_DirtyChecker
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports JaltaRioControls
Imports S9_Classes
Imports S9_Utilitarios_Dados
Imports S9_Excecao
Imports S9_Excecao.Excecoes.Validacao
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Classes.Classe_Financeiro
Imports S9_Classe_Dados.Util
Imports S9_Utilitarios_Dados.FiltroUtil.FiltroGenerico.Generica
Imports S9_Classe_Dados.Util.Log_Classes


Public Class Tela_Conta_Caderno_Fecha_Conta_Configuracoes
#Region " DIRTY CHECKER "

    ''' <summary>
    ''' Tracks edits inside Grid_Conteudo_Config. Its DirtyChanged event drives the save button, and
    ''' calling Start again after a successful save makes the current values the new clean baseline.
    ''' </summary>
    Private WithEvents _DChecker As DirtyChecker


#End Region


#Region " ENUM "

    ''' <summary>
    ''' Parent screen whose Controlador.Configuracoes is the one object this panel saves, cancels,
    ''' reloads and searches through.
    ''' </summary>
    Private _Tela_Pai As Tela_Conta_Caderno_Fecha_Conta

#End Region

    ''' <summary>
    ''' InitializeComponent must run before Grid_Conteudo_Config is given to the checker as its
    ''' container. Start is called only after the container is set.
    ''' </summary>
    Public Sub New(ByVal Tela_Pai As Tela_Conta_Caderno_Fecha_Conta)
        InitializeComponent()

        _Tela_Pai = Tela_Pai

        _DChecker = New DirtyChecker
        _DChecker.Container = Grid_Conteudo_Config

        ' Inicia o controle de detecção de alterações
        _DChecker.Start()
    End Sub

#Region "Keydown"
    ''' <summary>
    ''' Handled is set up front and cleared only in Case Else, so F2 and Escape are always consumed,
    ''' even when F2 does nothing because the save button is disabled.
    ''' </summary>
    Private Sub Tela_Fecha_Conta_Conta_Caderno_Configuracoes_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        e.Handled = True

        Select Case e.Key

            Case Input.Key.F2
                If B_Gravar_Configuracao.IsEnabled Then
                    B_Gravar_Configuracao.Focus()
                    Me.B_Gravar_Configuracao.Gravar(False)
                End If

            ' Escape follows the same path as clicking Voltar, confirmation prompt included.
            Case Input.Key.Escape
                B_Voltar_Click()

            Case Else
                e.Handled = False

        End Select
    End Sub
#End Region

#Region "DirtyChecker"
    ''' <summary>
    ''' The save button follows the Dirty flag directly, so it stays disabled until a field in the
    ''' watched grid changes.
    ''' </summary>
    Private Sub _DChecker_DirtyChanged(ByVal sender As System.Windows.DependencyObject, ByVal e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Gravar_Configuracao.IsEnabled = e.Dirty
    End Sub
#End Region

#Region " BOTOES & TOOLBARS "

#Region " GRAVAR "
    ''' <summary>
    ''' Runs when the save button validates a save. Setting Ocorreu_Erro reports the failure back to
    ''' the button, and the message is shown once at the end of the method.
    ''' </summary>
    Private Sub B_Gravar_Configuracao_Valida_Gravacao(ByVal sender As Object, ByVal e As Valida_GravacaoEventArgs) Handles B_Gravar_Configuracao.Valida_Gravacao
        Dim msg As String = ""
        ' Focus returns to the save button after the error dialog unless a more specific field is
        ' chosen below.
        Dim Controle As Control = B_Gravar_Configuracao

        Try
            _Tela_Pai.Controlador.Configuracoes.Salvar_Configuracoes()

            S9_Classe_Dados.Util.Log.Log.Escrever(Log.Enum.Modulo.Financeiro, Log.Enum.Telas.Tela_Conta_Caderno_Fecha_Conta_Configuracoes, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Alterou, "Alterou configurações da tela")
            ' Foi gravado com sucesso atualiza o controlador para que
            ' nao fique disparando a tela de perguntar altera valores caso o usuario saia da area de trabalho
            Me._DChecker.Start()

        Catch ex As Campo_Obrigatorio_Branco
            e.Ocorreu_Erro = True
            msg = ex.Message

            ' Only the "Conta Bancária" field name gets its own focus target and inline error. Any
            ' other missing field leaves focus on the save button.
            Select Case ex.Nome_Campo
                Case "Conta Bancária"
                    Controle = Me.Busca_Conta_Bancaria
                    ' This inline error stays on the control until RadioButton_Usar_Esta_Conta is
                    ' unchecked.
                    Me.Busca_Conta_Bancaria.Mensagem_Erro = ex.Message
            End Select

        Catch ex As System.Exception
            e.Ocorreu_Erro = True
            msg = ex.Message
        End Try

        ' A successful save shows no dialog.
        If e.Ocorreu_Erro Then
            Dialogo.Exibir(Me.Tela_Raiz_Fecha_Contas_Caderno, Me.Tela_Em_Si_Fecha_Contas_Caderno, "Atenção", msg,
                           tamanho:=Tamanhos_Dialogo_Modal.Medio_Vertical, controle_foco:=Controle, follow_focus:=True)
        End If
    End Sub

#End Region


#Region "B_Voltar (click)"


    ''' <summary>
    ''' Leaves the panel, either from the Voltar button or from Escape.
    ''' </summary>
    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        ' A False result means the user chose to stay, so nothing is cancelled, reloaded or
        ' hidden.
        If _DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar_Configuracao,
                                                  "Existem alterações não gravadas. Deseja sair assim mesmo?", False) = False Then Exit Sub

        ' Cancela_Alteracoes runs before Carregar_Configuracoes, so the discarded edits are
        ' dropped and the settings are then reloaded.
        _Tela_Pai.Controlador.Configuracoes.Cancela_Alteracoes()
        _Tela_Pai.Controlador.Carregar_Configuracoes()

        S9_Classe_Dados.Util.Log.Log.Escrever(Log.Enum.Modulo.Financeiro, Log.Enum.Telas.Tela_Conta_Caderno_Fecha_Conta_Configuracoes, S9_Classe_Dados.Util.Log.Enum.Acao_BASICO.Foco_Saiu)

        ' The callback runs after the hide animation and moves keyboard focus to the next element
        ' in the parent screen, so focus is not left on the hidden panel.
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub()
                                                            Me._Tela_Pai.MoveFocus(New Input.TraversalRequest(Input.FocusNavigationDirection.Next))
                                                        End Sub, False, Nothing)
    End Sub

#End Region


#Region " Plano_Contas3 "
    ''' <summary>
    ''' Opens the level-3 chart-of-accounts search, seeded with the text already typed in the field.
    ''' The predicate keeps only entries whose Codigo is not 0, so an entry with Codigo 0 is never
    ''' offered.
    ''' </summary>
    Private Sub Plano_Contas3_Busca_Clicou_Lupa(ByVal sender As Object, ByVal e As Clicou_LupaEventArgs) Handles Plano_Contas3_Busca.Clicou_Lupa
        _Tela_Pai.Controlador.Configuracoes.Detalhe_Plano_Contas3.Selecionar(Tela_Raiz_Fecha_Contas_Caderno, _
                                                                             Tela_Em_Si_Fecha_Contas_Caderno, _
                                                                             "Planos de Contas Nível 3 - Busca", _
                                                                             Operacao_Saida_Busca, Nothing, _
                                                                             Plano_Contas3_Busca.Text, Nothing, _
                                                                             Function(F) F.Codigo <> 0, Nothing, _
                                                                             "Nome", Nothing, Nothing, _
                                                                             New Thickness(60, 20, 60, 20), _
                                                                             Plano_Contas3_Busca, False, False, _
                                                                             S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, _
                                                                             Nothing, 0, True, True, True, "")
    End Sub


#End Region

#Region " Operacao_Saida "
    ''' <summary>
    ''' Same lookup pattern for Operacao_Saida, but with no filter, so every entry can be selected.
    ''' </summary>
    Private Sub Operacao_Saida_Busca_Clicou_Lupa(ByVal sender As Object, ByVal e As Clicou_LupaEventArgs) Handles Operacao_Saida_Busca.Clicou_Lupa
        _Tela_Pai.Controlador.Configuracoes.Detalhe_Operacao_Saida.Selecionar(Tela_Raiz_Fecha_Contas_Caderno, _
                                                                                    Tela_Em_Si_Fecha_Contas_Caderno, _
                                                                                    "Operaçao de Saída - Busca", _
                                        Combo_Tabela_Preco_Padrao, Nothing, _
                                                                                    Operacao_Saida_Busca.Text, Nothing, _
                                                                                    Nothing, Nothing, _
                                        "Nome", Nothing, Nothing, _
                                        New Thickness(20, 20, 20, 20), _
                                        Operacao_Saida_Busca, False, False, _
                                        S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, _
                                        Nothing, 0, True, True, True, "")
    End Sub
#End Region


#Region " Conta_Bancaria "
    ''' <summary>
    ''' Same lookup pattern for the bank account, unfiltered and seeded with the current
    ''' Busca_Conta_Bancaria text.
    ''' </summary>
    Private Sub Conta_Busca_Clicou_Lupa(ByVal sender As Object, ByVal e As Clicou_LupaEventArgs) Handles Busca_Conta_Bancaria.Clicou_Lupa
        _Tela_Pai.Controlador.Configuracoes.Detalhe_Conta_Bancaria.Selecionar(Tela_Raiz_Fecha_Contas_Caderno, _
                                                                              Tela_Em_Si_Fecha_Contas_Caderno, _
                                                                              "Contas Bancárias - Busca", _
                                                                              Combo_Parcelamento_Padrao, Nothing, _
                                                                              Busca_Conta_Bancaria.Text, Nothing, _
                                                                              Nothing, Nothing, _
                                                                              "Nome", Nothing, Nothing, _
                                                                              New Thickness(20, 20, 20, 20), _
                                                                              Busca_Conta_Bancaria, False, False, _
                                                                              S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, _
                                                                              Nothing, 0, True, True, True, "")
    End Sub

#End Region

#Region " Radio Button "

    ''' <summary>
    ''' Clears the inline error that a failed save put on Busca_Conta_Bancaria once the option that
    ''' uses this account is unchecked.
    ''' </summary>
    Private Sub RadioButton_Usar_Esta_Conta_After_UnChecked() Handles RadioButton_Usar_Esta_Conta.After_UnChecked
        Me.Busca_Conta_Bancaria.Mensagem_Erro = ""
    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Keeps the help popup so that repeated clicks do not open a second copy while one is showing.
    ''' </summary>
    Private _Ajuda_Saida_Gerada_Fechamento As Ajuda_Conta_Caderno_Saida_Gerada_Fechamento
    Private Sub B_Ajuda_Saida_Gerada_Fechamento_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Saida_Gerada_Fechamento.MouseUp
        ' A new popup is created only when none exists yet or the last one has been closed.
        ' Clicking while it is open does nothing.
        If _Ajuda_Saida_Gerada_Fechamento Is Nothing OrElse _Ajuda_Saida_Gerada_Fechamento.Situacao = JaltaRioPopup_Situacao.Fechado Then
            _Ajuda_Saida_Gerada_Fechamento = New Ajuda_Conta_Caderno_Saida_Gerada_Fechamento
            _Ajuda_Saida_Gerada_Fechamento.Mostrar(Me, B_Ajuda_Saida_Gerada_Fechamento)
        End If
    End Sub

End Class
