' A WPF control for editing order-movement settings, shown on top of a parent orders screen. Once
' loaded, a DirtyChecker watches the controls in Tela_Em_Si and keeps the save button enabled only
' while there are unsaved edits. Saving runs through the button's validation event: the parent's
' configuration controller persists the settings, the checker restarts on the saved values, and a
' log entry is written. Leaving asks for confirmation if there are edits, then discards them in
' the controller and hides the control.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Ambiente.Ambiente
Imports S9_Classe_Dados
Imports S9_DirtyChecker
Imports S9_Classes.Permissoes_Acessos
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Recursos


Public Class UC_Movimento_Encomenda_Configuracoes
    ''' <summary>
    ''' WithEvents is required for the DirtyChanged handler below to attach.
    ''' </summary>
    Private WithEvents _DChecker As New DirtyChecker

    ''' <summary>
    ''' Used without a null check by the save and back paths, so it must be assigned before the user
    ''' can act.
    ''' </summary>
    Public Property Tela_Pai As Tela_Movimento_Encomendas

    Private Sub UC_Movimento_Encomenda_Configuracoes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' The container has to be set before Start so the checker's baseline covers this control's
        ' fields.
        _DChecker.Container = Tela_Em_Si
        _DChecker.Start()
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub

        Tela_Pai.Controlador_Encomendas.Controlador_Configuracao.Cancela_Alteracoes()
        Ocultar_Tela(Me, 300, 0, True, Sub()
                                           If Seguranca.Habilita_Corporate Then
                                               Tela_Pai.TextBox_Filial_Codigo.Focus()
                                           Else
                                               Tela_Pai.B_Novo.Focus()
                                           End If
                                       End Sub, False, Nothing)
    End Sub

    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Gravar.IsEnabled = e.Dirty
    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Try
            Tela_Pai.Controlador_Encomendas.Controlador_Configuracao.Salvar_Configuracoes(False)

            ' Restarting makes the values just saved the new clean baseline.
            _DChecker.Start()

            Dim log As String = "Alterou a configuração " '** LOG
            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.Movimentos, S9_Classe_Dados.Util.Log.[Enum].Telas.UC_Movimento_Encomenda_Configuracoes, S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Nenhum, log)
        Catch ex As Exception
            ' Flags the failure to the save button and shows the reason to the user; the
            ' exception is not rethrown and nothing is logged.
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Tamanho:=S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Retorno_Foco:=B_Gravar)
            e.Ocorreu_Erro = True
            Exit Sub
        End Try
    End Sub

    Private Sub UC_Movimento_Encomenda_Configuracoes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.F2 Then
            e.Handled = True
            ' F2 does nothing while there are no unsaved edits.
            If B_Gravar.IsEnabled Then
                B_Gravar.Focus()
                B_Gravar.Gravar(False)
            End If

        ElseIf e.Key = Key.Escape Then
            e.Handled = True
            ' Escape goes through the same confirmation and cancel path as the back button.
            B_Voltar_Click()
        End If
    End Sub

End Class
