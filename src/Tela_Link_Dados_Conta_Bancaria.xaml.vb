' Shows a screen bound to a link-controller for the order number passed to the constructor, and
' closes it with an animation. The Loaded handler filters the controller on that stored order,
' binds it as the DataContext and focuses the back button. Escape and the back button share one
' closing path.
Imports System.Windows
Imports System.Windows.Input

Public Class Tela_Link_Dados_Conta_Bancaria


    Private _Controlador As New S9_Classes.Classe_Link_Contas
    Private _Ordem As Integer

    Public Sub New(Ordem As Integer)

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()
        _Ordem = Ordem
        ' Adicione qualquer inicialização após a chamada InitializeComponent().
    End Sub

    Private Sub Tela_Carregada() Handles Me.Loaded
        ' Acha1 runs here rather than in the constructor, filtering on _Ordem, and only then is
        ' the controller bound.
        _Controlador.Acha1(Function(F) F.Ordem = _Ordem)
        Me.DataContext = _Controlador
        B_Voltar.Focus()
    End Sub

    Private Sub B_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)
    End Sub

    Private Sub Tela_Link_Dados_Conta_Bancaria_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Escape stays handled even when the back button is disabled; every other key is reset
        ' below so it keeps routing.
        e.Handled = True
        Select Case e.Key
            Case Key.Escape
                If B_Voltar.IsEnabled Then
                    B_Voltar_Click(Nothing, Nothing)
                End If
                e.Handled = True

            Case Else
                e.Handled = False
        End Select
    End Sub
End Class
