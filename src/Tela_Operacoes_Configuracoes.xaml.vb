' A WPF user control for editing the parent operations screen's configuration, where a
' DirtyChecker watching this control enables the save button only while edits are pending. Saving
' goes through the parent's configuration controller and then restarts the checker. Going back
' asks for confirmation when there are unsaved edits, discards them through the same controller
' and hides the control. F2 and Escape reach save and back from the keyboard.
Imports System.Windows
Imports System.Windows.Automation
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Microsoft.Win32

Imports JaltaRioControls
Imports S9_DirtyChecker
Imports S9_Classe_Dados
Imports S9_Ambiente

Public Class Tela_Operacoes_Configuracoes
    Inherits System.Windows.Controls.UserControl

#Region " Variaveis e Propriedades "

#Region " DirtyChecker "

    Private WithEvents _DChecker As DirtyChecker

#Region " Eventos do Grupo de DirtyChecker "

    ''' <summary>
    ''' The save button's enabled state mirrors the dirty flag, so it turns off again once edits are
    ''' undone or the checker restarts.
    ''' </summary>
    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' Verifica se houve alteracao, se sim habilita o botão de gravação
        B_Gravar.IsEnabled = e.Dirty
    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Save and back both dereference this, so it must be assigned before either is used.
    ''' </summary>
    Public Property Tela_Pai As Tela_Operacoes

    ''' <summary>
    ''' Receives focus after Ocultar_Tela finishes its hide animation.
    ''' </summary>
    Private _Retorno_Foco As Control

#End Region

#Region " Funções e Rotinas "

    ''' <summary>
    ''' Método construtor
    ''' </summary>
    Public Sub New(ByVal Retorno_Foco As Control)

        ' Esta chamada é necessária para o designer.
        InitializeComponent()

        ' Inserir qualquer inicialização após a chamada InitializeComponent().
        Me._Retorno_Foco = Retorno_Foco

        Me._DChecker = New DirtyChecker
        ' The container must be set before Start so the checker knows which control's fields to
        ' watch.
        Me._DChecker.Container = Me
        Me._DChecker.Start()

    End Sub

#End Region

#Region " Ajuda Campos Obrigatórios "

    Dim Ajuda_Obriga As Ajuda_Campos_Obrigatorios_Op_Saida

    Private Sub B_Ajuda_Campos_Obrigatorios_MouseUp(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Campos_Obrigatorios.MouseUp

        ' A new popup is built only when none exists or the previous one is hidden, so repeated
        ' clicks do not stack popups.
        If Me.Ajuda_Obriga Is Nothing OrElse Me.Ajuda_Obriga.Situacao = JaltaRioPopup_Situacao.Oculto Then
            Ajuda_Obriga = New Ajuda_Campos_Obrigatorios_Op_Saida
            Ajuda_Obriga.Mostrar(Me, Me.B_Ajuda_Campos_Obrigatorios, Nothing)
        End If

    End Sub

#End Region

#Region " Botoes Principais "

#Region " Gravar "

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao

        Try
            Me.Tela_Pai.Controlador.Controlador_Configuracao.Salvar_Configuracoes(False)
            ' Restarting makes the saved values the new baseline, which clears the dirty state and
            ' disables save.
            Me._DChecker.Start()
        Catch ex As Exception
            ' Marks the save as failed so B_Gravar can tell the attempt did not succeed; focus
            ' returns to B_Voltar after the dialog.
            e.Ocorreu_Erro = True
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, Me.B_Voltar, Nothing, "", TextAlignment.Center, False, True, False)
        End Try

    End Sub

#End Region

#Region " Voltar "

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        If Not _DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then
            Exit Sub
        End If

        ' Edits are discarded before the hide animation starts. Mandatory tabs are released and
        ' focus moves on only after it completes.
        Me.Tela_Pai.Controlador.Controlador_Configuracao.Cancela_Alteracoes()
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub()
                                                                      Me.Tela_Pai.Libera_Abas_Obrigatorias()
                                                                      Me.Tela_Pai.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                                                                  End Sub, False, Nothing)

    End Sub

#End Region

#End Region

#Region " Trata Atalhos "

    Private Sub Tela_Operacoes_Configuracoes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Keys are marked handled by default, and Case Else resets this so unlisted keys keep
        ' routing; F11 is deliberately swallowed.
        e.Handled = True

        Select Case e.Key
            Case Key.F2
                e.Handled = True
                If Me.B_Gravar.IsEnabled Then
                    Me.B_Gravar.Focus()
                    Me.B_Gravar.Gravar(False)
                End If
            Case Key.Escape
                e.Handled = True
                Me.B_Voltar_Click()
            Case Key.F11
                e.Handled = True
            Case Else
                e.Handled = False
        End Select

    End Sub

#End Region

#Region " Loaded "

    Private Sub Tela_Operacoes_Configuracoes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' A Static local keeps its value across calls, so initial focus is set only on the first
        ' Loaded, not when the control is loaded again.
        Static jah_carregou_uma_vez As Boolean = False

        If jah_carregou_uma_vez Then
            Exit Sub
        End If

        jah_carregou_uma_vez = True

        If Ambiente.Seguranca.Habilita_Corporate Then
            Obrigar_Modelo_Nota.Focus()
        Else
            B_Voltar.Focus()
        End If


    End Sub

#End Region

#Region " Metodo para Ocultar "

    Private Sub Ocultar_Tela()

        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 200, 0, True, Sub() Me._Retorno_Foco.Focus(), False, Nothing)

    End Sub

#End Region

End Class
