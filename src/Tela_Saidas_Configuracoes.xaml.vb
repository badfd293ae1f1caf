Imports S9_Classes
Imports S9_Funcoes

''' <summary>
''' Settings screen of the exit (sales) movement screens: a side menu of pages (general, defaults,
''' products, receipt, freight, import, printing, fiscal) over the screen's settings, with Gravar
''' enabled only while there are unsaved changes. The movement screens trim its menus before it
''' is shown (Configura_Tela_Configuracoes); the fiscal page is shown only by the fiscal variant.
''' </summary>
Public Class Tela_Saidas_Configuracoes

    Public ReadOnly Property Tela_Pai As ITela_Movimento
    Public ReadOnly Property Configuracao As Classe_Configuracoes_Tela_Saida

    Private WithEvents _DChecker As S9_DirtyChecker.DirtyChecker

    Public Sub New(Tela_Pai As ITela_Movimento, Configuracao As Classe_Configuracoes_Tela_Saida)

        InitializeComponent()

        _Tela_Pai = Tela_Pai
        _Configuracao = Configuracao
        DataContext = Configuracao

        If Not TypeOf Me Is Tela_Saidas_Configuracoes_Principal_Fiscal Then Item_Grid_Menu_Fiscal.Visibility = Visibility.Collapsed

        _DChecker = New S9_DirtyChecker.DirtyChecker
        _DChecker.Container = Tela_Em_Si
        ' Started after DataContext is set, so the loaded values count as unchanged.
        _DChecker.Start()

    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        If _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) = False Then Exit Sub

        ' Leaving without saving keeps none of the edits.
        Configuracao.Cancela_Alteracoes()

        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() CType(Tela_Pai, UIElement).MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)), False, Nothing)

    End Sub

    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Gravar.IsEnabled = e.Dirty
    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao

        Funcoes.Limpa_Mensagens_Erro(Me)

        Try
            Configuracao.Gravar()
            ' The saved values are the new unchanged baseline.
            _DChecker.Start()

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Algumas configurações somente terão efeito ao fechar e abrir a tela novamente.", Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Voltar, Nothing, "", TextAlignment.Center, False, True, False)
        Catch ex As Exception
            e.Ocorreu_Erro = True
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Gravar, Nothing, "", TextAlignment.Center, False, True, False)
        End Try

    End Sub

    Private Sub Slider_Menu_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Slider_Menu.SelectionChanged
        If Slider_Menu.SelectedItem Is Nothing Then Exit Sub

        ' Adds the controls of the page now shown to the change tracking.
        _DChecker.Ler_Container(CType(Slider_Menu.SelectedItem, JaltaRioControls.JaltaRioSliderItem).UserControl, False, False)
    End Sub

    Private Sub Tela_Saidas_Configuracoes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If (Keyboard.Modifiers And (ModifierKeys.Alt Or ModifierKeys.Control)) <> ModifierKeys.None Then Exit Sub

        Select Case e.Key
            Case Key.Escape
                e.Handled = True
                ' Moving the focus first ends the current edit before the change check.
                B_Voltar.Focus()
                B_Voltar_Click()
            Case Key.F2
                e.Handled = True
                If B_Gravar.IsEnabled Then B_Gravar.Gravar(False)
        End Select

    End Sub

End Class
