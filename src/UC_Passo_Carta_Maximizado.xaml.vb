' A maximized editor for the letter text, where a dirty checker watches the inner container and
' enables the save button only while there are changes. Saving copies Texto to the parent screen's
' controller and hides this view, while going back asks for confirmation first.
Imports System.Windows.Controls

Public Class UC_Passo_Carta_Maximizado

    Public Property Texto As String
    Private _Tela_Pai As UC_Passo_Carta
    Private WithEvents _DChecker As New S9_DirtyChecker.DirtyChecker

    Sub New(Tela_Carta As UC_Passo_Carta, _Texto As String)
        InitializeComponent()
        _Tela_Pai = Tela_Carta
        Me.Texto = _Texto
        ' Binding to itself lets the XAML bind directly to Texto.
        Me.DataContext = Me
        _DChecker.Container = Me.Tela_Em_Si
        _DChecker.Start()
    End Sub

    Private Sub _DChecker_DirtyChanged(sender As Object, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Gravar.IsEnabled = e.Dirty
    End Sub

    Private Sub UC_Configuracao_Somente_Descricao_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Texto_Complementar.Focus()
    End Sub

    Private Sub B_Gravar_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Gravar.Click
        ' Pausing the checker stops it from tracking changes while the view is being hidden after
        ' the save.
        _DChecker.Pausado = True
        _Tela_Pai.Controlador.Mensagem_Carta = Texto
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' A False result means the user chose to stay, so the view remains open.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then
            Exit Sub
        End If
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)
    End Sub

End Class
