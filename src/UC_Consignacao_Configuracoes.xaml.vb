' Hosts the consignment settlement settings screen, whose bindings point at the parent screen's
' configuration controller. On load it asks the controller for the previous settings, grabs the
' general and options tabs from the slider menu, and starts a dirty checker over the whole
' control, so the save button is enabled only while something has changed. Saving runs through the
' save button's validation event: it clears old warnings, validates, saves and restarts the dirty
' checker. Validation exceptions are matched by field name to a tab, a warning and a focus target.
' Leaving asks for confirmation when there are unsaved edits, then discards the controller's
' changes.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Funcoes
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes.Animacoes
Imports S9_Excecao
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_DirtyChecker

Public Class ConsignmentSettingsScreen
    Implements INotifyPropertyChanged
    ''' <summary>
    ''' Watches the container set in Loaded, and its DirtyChanged event drives whether B_Gravar is
    ''' enabled.
    ''' </summary>
    WithEvents _DChecker As New DirtyChecker
    Private _Tela_Pai As DockableScreen3

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Set only in Loaded and used without checks by the validation handler, so saving depends on
    ''' Loaded having run first.
    ''' </summary>
    Private _Aba_Geral As UC_Consignacao_Configuracoes_Geral
    Private _Aba_Opcoes As UC_Consignacao_Configuracoes_Opcoes

    Sub New(Pai As DockableScreen3)
        MyBase.New()
        Me._Tela_Pai = Pai
        Me.InitializeComponent()

        ' The title defaults to outgoing settlement and switches to incoming when the controller's
        ' operation type is Entrada.
        Me.Titulo_Tela = "Acerto de Saídas"
        If Tela_Pai.Controlador.Entrada_Saida = S9_Ambiente.Enumerador.Tipos_Operacao.Entrada Then
            Me.Titulo_Tela = "Acerto de Entradas"
        End If
        Me.DataContext = Me.Tela_Pai.Controlador.Controlador_Configuracao
    End Sub

    Public ReadOnly Property Tela_Pai As DockableScreen3
        Get
            Return _Tela_Pai
        End Get
    End Property

    Private _Titulo_Tela As String
    Public Property Titulo_Tela As String
        Get
            Return _Titulo_Tela
        End Get
        Set(value As String)
            _Titulo_Tela = value
            ' Raises the change notification so anything bound to the title refreshes.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Titulo_Tela"))
        End Set
    End Property

    Private Sub UC_Consignacao_Configuracoes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Marked handled up front, and Case Else clears the flag so other keys keep routing. F2
        ' and Escape act only while their buttons are enabled, so F2 does nothing when there are
        ' no pending changes.
        e.Handled = True
        Select Case e.Key
            Case Key.F2
                If B_Gravar.IsEnabled Then
                    B_Gravar.Focus()
                    B_Gravar.Gravar()
                End If
            Case Key.Escape
                If B_Voltar.IsEnabled Then
                    B_Voltar.Focus()
                    B_Voltar_Click()
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' When the user declines to leave with unsaved changes, the screen stays open and the
        ' controller keeps its edits.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?") Then Exit Sub
        ' Discards the edits held in the controller before hiding the screen.
        Tela_Pai.Controlador.Controlador_Configuracao.Cancela_Alteracoes()
        Ocultar_Tela(Me)
    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Try
            ' Clears the field messages and hides the warning borders from an earlier attempt, so
            ' only the current failure is shown.
            Limpa_Mensagens_Erro(Me)

            Me._Aba_Geral.Borda_Aviso_Preco.Visibility = Windows.Visibility.Collapsed
            Me._Aba_Opcoes.Borda_Aviso_Opcoes_Permitidas.Visibility = Windows.Visibility.Collapsed
            Me._Aba_Opcoes.Borda_Aviso_Opcoes_Permitidas_Para_Acerto_Resumido.Visibility = Windows.Visibility.Collapsed

            ' If validation throws, saving and the checker restart are skipped, so the screen
            ' stays dirty and B_Gravar stays enabled.
            Me.Tela_Pai.Controlador.Controlador_Configuracao.Validar_Configuracoes()

            Me.Tela_Pai.Controlador.Controlador_Configuracao.Salvar_Configuracoes()

            ' Restarting makes the saved values the new baseline, which disables B_Gravar until
            ' the next edit.
            Me._DChecker.Start()

        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' If the field name matches no case, focus stays on B_Gravar and the current tab is
            ' left as is.
            Dim Control_Focus As Control = B_Gravar
            Select Case ex.Nome_Campo
                Case "Tipo de Acerto Permitido"
                    Control_Focus = Me._Aba_Geral.Check_Resumido
                    Me._Aba_Geral.Alerta_Tipo_Acerto.Mensagem_Erro = ex.Message
                    Me.Slider_Menu.Seleciona_UserControl(Of UC_Consignacao_Configuracoes_Geral)()
                Case "Operação de Compra/Venda Padrão"
                    Control_Focus = Me._Aba_Geral.Operacao_Compra_Venda_Busca
                    Me._Aba_Geral.Operacao_Compra_Venda_Busca.Mensagem_Erro = ex.Message
                    Me.Slider_Menu.Seleciona_UserControl(Of UC_Consignacao_Configuracoes_Geral)()
                Case "Operação de devolução Padrão"
                    Control_Focus = Me._Aba_Geral.Operacao_Devolucao_Busca
                    Me._Aba_Geral.Operacao_Devolucao_Busca.Mensagem_Erro = ex.Message
                    Me.Slider_Menu.Seleciona_UserControl(Of UC_Consignacao_Configuracoes_Geral)()
                Case "Operação de Nova consignação Padrão"
                    Control_Focus = Me._Aba_Geral.Operacao_Consignacao_Busca
                    Me._Aba_Geral.Operacao_Consignacao_Busca.Mensagem_Erro = ex.Message
                    Me.Slider_Menu.Seleciona_UserControl(Of UC_Consignacao_Configuracoes_Geral)()
                Case "Opções Permitidas para o Acerto Resumido"
                    ' Both options cases show a bordered warning instead of a field message,
                    ' because the error concerns a group of check boxes.
                    Control_Focus = Me._Aba_Opcoes.Check_Saldo
                    Me._Aba_Opcoes.Borda_Aviso_Opcoes_Permitidas.Visibility = Windows.Visibility.Visible
                    Me.Slider_Menu.Seleciona_UserControl(Of UC_Consignacao_Configuracoes_Opcoes)()
                Case "Opções Permitidas para o Acerto Resumido com Leitor"
                    Control_Focus = Me._Aba_Opcoes.Check_Leito_Dev_Saldo
                    Me._Aba_Opcoes.Borda_Aviso_Opcoes_Permitidas_Para_Acerto_Resumido.Visibility = Windows.Visibility.Visible
                    Me.Slider_Menu.Seleciona_UserControl(Of UC_Consignacao_Configuracoes_Opcoes)()
            End Select

            Exibir(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_em_Si, "Atenção", ex.Message, , , , , Tamanhos_Dialogo_Modal.Medio, , Control_Focus)
            ' Tells the save button that the save failed.
            e.Ocorreu_Erro = True
        Catch ex2 As Excecoes.Validacao.Campo_Incorreto
            Dim Control_Focus As Control = B_Gravar
            Select Case ex2.Nome_Campo
                Case "Nenhum uso de preço"
                    ' Only this field name gets a tooltip and a visible border. The dialog still
                    ' returns focus to B_Gravar.
                    Me._Aba_Geral.Aviso_Preco.ToolTip = ex2.Message
                    Me._Aba_Geral.Borda_Aviso_Preco.Visibility = Windows.Visibility.Visible
                    Me.Slider_Menu.Seleciona_UserControl(Of UC_Consignacao_Configuracoes_Geral)()
            End Select

            Exibir(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_em_Si, "Atenção", ex2.Message, , , , , Tamanhos_Dialogo_Modal.Medio, , B_Gravar)
            e.Ocorreu_Erro = True
        Catch ex3 As Exception
            ' Any other exception shows only its message, without selecting a tab or marking a
            ' field.
            Exibir(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_em_Si, "Atenção", ex3.Message, , , , , Tamanhos_Dialogo_Modal.Medio, , B_Gravar)
            e.Ocorreu_Erro = True
        End Try
    End Sub

    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Gravar.IsEnabled = e.Dirty
    End Sub

    Private Sub UC_Consignacao_Configuracoes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Previous settings are loaded before the checker starts, so the loaded values become the
        ' clean baseline.
        Me.Tela_Pai.Controlador.Controlador_Configuracao.Carregar_Configuracoes_Anteriores()
        Me._Aba_Geral = Me.Slider_Menu.Retorna_UserControl(Of UC_Consignacao_Configuracoes_Geral)()
        Me._Aba_Opcoes = Me.Slider_Menu.Retorna_UserControl(Of UC_Consignacao_Configuracoes_Opcoes)()

        ' The checker watches the whole control, so edits on either tab count.
        Me._DChecker.Container = Me

        Me._DChecker.Start()

    End Sub
End Class
