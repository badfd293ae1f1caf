' Shows a Funcionarios record through a Classe_Link_Funcionario controller: the order number given
' to the constructor is looked up when the screen loads, and the back button or Escape hides the
' screen, then raises Fechou_Tela.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Classe_Dados
Imports JaltaRioControls

Public Class Tela_Link_Funcionario

    Private _Controlador As New Classe_Link_Funcionario
    Private _Ordem As Integer

    Public Event Fechou_Tela()

    Public Sub New(ByVal Ordem As Integer, Optional Habilita_Botoes As Boolean = True)
        ' This call is required by the designer.
        InitializeComponent()

        _Ordem = Ordem

        ' Add any initialization after the InitializeComponent() call.
        Me._Controlador.Habilita_Botoes = Habilita_Botoes
    End Sub

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        Me.Grid_Foco.Focus()
    End Sub

    Private Sub Tela_Carregada() Handles Me.Loaded
        ' An order of zero, as left by the parameterless constructor, skips the lookup and leaves
        ' DataContext unset.
        If _Ordem <> 0 Then
            Carregar_Ordem(_Ordem)
        End If

        Me.Grid_Foco.Focus()
    End Sub

    Public Sub Carregar_Ordem(ByVal Ordem As Integer)
        Me._Ordem = Ordem
        Me._Controlador.Acha1(Function(F As Funcionarios) F.Ordem = Me._Ordem)
        ' DataContext is assigned after Acha1, so bindings first see the controller once the
        ' lookup has run.
        Me.DataContext = Me._Controlador
    End Sub

    Private Sub B_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Fechou_Tela(), False, Nothing)
    End Sub

    Private Sub Tela_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        e.Handled = True

        Select Case e.Key
            Case Key.Escape
                ' Escape does nothing while the back button is disabled, though the key still
                ' counts as handled.
                If Me.B_Voltar.IsEnabled = True Then Me.B_Voltar_Click(Nothing, Nothing)

            Case Else
                e.Handled = False
        End Select
    End Sub
End Class
