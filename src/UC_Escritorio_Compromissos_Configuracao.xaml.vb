' A WPF control for editing appointment settings held by a controller that serves as its
' DataContext. A dirty checker watches Tela_Em_Si and enables B_Gravar only while there are
' unsaved edits. Saving calls Gravar_Lista_Sync and restarts tracking. Leaving asks before
' discarding edits, cancels them on the controller and hides the control. F2 and Escape go to the
' same save and back actions.
Imports System.Windows.Input
Imports S9_Funcoes
Imports S9_DirtyChecker
Imports System.Windows
Imports S9_Classes

Public Class UC_Escritorio_Compromissos_Configuracao

    Public ReadOnly Property Controlador() As S9_Classes.Classe_Compromissos_Configuracoes

    Dim WithEvents _DChecker As New DirtyChecker

    Public Sub New(ByVal Controlador As S9_Classes.Classe_Compromissos_Configuracoes)

        ' Esta chamada é necessária para o Designer.
        InitializeComponent()

        ' Adicione quaisquer inicializações após a chamada à InitializeComponent().
        Me._Controlador = Controlador

        Me.DataContext = Me._Controlador

    End Sub

    Private Sub UC_Escritorio_Compromissos_Configuracao_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Unmatched keys are set back to unhandled so they keep routing to parents.
        e.Handled = True
        Select Case e.Key
            Case Key.F2
                If B_Gravar.IsEnabled Then B_Gravar.Gravar(False)
            Case Key.Escape
                If B_Voltar.IsEnabled Then B_Voltar_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub
    Private Sub UC_Escritorio_Compromissos_Configuracao_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Static flag keeps the checker setup to the first Loaded, since Loaded can fire again
        ' when the control re-enters the tree.
        Static Apresentado As Boolean

        If Apresentado Then

            Exit Sub

        End If

        Apresentado = True

        _DChecker.Container = Tela_Em_Si
        _DChecker.Start()

    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Voltar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Return

        Controlador.Cancela_Alteracoes()

        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)

    End Sub

    Private Sub _DChecker_DirtyChanged(sender As System.Windows.DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Gravar.IsEnabled = _DChecker.IsDirty
    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao

        ' Starts as failed so an exception leaves the save rejected with focus on B_Gravar.
        e.Ocorreu_Erro = True
        e.Objeto_Foco = B_Gravar
        Try
            Me.Controlador.Gravar_Lista_Sync()
            e.Ocorreu_Erro = False
            ' Restarting makes the saved values the new baseline for later edits.
            _DChecker.Start()

        Catch ex As Exception

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, CallBack:=Nothing, CallBack_Objeto_Foco:=B_Gravar)

        End Try

    End Sub


End Class
