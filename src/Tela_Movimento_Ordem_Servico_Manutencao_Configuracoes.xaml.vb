' A settings window for a maintenance service order, hosting three tab user controls that all
' point back to it. A DirtyChecker watches the editing area, so the save button is enabled only
' while there are unsaved edits. Saving and cancelling both go through the parent screen's
' configuration controller, so Tela_Pai must be set before either the save button or Back is used.
' Back or Escape asks before discarding edits, then restores the controller's values and removes
' this window from the parent.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classes
Imports S9_DirtyChecker
Imports S9_Funcoes

''' <summary>
''' Lógica interna para Tela_Movimento_Ordem_Servico_Manutencao_Configuracoes.xaml
''' </summary>
Partial Public Class Tela_Movimento_Ordem_Servico_Manutencao_Configuracoes

    Public Sub New()
        InitializeComponent()

        ' Each tab's control gets a back-reference to this window; the tab elements exist only
        ' after InitializeComponent.
        UC_Geral.Tela_Pai = Me
        UC_Prod_Serv.Tela_Pai = Me
        UC_Saida.Tela_Pai = Me

        ' Start runs here and again after each successful save, so the checker compares later
        ' edits against that point.
        _DChecker = New DirtyChecker
        _DChecker.Container = Tela_Em_Si_Contagem_Configuracoes
        _DChecker.Start()
    End Sub

    ''' <summary>
    ''' DirectCast throws if the tab hosts a control of another type.
    ''' </summary>
    ReadOnly Property UC_Geral As UC_Movimento_Ordem_Servico_Manutencao_Configuracoes_Geral
        Get
            Return DirectCast(Aba_Geral.UserControl, UC_Movimento_Ordem_Servico_Manutencao_Configuracoes_Geral)
        End Get
    End Property

    ReadOnly Property UC_Prod_Serv As UC_Movimento_Ordem_Servico_Manutencao_Configuracoes_Prod_Serv
        Get
            Return DirectCast(Aba_Prod_Serv.UserControl, UC_Movimento_Ordem_Servico_Manutencao_Configuracoes_Prod_Serv)
        End Get
    End Property

    ReadOnly Property UC_Saida As UC_Movimento_Ordem_Servico_Manutencao_Configuracoes_Saida
        Get
            Return DirectCast(Aba_Saida.UserControl, UC_Movimento_Ordem_Servico_Manutencao_Configuracoes_Saida)
        End Get
    End Property

    Private WithEvents _DChecker As DirtyChecker
    Public Property Controlador As Classe_Saida_Tela_Ordem_Servico_Configuracoes_Manutencao

    Private WithEvents _Tela_Pai As Tela_Movimento_Ordem_Servico_Manutencao

    ''' <summary>
    ''' A non-Nothing parent also copies its configuration controller into Controlador; Nothing
    ''' leaves Controlador as it was.
    ''' </summary>
    Public Property Tela_Pai As Tela_Movimento_Ordem_Servico_Manutencao
        Get
            Return _Tela_Pai
        End Get
        Set(value As Tela_Movimento_Ordem_Servico_Manutencao)
            _Tela_Pai = value
            If Not _Tela_Pai Is Nothing Then
                Controlador = _Tela_Pai.Controlador.Controlador_Configuracao
            End If
        End Set
    End Property

    ''' <summary>
    ''' Setting Ocorreu_Erro tells the button the save failed. A blank "Operação Padrão" switches
    ''' the slider to index 2 and marks and focuses the operation search field; any other error only
    ''' shows its message.
    ''' </summary>
    Private Sub B_Gravar_Configuracao_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar_Configuracao.Valida_Gravacao
        Dim Controle_Foco As Control = B_Gravar_Configuracao

        Try
            Me.Tela_Pai.Controlador.Controlador_Configuracao.Salvar_Configuracoes()
            ' Restarting the checker makes the saved values the new baseline.
            Me._DChecker.Start()

        Catch ex_vnb As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            e.Ocorreu_Erro = True
            If ex_vnb.Nome_Campo = "Operação Padrão" Then
                Controle_Foco = Me.UC_Saida.Operacao_Busca
                Me.UC_Saida.Operacao_Busca.Mensagem_Erro = ex_vnb.Message
                Me.Slider_Menu.SelectedIndex = 2
            End If
            Dialogo.Exibir(Me.Tela_Raiz_Configuracoes_OS, Me.Tela_Em_Si_Contagem_Configuracoes, "Atenção", ex_vnb.Message, foco:=Controle_Foco)

        Catch ex As Exception
            e.Ocorreu_Erro = True
            Dialogo.Exibir(Me.Tela_Raiz_Configuracoes_OS, Me.Tela_Em_Si_Contagem_Configuracoes, "Atenção", ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' F2 saves only while the button is enabled, and Escape acts as Back; any other key is left
    ''' unhandled so it keeps routing.
    ''' </summary>
    Private Sub Tela_Movimento_Ordem_Servico_Lancamento_Configuracoes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = True
        Select Case e.Key
            Case Key.F2
                If B_Gravar_Configuracao.IsEnabled = True Then
                    B_Gravar_Configuracao.Focus()
                    B_Gravar_Configuracao.Gravar()
                End If
                Exit Select
            Case Key.Escape
                B_Voltar_Click()
                Exit Select
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Tela_Movimento_Ordem_Servico_Lancamento_Configuracoes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' The controller cancels first, then bindings are notified and the values are reloaded,
        ' before the window is removed.
        If Me._DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar_Configuracao) Then
            Me.Tela_Pai.Controlador.Controlador_Configuracao.Cancela_Alteracoes()
            Me.Tela_Pai.Controlador.Envia_Propriedade_Alterada("Controlador_Configuracao")
            Me.Tela_Pai.Controlador.Carrega_Valor_Configuracao()
            Me.Tela_Pai.Remove_Tela_Configuracoes_Ordem_Servico()
        End If
    End Sub

    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' The button follows the checker's dirty flag directly.
        Me.B_Gravar_Configuracao.IsEnabled = e.Dirty
    End Sub

End Class
