' Settings screen for the SAT device. On first load the controller fills the manufacturer combo
' with the stored configuration, and the activation code is copied into the password box. A dirty
' checker then watches the root container, so the save button is enabled only while there are
' unsaved edits. Saving validates first, shows any message in a dialog, and clears the dirty
' memory after a successful write. Another button reads data back from the device into the
' controller, and keys F2 and Escape act as shortcuts.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports S9_Classes
Imports S9_DirtyChecker
Imports S9_Funcoes
Imports S9_Recursos
Imports S9_Utilitarios_Dados

Public Class Tela_SAT_Configuracoes
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    Private _Controlador As Classe_Configuracao_SAT
    Public ReadOnly Property Controlador As Classe_Configuracao_SAT
        Get
            Return _Controlador
        End Get
    End Property

    Public WithEvents _DChecker As DirtyChecker

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        _Controlador = New Classe_Configuracao_SAT
        DataContext = Controlador
    End Sub

    Private Sub Tela_SAT_Configuracoes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method keeps its value per instance, so the data loads
        ' only once even if Loaded fires again.
        Static _initialLoadDone As Boolean = False
        If _initialLoadDone Then Return
        _initialLoadDone = True
        Carregar_Dados_Iniciais()
    End Sub

    Private Async Sub Carregar_Dados_Iniciais()
        Await _Controlador.Carregar_Config_SAT(Combo_Fabricante)
        Cod_Ativacao.Password = _Controlador.SatProviders.StrCodAtivacao
        ' The checker starts only after the loaded values and the password are set, so that setup
        ' happens before tracking begins.
        _DChecker = New DirtyChecker With {.Container = Tela_Raiz}
        _DChecker.Start()
    End Sub

    ' PasswordBox.Password cannot be bound: each change is passed to the controller.
    Private Sub Cod_Ativacao_PasswordChanged(sender As Object, e As RoutedEventArgs) Handles Cod_Ativacao.PasswordChanged
        _Controlador.SatProviders.StrCodAtivacao = Cod_Ativacao.Password
    End Sub

    Private Async Sub B_Gravar_Click() Handles B_Gravar.Click

        ' Focusing the button moves focus out of the field being edited, so a binding that updates
        ' on lost focus reaches the controller before validation.
        Dispatcher.Invoke(Sub() B_Gravar.Focus())

        Dim Msg = _Controlador.Validar_Dados()
        If Msg <> "" Then
            Exibir_Dialogo(_Controlador.StrEntidade, Msg)
            Return
        End If

        Dim Gravou As Boolean
        ' A failed save shows nothing here and keeps the dirty state, so the button stays enabled.
        Gravou = Await _Controlador.Gravar

        If Gravou Then
            _DChecker.LimparMemoriaDirty()
            Exibir_Dialogo(_Controlador.StrEntidade, _Controlador.StrEntidade & " gravado com sucesso", B_Gravar)
        End If

    End Sub

    Public Sub Exibir_Dialogo(Titulo As String,
                                     Mensagem As String,
                                     Optional Retorno_Foco As UIElement = Nothing,
                                     Optional Dialogo_Erro As Boolean = False,
                                     Optional CallBack As Action = Nothing)
        Dialogo.Exibir(Tela_Raiz, _Tela_Em_Si, Titulo, Mensagem, , , , , Tamanhos_Dialogo_Modal.Media, , Retorno_Foco,
               Sub()
                   ' With no focus target, focus moves to the next element when the dialog closes,
                   ' and then the caller's callback runs.
                   If Retorno_Foco Is Nothing Then _
                      MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                   If CallBack IsNot Nothing Then
                       CallBack.Invoke
                   End If
               End Sub, , TextAlignment.Center, Dialogo_Erro)
    End Sub

    Private Sub Dados_Sat_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Dados_Sat.Click
        Carrega_Dados_SAT()
    End Sub

    Private Async Sub Carrega_Dados_SAT()

        Dispatcher.Invoke(Sub() Dados_Sat.Focus())

        Dim D = Await Controlador.Obter_Dados_SAT

        ' With code 12004 the content area is disabled and the controller's values are left
        ' unchanged.
        If D.CodigoMensagem = 12004 Then
            Dispatcher.Invoke(Sub() Borda_Conteudo.IsEnabled = False)
            Dispatcher.Invoke(Sub() Combo_Fabricante.Focus())
            Exibir_Dialogo("Dados do SAT", "Erro ao carregar os dados do SAT. Mensagem enviada da SEFAZ: " & D.Mensagem, Combo_Fabricante, True)
            Return
        End If

        Borda_Conteudo.IsEnabled = True

        Controlador.SatProviders.StrFabricante = D.SatProviders.StrFabricante
        Controlador.SatProviders.StrCodAtivacao = D.SatProviders.StrCodAtivacao

        Dispatcher.Invoke(Sub() MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)))

    End Sub

    Private Sub _DChecker_DirtyChanged(ByVal sender As System.Windows.DependencyObject, ByVal e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Gravar.IsEnabled = e.Dirty
    End Sub

    Private Sub Tela_SAT_Configuracoes_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Marked handled up front and reset in Case Else, so only F2 and Escape stop here.
        e.Handled = True
        Select Case e.Key
            Case Key.F2
                If B_Gravar.IsEnabled Then
                    B_Gravar.Focus()
                    ' Calls the handler directly and focuses the button first, for the same reason
                    ' as in the click handler.
                    B_Gravar_Click()
                End If
            Case Key.Escape
                If IsEnabled Then Cabecalho.Fechar()
            Case Else
                e.Handled = False
        End Select
    End Sub

End Class
