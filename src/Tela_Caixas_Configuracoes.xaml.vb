' Edits cash-register settings held by a Classe_Caixas_Configuracoes controller, which serves as
' the screen's DataContext. A dirty checker watches the Tela_Em_Si container and enables the save
' button only while there are unsaved changes. Saving calls Controlador.Gravar and then restarts
' the checker. Leaving asks for confirmation when changes are pending, then hides the screen and
' returns focus.
Imports System.Data.Entity
Imports System.Security.Cryptography
Imports System.Windows.Markup
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Recursos

''' <summary>
''' Code-behind for the XAML UserControl; the XAML generates its named control fields.
''' The settings of the cash-register register (Classe_Caixas_Configuracoes), opened over the register; Retorno_Foco
''' takes the focus back when it closes.
''' </summary>
Public Class Tela_Caixas_Configuracoes

    ''' <summary>
    ''' Raises DirtyChanged once started; the handler ties the save button's enabled state to it.
    ''' </summary>
    Private WithEvents _DChecker As New S9_DirtyChecker.DirtyChecker
    Private ReadOnly _Retorno_Foco As System.Windows.UIElement

    Public ReadOnly Property Controlador As New Classe_Caixas_Configuracoes

    Public Sub New(Retorno_Foco As System.Windows.UIElement)
        InitializeComponent()
        _Retorno_Foco = Retorno_Foco
        DataContext = Controlador
        ' The container must be set before Start runs in Loaded.
        _DChecker.Container = Tela_Em_Si
    End Sub

    Private Sub Tela_Caixas_Configuracoes_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method persists per instance, so a repeated Loaded does
        ' not restart tracking and silently treat pending edits as clean.
        Static Carregada As Boolean = False
        If Carregada Then Exit Sub
        Carregada = True
        _DChecker.Start()
    End Sub

    Private Sub _DChecker_DirtyChanged(sender As System.Windows.DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Gravar_Configuracao.IsEnabled = e.Dirty
    End Sub

    Private Sub B_Gravar_Configuracao_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar_Configuracao.Valida_Gravacao
        Try
            Controlador.Gravar()
            ' Restarting after a successful save tracks changes from the saved values, which
            ' disables the button.
            _DChecker.Start()
        Catch ex As Exception
            ' Tells the save button that the save failed.
            e.Ocorreu_Erro = True
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Foco_Acessibilidade:=B_Gravar_Configuracao)
        End Try
    End Sub

    Private Sub B_Voltar_Configuracao_Click() Handles B_Voltar_Configuracao.Click
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar_Configuracao, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub
        Modulo_Animacoes.Ocultar_Tela(Me, 200, 0, True, Sub() _Retorno_Foco?.Focus(), False, Nothing)
    End Sub

    Private Sub Busca_Supervisor_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Busca_Supervisor.Clicou_Lupa
        Controlador.Detalhe_Supervisor.Selecionar(Tela_Raiz, Tela_Em_Si, "Funcionários - Busca", Busca_Supervisor, False, Busca_Supervisor.Text)
    End Sub

    Private Sub Busca_Caixa_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Busca_Caixa.Clicou_Lupa
        Controlador.Detalhe_Caixa.Selecionar(Tela_Raiz, Tela_Em_Si, "Caixas - Busca", Busca_Caixa, False, Busca_Caixa.Text)
    End Sub

    Private Sub Tela_Caixas_Configuracoes_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Every key is marked handled, and Case Else clears the flag, so only F2 and Escape are
        ' consumed.
        e.Handled = True
        Select Case e.Key
            Case System.Windows.Input.Key.F2
                ' F2 saves only when the dirty checker has enabled the button.
                If B_Gravar_Configuracao.IsEnabled Then B_Gravar_Configuracao.Gravar(False)
            Case System.Windows.Input.Key.Escape
                B_Voltar_Configuracao_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub

End Class
