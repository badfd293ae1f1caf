' Configuration screen for XML import, bound on load to the parent's configuration controller, so
' Tela_Pai must be set before the screen loads. A dirty checker watches the screen's fields and
' enables B_Gravar only while there are unsaved changes. Saving goes through the controller and
' restarts the checker. Leaving asks for confirmation when dirty, discards the controller's
' pending changes and hides the screen. F2 and Escape route to save and back.
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_DirtyChecker
Imports JaltaRio_Classe_Dados
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows
Partial Public Class Tela_Confirguracoes_Importar_XML

#Region "Variáveis"

    ''' <summary>
    ''' WithEvents lets the DirtyChanged handler below attach to this checker.
    ''' </summary>
    Private WithEvents _DChecker As New DirtyChecker

    Private _Tela_Pai As UC_Movimento_Importar_XML

    Public Property Tela_Pai() As UC_Movimento_Importar_XML
        Get
            Return _Tela_Pai
        End Get
        Set(ByVal value As UC_Movimento_Importar_XML)
            _Tela_Pai = value
        End Set
    End Property

#End Region

#Region "Carregamento"

    Private Sub UC_Movimento_Encomenda_Configuracoes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Me.DataContext = Me.Tela_Pai.Controlador_Movimento.Controlador_Importacao_XML.Controlador_Configuracoes
        _DChecker.Container = Me.Tela_Em_Si
        ' The checker watches the controls inside Tela_Em_Si.
        _DChecker.Start()

        'foca e mostra o foco
        Me.B_Voltar.Focus()

    End Sub

#End Region

#Region "Botões"

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        ' If the user declines to discard unsaved changes, the screen stays open and nothing is
        ' cancelled.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar,
                                                      "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then
            Exit Sub
        End If

        ' Discards pending edits in the controller before the screen is hidden.
        Me.Tela_Pai.Controlador_Movimento.Controlador_Importacao_XML.Controlador_Configuracoes.Cancela_Alteracoes()

        ' Focus returns to the parent's back button once the screen is hidden.
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() Me.Tela_Pai.B_Voltar.Focus(), False, Nothing)
    End Sub

#End Region

#Region "Dirty Changed"

    Private Sub _DChecker_DirtyChanged(ByVal sender As DependencyObject, ByVal e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        Me.B_Gravar.IsEnabled = e.Dirty
    End Sub

#End Region

#Region "Gravando"

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao

        Try

            Me.Tela_Pai.Controlador_Movimento.Controlador_Importacao_XML.Controlador_Configuracoes.Salvar_Configuracoes(False)
            ' Restarting the checker makes the saved values the new clean state, which disables
            ' B_Gravar again.
            _DChecker.Start()

        Catch ex As Exception

            ' Tells the button that saving failed.
            e.Ocorreu_Erro = True
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Tamanho:=S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Retorno_Foco:=B_Gravar)

        End Try

    End Sub

#End Region

#Region "Teclas"

    Private Sub UC_Movimento_Encomenda_Configuracoes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.F2 Then
            e.Handled = True
            ' F2 is swallowed even when there is nothing to save.
            If B_Gravar.IsEnabled Then
                Me.B_Gravar.Focus()
                Me.B_Gravar.Gravar(False)
            End If
        ElseIf e.Key = Key.Escape Then
            e.Handled = True
            Me.B_Voltar_Click()
        End If
    End Sub

#End Region


End Class
