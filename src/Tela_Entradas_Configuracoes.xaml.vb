' Runs the entry settings screen, bound to a configuration controller that the parent entry screen
' passes in. A dirty checker watches Tela_Em_Si and enables B_Gravar only while there are unsaved
' changes. Saving goes through the controller's Gravar. A required-field validation error is
' routed by field name to the matching control on the defaults user control, which gets the
' message and, after the dialog, focus. Leaving asks for confirmation when there are changes,
' cancels the controller's changes, then hides the screen. Escape and F2 act as shortcuts for
' leaving and saving.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Funcoes
Public Class Tela_Entradas_Configuracoes
    Dim _Tela_Pai As Tela_Movimento_Entrada
    Public Controlador_Configuracoes As S9_Classes.Classe_Configuracoes_Tela_Entrada
    Dim _UC_Padroes As UC_Entradas_Configuracoes_Padroes
    Private WithEvents _DChecker As S9_DirtyChecker.DirtyChecker

    Public Sub New(ByVal Tela_Pai As Tela_Movimento_Entrada,
                   ByVal Controlador_Configuracoes As S9_Classes.Classe_Configuracoes_Tela_Entrada)

        InitializeComponent()

        Me.Controlador_Configuracoes = Controlador_Configuracoes
        Me.DataContext = Controlador_Configuracoes

        ' Fetched once here so the save handler can put error messages on the defaults page's
        ' fields.
        _UC_Padroes = Slider_Menu.Retorna_UserControl(Of UC_Entradas_Configuracoes_Padroes)()

        _Tela_Pai = Tela_Pai

        ' Starts after the DataContext is set, so the state read at start already comes from the
        ' controller.
        _DChecker = New S9_DirtyChecker.DirtyChecker
        _DChecker.Container = Tela_Em_Si
        _DChecker.Start()
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' A False answer means the user chose to stay, so nothing is discarded.
        If _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) = False Then Exit Sub

        ' Discards the controller's pending edits before the screen is hidden.
        Controlador_Configuracoes.Cancela_Alteracoes()

        ' The callback moves focus on the parent screen to its next element once this screen is
        ' hidden.
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() _Tela_Pai.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)), False, Nothing)
    End Sub

    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Gravar.IsEnabled = e.Dirty
    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Call Funcoes.Limpa_Mensagens_Erro(Me)

        ' Stays as the save button when the failing field name matches none of the cases below.
        Dim Campo_Com_Erro As Object = B_Gravar

        Try
            Controlador_Configuracoes.Gravar()
            ' Restarting the checker makes the just-saved values the new unchanged state.
            _DChecker.Start()

            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Cadastro, S9_Classe_Dados.Util.Log.Enum.Telas.Configuracoes_Entrada, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Gravou, "Gravou Configurações de Entrada")

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Algumas configurações somente terão efeito ao fechar e abrir a tela novamente.", Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Voltar, Nothing, "", TextAlignment.Center, False, True, False)
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Tells the save button that this save attempt failed.
            e.Ocorreu_Erro = True

            Select Case ex.Nome_Campo
                Case "Operação"
                    _UC_Padroes.Operacao_Busca.Mensagem_Erro = ex.Message
                    Campo_Com_Erro = _UC_Padroes.Operacao_Busca
                Case "Fornecedor"
                    _UC_Padroes.Fornecedor_Busca.Mensagem_Erro = ex.Message
                    Campo_Com_Erro = _UC_Padroes.Fornecedor_Busca
                Case "Caixa"
                    _UC_Padroes.Caixa_Busca.Mensagem_Erro = ex.Message
                    Campo_Com_Erro = _UC_Padroes.Caixa_Busca
                Case "Tabela de Preços"
                    _UC_Padroes.Tabela_Preco.Mensagem_Erro = ex.Message
                    Campo_Com_Erro = _UC_Padroes.Tabela_Preco
                Case "Plano Frete"
                    _UC_Padroes.Plano3_Entrada_Frete_Padrao.Mensagem_Erro = ex.Message
                    Campo_Com_Erro = _UC_Padroes.Plano3_Entrada_Frete_Padrao
                Case "Plano Entrada"
                    _UC_Padroes.Plano3_Entrada_Padrao.Mensagem_Erro = ex.Message
                    Campo_Com_Erro = _UC_Padroes.Plano3_Entrada_Padrao
            End Select

            ' The callback selects the defaults page in the slider and focuses the field that
            ' failed.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, Sub() Slider_Menu.Seleciona_UserControl(Of UC_Entradas_Configuracoes_Padroes)(Nothing, CType(Campo_Com_Erro, Control)), "", TextAlignment.Center, False, True, False)
        Catch ex As Exception
            e.Ocorreu_Erro = True
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub

    Private Sub Slider_Menu_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Slider_Menu.SelectionChanged
        If Slider_Menu.SelectedItem Is Nothing Then Exit Sub

        ' Each page the user opens is read into the checker, so its fields are tracked as well.
        _DChecker.Ler_Container(CType(Slider_Menu.SelectedItem, JaltaRioControls.JaltaRioSliderItem).UserControl, False, False)
    End Sub

    Private Sub Tela_Entradas_Configuracoes_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Marked handled up front and set back to unhandled for every key not used below.
        e.Handled = True

        Dim Alt As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Alt) = ModifierKeys.Alt
        Dim Shift As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Shift) = ModifierKeys.Shift
        Dim Control As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Dim Key_Float As System.Windows.Input.Key

        ' While Alt is held, WPF reports Key.System and puts the real key in SystemKey.
        If e.Key = Key.System Then
            Key_Float = e.SystemKey
        Else
            Key_Float = e.Key
        End If

        ' Shortcuts apply only without Alt or Control.
        If Alt = False AndAlso Control = False Then
            Select Case Key_Float
                Case Key.Escape
                    B_Voltar.Focus()
                    B_Voltar_Click()
                Case Key.F2
                    If B_Gravar.IsEnabled = True Then
                        ' F2 saves only while the button is enabled, that is, while there are
                        ' unsaved changes.
                        B_Gravar.Gravar(False)
                    End If
                Case Else
                    e.Handled = False
            End Select
        Else
            e.Handled = False
        End If
    End Sub
End Class
