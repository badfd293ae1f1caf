' Lets the user edit the export location and state of the movement line in the DataContext, with
' Save and Back working against a saved baseline. A DirtyChecker created in Loaded watches
' Grid_Conteudo and keeps Save enabled only while edits are pending. Saving reads the current
' Local and Estado values as the new baseline and restarts the checker. Leaving asks for
' confirmation, writes the baseline back into the line if edits were pending, then hides the panel
' and raises Fechou_Tela.
Imports System.Windows.Controls
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_DirtyChecker
Imports S9_Ambiente
Imports S9_Funcoes
Imports JaltaRioControls

Partial Public Class UC_Movimento_Informacoes_Exportacao

    ''' <summary>
    ''' Created in Loaded; the handlers below rely on it from then on.
    ''' </summary>
    Private WithEvents _DChecker As DirtyChecker
    ''' <summary>
    ''' Baseline restored on leaving: taken from the line on Loaded and from the controls on each
    ''' save.
    ''' </summary>
    Private _Local_Original As String
    Private _UF_Original As String

    Public Event Fechou_Tela()

    ''' <summary>
    ''' Save follows the checker's state, so restarting the checker after a save turns it off again.
    ''' </summary>
    Private Sub _DChecker_DirtyChanged(sender As System.Windows.DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        Me.B_Gravar.IsEnabled = e.Dirty
    End Sub

    Private Sub B_Ajuda_Informacoes_Exportacao_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Informacoes_Exportacao.MouseUp
        ' Static persists across clicks for this instance, so a new popup is built only when none
        ' exists or the last one was closed, preventing stacked copies.
        Static Tela_Ajuda As Ajuda_Informacoes_Exportacao
        If Tela_Ajuda Is Nothing OrElse Tela_Ajuda.Situacao = JaltaRioPopup_Situacao.Fechado Then
            Tela_Ajuda = New Ajuda_Informacoes_Exportacao
            Tela_Ajuda.Mostrar(Me, Me.B_Ajuda_Informacoes_Exportacao, Nothing)
        End If
    End Sub

    Private Sub UC_Movimento_Informacoes_Exportacao_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Marked handled up front; Case Else clears it so every other key keeps routing normally.
        e.Handled = True
        Select Case e.Key
            Case Windows.Input.Key.F2
                ' Shortcuts obey the buttons' enabled state, so F2 cannot save with nothing
                ' pending.
                If Me.B_Gravar.IsEnabled Then B_Gravar_Valida_Gravacao()
            Case Windows.Input.Key.Escape
                If Me.B_Voltar.IsEnabled Then B_Voltar_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub B_Gravar_Valida_Gravacao() Handles B_Gravar.Click
        Me.B_Voltar.Focus()
        _Local_Original = Me.Local.Text
        _UF_Original = CStr(Me.Estado.SelectedValue)
        Dim A = Me.DataContext
        ' Restarting treats the just-saved values as the clean state for later change detection.
        _DChecker.Start()
    End Sub

    Private Sub UC_Movimento_Informacoes_Exportacao_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' WPF raises Loaded again each time the control re-enters the visual tree; this flag keeps
        ' setup to the first time.
        Static Carregado As Boolean
        If Carregado Then Exit Sub
        Carregado = True
        Me._DChecker = New DirtyChecker()
        Me._DChecker.Container = Me.Grid_Conteudo
        Me._DChecker.Start()
        Dim Detalhes = Me.DataContext
        ' DataContext is late-bound here, so it must expose Controlador_Movimento.Linha at
        ' runtime.
        _Local_Original = Detalhes.Controlador_Movimento.Linha.Local_Exportacao
        _UF_Original = Detalhes.Controlador_Movimento.Linha.UF_Exportacao
        Me.Local.Focus()
        Me.Local.SelectionLength = 0
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        Dim Houve_Alteracao = _DChecker.IsDirty
        ' If the user declines, the panel stays open with its edits intact.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub
        Dim Item = Me.DataContext
        ' Example: Local edited without saving and Back confirmed, so the baseline value is
        ' written back into Local_Exportacao.
        If Houve_Alteracao Then
            Item.Controlador_Movimento.Linha.Local_Exportacao = _Local_Original
        End If
        If Houve_Alteracao Then
            Item.Controlador_Movimento.Linha.UF_Exportacao = _UF_Original
        End If
        ' Fechou_Tela is raised through the callback handed to Ocultar_Tela, not immediately.
        Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Fechou_Tela(), False, Nothing)
    End Sub

End Class
