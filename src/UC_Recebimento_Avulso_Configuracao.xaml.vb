' Edits the standalone-receipt configuration through
' Tela_Pai.Controlador.Controlador_Configuracao_Receb_Avulso, so Tela_Pai must be set before
' saving or leaving. On the first Loaded, a DirtyChecker starts watching Tela_Em_Si, and B_Gravar
' stays enabled only while changes exist. Saving restarts the checker. Leaving, by Voltar or
' Escape, asks for confirmation when there are unsaved changes, discards them on the controller
' and hides the panel.
Imports S9_DirtyChecker
Imports S9_Funcoes
Imports S9_Classe_Dados
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls
Imports JaltaRio_Classe_Dados
Public Class UC_Recebimento_Avulso_Configuracao
    Private WithEvents _DChecker As New DirtyChecker

    Public Property Tela_Pai As Tela_Recebimento_Avulso

    Private _Primeiro_Load As Boolean
    Private Sub UC_Recebimento_Avulso_Configuracao_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Loaded can fire more than once, so the checker is attached and started only on the first
        ' one.
        If Me._Primeiro_Load Then
            Exit Sub
        End If
        Me._Primeiro_Load = True

        Me._DChecker.Container = Me.Tela_Em_Si
        Me._DChecker.Start()
    End Sub

    Public Sub New()

        ' Esta chamada é necessária ao Concepto de designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().

    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' If the user declines to leave, nothing is discarded and the panel stays open.
        If Not Me._DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then
            Exit Sub
        End If
        Tela_Pai.Controlador.Controlador_Configuracao_Receb_Avulso.Cancela_Alteracoes()

        ' After the panel hides, focus moves to the next element of the parent screen.
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() Me.Tela_Pai.MoveFocus(New System.Windows.Input.TraversalRequest(FocusNavigationDirection.Next)), False, Nothing)
    End Sub

    Private Sub _DChecker_DirtyChanged(sender As System.Windows.DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' B_Gravar is enabled exactly while the checker reports unsaved changes.
        Me.B_Gravar.IsEnabled = e.Dirty
    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Try
            Me.Tela_Pai.Controlador.Controlador_Configuracao_Receb_Avulso.Salvar_Configuracoes(False)
            ' Restarting after a successful save makes the current values the new baseline.
            Me._DChecker.Start()
        Catch ex As Exception
            ' Flags the failure to the button. The checker is not restarted, so the changes stay
            ' dirty.
            e.Ocorreu_Erro = True
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Tamanho:=S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Retorno_Foco:=B_Gravar)
        End Try
    End Sub

    Private Sub UC_Movimento_Encomenda_Configuracoes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.F2 Then
            e.Handled = True
            ' F2 saves only when there are changes to save.
            If Me.B_Gravar.IsEnabled Then
                Me.B_Gravar.Focus()
                Me.B_Gravar.Gravar(False)
            End If
        ElseIf (e.Key = Key.Escape) Then
            e.Handled = True
            Me.B_Voltar_Click()
        End If
    End Sub

End Class
