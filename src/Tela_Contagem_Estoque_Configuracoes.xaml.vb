' Screen behind the stock count settings, opened from a parent count screen whose configuration
' controller holds the data. The constructor loads settings through that controller and then
' starts a dirty checker over this screen. The checker's DirtyChanged event enables the save
' button only while there are unsaved edits. Saving goes through the controller and restarts the
' checker. Leaving asks for confirmation, discards the controller's changes and has the parent
' remove this screen. F2 and Escape act as the save and back buttons.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Threading
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_DirtyChecker
Imports S9_Excecao
Imports S9_Funcoes

Public Class Tela_Contagem_Estoque_Configuracoes

#Region " ==Variaveis Locais== "
    Private _Tela_Pai As Tela_Contagem_Estoque

    Private WithEvents _DChecker As New DirtyChecker
#End Region

#Region " ==Construtor== "
    Public Sub New(ByVal Tela_Pai As Tela_Contagem_Estoque)

        ' Chamada necessária para InitializeComponent().
        InitializeComponent()

        _Tela_Pai = Tela_Pai

        ' This runs before the checker starts, so whatever it puts on screen is taken as the clean
        ' state rather than as an edit.
        _Tela_Pai.Controlador_Contagem.Controlador_Configuracao.Pesquisar("")

        ' initialise the dirty state
        _DChecker.Container = Me
        _DChecker.Start()

    End Sub
#End Region

    Private _Help As Ajuda_Config_Foto
    Private Sub B_Ajuda_Produtos_Foto_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Produtos_Foto.MouseUp
        ' A new popup is created only when none exists or the last one is hidden, so clicks while
        ' it is visible do nothing.
        If _Help Is Nothing OrElse _Help.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Oculto Then
            _Help = New Ajuda_Config_Foto
            _Help.Mostrar(Me, B_Ajuda_Produtos_Foto)
        End If
    End Sub


#Region " ==Botoes== "
    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        If not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub

        ' Changes are discarded in the controller before the parent removes this screen, so no
        ' pending edits remain once it is gone.
        _Tela_Pai.Controlador_Contagem.Controlador_Configuracao.Cancela_Alteracoes()
        _Tela_Pai.Remover_Tela_Configuracao()
    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Try
            _Tela_Pai.Controlador_Contagem.Controlador_Configuracao.Salvar_Configuracoes(False)
            ' Restarting after a successful save makes the saved values the new baseline, which
            ' turns Gravar off through DirtyChanged. If saving throws, the checker is not
            ' restarted and the button stays enabled.
            _DChecker.Start()
        Catch ex as Exception
            Dialogo.Exibir(Tela_Raiz_Contagem_Configuracoes, Tela_Em_Si_Contagem_Configuracoes, "Atenção", ex.Message, focus:=B_Gravar)
        End Try
    End Sub

    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Gravar.IsEnabled = e.Dirty
    End Sub
#End Region

    Private Sub Tela_Contagem_Estoque_Configuracoes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Only the Else branch clears Handled, so F2 and Escape are consumed even when their
        ' button is disabled.
        e.Handled = True
        Select Case e.Key
            Case =Key.F2
                If B_Gravar.IsEnabled = True Then
                    B_Gravar.Focus()
                    B_Gravar.Gravar(False)
                End If
            Case Key.Escape
                If B_Voltar.IsEnabled = True Then
                    B_Voltar.Focus()
                    B_Voltar_Click()
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Tela_Contagem_Estoque_Configuracoes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Mostrar_Foto.Focus()
    End Sub

End Class
