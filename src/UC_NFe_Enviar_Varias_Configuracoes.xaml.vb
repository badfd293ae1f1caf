' Configuration panel shown over a parent send screen. It tracks unsaved edits, enables saving
' only while something changed, and passes saving and cancelling to the parent's configuration
' controller. Tela_Pai must be set before the panel is closed or saved, since both paths go
' through it.
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_DirtyChecker
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Public Class UC_NFe_Enviar_Varias_Configuracoes

    WithEvents _DChecker As New DirtyChecker

    Public Property Tela_Pai As S9_Telas.Tela_NFe_Enviar_Varias


    Private Sub UC_Movimento_Encomenda_Configuracoes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        _DChecker.Container = Tela_Em_Si
        _DChecker.Start()

    End Sub
    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' If the user declines the confirmation, the method exits early, so pending edits stay in
        ' the controller.
        If _DChecker.Confirma_Cancelar_Alteracoes(b_gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) = False Then Exit Sub
        Tela_Pai.Controlador.Controlador_Configuracao.Cancela_Alteracoes()
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() Tela_Pai.B_Enviar.Focus(), False, Nothing)

    End Sub
    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' Saving is possible only while the checker reports changes.
        b_gravar.IsEnabled = e.Dirty
    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Try
            Tela_Pai.Controlador.Controlador_Configuracao.Salvar_Configuracoes(False)
            _DChecker.Start()
        Catch ex As Exception
            ' On failure the checker is not restarted, so the edits stay flagged; Ocorreu_Erro
            ' reports the failure back to the save button.
            e.Ocorreu_Erro = True
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Tamanho:=S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Retorno_Foco:=B_Gravar)
        End Try
    End Sub

    Private Sub UC_Movimento_Encomenda_Configuracoes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.F2 Then
            e.Handled = True
            ' F2 is consumed even when nothing can be saved.
            If b_gravar.IsEnabled Then
                b_gravar.Focus()
                b_gravar.Gravar(False)
                Exit Sub
            End If
        ElseIf e.Key = Key.Escape Then
            e.Handled = True
            B_Voltar_Click()
        End If
    End Sub

End Class
