' Provides a settings panel hosted by a parent docked screen, with keyboard shortcuts, change
' tracking and save/cancel actions. A dirty checker watches the panel's grid and enables the save
' button only while there are unsaved edits. Saving and cancelling both go through the parent's
' settings controller and then restart the checker. Leaving the panel returns focus to a button on
' the parent.
Imports JaltaRioControls
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_DirtyChecker
Imports S9_Funcoes
Imports S9_Recursos
Imports S9_Utilitarios_Dados
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input


Public Class UC_Expedicao_Configuracoes
    Private WithEvents _DChcker As DirtyChecker
    Private _Tela_Pai As DockedScreen2

    Public Sub New(ByVal Tela_Pai As DockedScreen2)

        ' This call is required by the designer.
        InitializeComponent()

        _Tela_Pai = Tela_Pai

    End Sub


    Private Sub UC_Expedicao_Configuracoes_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled up front and released again under Case Else, so only F2 and
        ' Escape are consumed.
        e.Handled = True

        Select Case e.Key
            Case Input.Key.F2
                If B_Gravar.IsEnabled = True Then
                    B_Gravar.Focus()
                    ' F2 saves only while the save button is enabled, that is, while the checker
                    ' reports changes.
                    B_Gravar.Gravar(False)
                End If

            Case Input.Key.Escape
                If B_Voltar.IsEnabled = True Then
                    B_Voltar.Focus()
                    B_Voltar_Click()
                End If


            Case Else
                e.Handled = False
        End Select

    End Sub
    Private Sub UC_Expedicao_Configuracoes_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        ' Loaded can fire each time the control re-enters the visual tree. The static flag makes
        ' the checker setup and initial focus move happen only once per instance.
        Static _Loaded_Done As Boolean = False
        If _Loaded_Done Then
            Exit Sub
        Else
            _Loaded_Done = True
            _DChcker = New DirtyChecker

            _DChcker.Container = Me.Grid_Host

            _DChcker.Start()

            Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))


        End If

    End Sub


    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' Continues only if the user confirms discarding edits or there are none to discard.
        Dim resultado As Boolean = Me._DChcker.Confirma_Cancelar_Alteracoes(Me.B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)

        If resultado Then
            Me._Tela_Pai.Controlador.Controlador_Configuracoes.Cancela_Alteracoes()
            ' Settings are reverted before the checker is restarted, so the restored values are
            ' what it tracks afresh.
            _DChcker.Start()
            Ocultar_Tela(Me, 300, 0, True,
                         Sub()
                             ' After the panel hides, focus goes to the parent's save button if it
                             ' is enabled, otherwise to its search button.
                             If _Tela_Pai.B_Gravar.IsEnabled Then
                                 _Tela_Pai.B_Gravar.Focus()
                             Else
                                 _Tela_Pai.B_Buscar.Focus()
                             End If
                         End Sub, False, Nothing)
        End If

    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Try
            _Tela_Pai.Controlador.Controlador_Configuracoes.Salvar_Configuracoes(False)
            ' The checker is restarted only after a successful save. On an exception the error
            ' message is shown and the edits stay marked as pending.
            _DChcker.Start()
        Catch ex As Exception
            Dialogo.Exibir(_Tela_Pai.Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Gravar, Nothing, "", TextAlignment.Center, False, True, False)

        End Try
    End Sub

    Private Sub _DChcker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChcker.DirtyChanged
        ' Keeps the save button's enabled state equal to the dirty flag, which also gates the F2
        ' shortcut.
        B_Gravar.IsEnabled = e.Dirty
    End Sub
End Class
