' Edits a letter message in a maximized view: the constructor binds the control to itself and
' watches Tela_Em_Si with a dirty checker whose state enables B_Gravar. Saving copies Texto to the
' parent's Passo.Mensagem_Carta and hides the screen; leaving with unsaved edits asks first.
Imports S9_Funcoes
Imports System.ComponentModel

Public Class UC_Configuracao_Carta_Texto_Maximizado
    Public Property Texto As String
    Public Property Tela_Pai As UC_Configuracao_Carta

    Private WithEvents _DChecker As New S9_DirtyChecker.DirtyChecker

    Public Sub New(_Texto As String)

        InitializeComponent()

        Me.Texto = _Texto
        ' Bindings resolve against this control's own properties.
        Me.DataContext = Me

        _DChecker.Container = Me.Tela_Em_Si
        _DChecker.Start()

    End Sub

#Region "Eventos"

    Private Sub _DChecker_DirtyChanged(sender As Object, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Gravar.IsEnabled = e.Dirty
    End Sub

    Private Sub UC_Configuracao_Somente_Descricao_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        Texto_Complementar.Focus()
    End Sub

    Private Sub B_Gravar_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Gravar.Click
        _DChecker.Pausado = True
        ' Tela_Pai is never set here, so the caller must assign it before saving.
        Tela_Pai.Controlador.Passo.Mensagem_Carta = Texto
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True)
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        If _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?") Then
            Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True)
        End If
    End Sub

#End Region

End Class
