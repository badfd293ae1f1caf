' Settings screen for transfers between branches, opened from a parent screen whose controller
' holds the configuration values. A DirtyChecker watches the screen's controls and enables the
' save button only while something has changed. Saving calls the controller's save routine, resets
' the checker and warns that some settings apply only after reopening. Leaving asks before
' discarding unsaved edits, reverts and reloads the controller's values, then hides the screen and
' returns focus to the parent. Two checkboxes are kept consistent so that joining products implies
' allowing repeats.
Imports S9_DirtyChecker
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports S9_Excecao.Excecoes
Imports S9_Funcoes.Modulo_Animacoes
Imports JaltaRioControls

Public Class Tela_Transferencia_Entre_Filiais_Configuracoes
    ''' <summary>
    ''' Declared WithEvents so its DirtyChanged event reaches the handler that toggles the save
    ''' button.
    ''' </summary>
    Private WithEvents _DChcker As New DirtyChecker
    Dim _Tela_Pai As Tela_Transferencia_Entre_Filiais

    Sub New(Tela_Pai As Tela_Transferencia_Entre_Filiais)
        InitializeComponent()
        _Tela_Pai = Tela_Pai
        ' Container is set before Start so the checker knows which controls to track; Start takes
        ' the current values as the clean baseline.
        _DChcker.Container = Me
        _DChcker.Start()
    End Sub

    Private Sub Tela_Transferencia_Entre_Filiais_Configuracoes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Marked handled up front and reset in Case Else, so only F2 and Escape are consumed.
        e.Handled = True
        Select Case e.Key
            Case Key.F2
                If B_Gravar.IsEnabled Then
                    ' Focusing the button first moves focus off the edited control, so a binding
                    ' that updates on lost focus commits its value before the save runs.
                    B_Gravar.Focus()
                    B_Gravar.Gravar(False)
                End If
            Case Key.Escape
                B_Voltar_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Operacao_Saida_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Operacao_Saida_Busca.Clicou_Lupa
        _Tela_Pai.Controlador.Controlador_Configuracao.Detalhe_Operacao_Saida.Selecionar(_Tela_Pai.Tela_Raiz, Tela_Em_Si_Contagem_Configuracoes, "Operações de Saída - Busca", Operacao_Entrada_Busca, Nothing, Operacao_Saida_Busca.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Operacao_Saida_Busca, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Operacao_Entrada_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Operacao_Entrada_Busca.Clicou_Lupa
        _Tela_Pai.Controlador.Controlador_Configuracao.Detalhe_Operacao_Entrada.Selecionar(_Tela_Pai.Tela_Raiz, Tela_Em_Si_Contagem_Configuracoes, "Operações de Entrada - Busca", B_Gravar, Nothing, Operacao_Entrada_Busca.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Operacao_Entrada_Busca, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        ' Obj is the control handed to the error dialog; it stays the save button unless the
        ' failing required field is recognised.
        Dim Obj As Control = B_Gravar
        Dim Msg As String = String.Empty
        Try

            _Tela_Pai.Controlador.Controlador_Configuracao.Salvar_Configuracoes()
            ' Restarting makes the just-saved values the new baseline, so the screen counts as
            ' clean and the save button is disabled again.
            _DChcker.Start()
            Exibir(Tela_Raiz_Contagem_Configuracoes, Tela_Em_Si_Contagem_Configuracoes, "Atenção", "Algumas configurações somente terão efeito ao fechar e abrir a tela novamente.", {"OK"}, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Voltar, Nothing, "", TextAlignment.Center, False, True, False)
        Catch ex As Validacao.Campo_Obrigatorio_Branco
            Msg = ex.Message
            ' Tells the save button that the save failed.
            e.Ocorreu_Erro = True
            ' Only these two field names map to a control; any other name keeps Obj as the save
            ' button and sets no field error text.
            Select Case ex.Nome_Campo
                Case "Operação de Saída"
                    Obj = Operacao_Saida_Busca
                    Operacao_Saida_Busca.Mensagem_Erro = ex.Message
                Case "Operação de Entrada"
                    Obj = Operacao_Entrada_Busca
                    Operacao_Entrada_Busca.Mensagem_Erro = ex.Message
            End Select

        Catch ex As Exception
            Msg = ex.Message
            e.Ocorreu_Erro = True
        End Try

        ' Any caught exception sets Msg, and its message is shown in the dialog below.
        If Msg IsNot String.Empty Then
            Exibir(_Tela_Pai.Tela_Raiz, Tela_Em_Si_Contagem_Configuracoes, "Atenção", Msg, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Obj, Nothing, "", TextAlignment.Center, False, True, False)
        End If

    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        Dim Acao As Boolean = _DChcker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)
        ' The user declined to discard the pending changes, so the screen stays open.
        If Acao = False Then Exit Sub
        ' Edits are reverted in the controller before reloading, so the reload shows the stored
        ' values.
        _Tela_Pai.Controlador.Controlador_Configuracao.Cancela_Alteracoes()
        _Tela_Pai.Controlador.Carrega_Valor_Configuracao()
        Ocultar_Tela(Me, 200, 0, True, Sub() _Tela_Pai.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)), False, Nothing)
    End Sub

    Private Sub _DChcker_DirtyChanged(sender As System.Windows.DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChcker.DirtyChanged
        B_Gravar.IsEnabled = e.Dirty
    End Sub

    Private Sub Unir_Produtos_Checked(sender As Object, e As RoutedEventArgs) Handles Unir_Produtos.Checked
        ' Joining products requires allowing repeats, so that box is ticked too.
        Permitir_Repitidos.IsChecked = True
        ' UpdateSource pushes the value set in code into the bound source right away.
        Permitir_Repitidos.GetBindingExpression(JaltaRioCheckBox.IsCheckedProperty).UpdateSource()
    End Sub

    Private Sub Permitir_Repitidos_Unchecked(sender As Object, e As RoutedEventArgs) Handles Permitir_Repitidos.Unchecked
        ' The mirror rule: without repeats, products cannot be joined.
        Unir_Produtos.IsChecked = False
        Unir_Produtos.GetBindingExpression(JaltaRioCheckBox.IsCheckedProperty).UpdateSource()
    End Sub

End Class
