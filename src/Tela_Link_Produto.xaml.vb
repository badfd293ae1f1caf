' Shows a product record as a sub-screen, looked up by the order number given to the constructor.
' The constructor stores that number and the button flag on a Classe_Link_Produto controller. Once
' the screen is loaded, the record is fetched and the controller becomes the binding source. The
' back button, or Escape while it is enabled, hides the screen with a 300 ms animation and then
' raises Fechou_Tela.
Imports S9_Classes
Imports S9_Funcoes
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports JaltaRio_Funcoes
Imports S9_Classe_Dados

Public Class Tela_Link_Produto

#Region " Variáveis "

    Dim _Controlador As New Classe_Link_Produto
    Private _Ordem As Integer

#End Region

#Region " Eventos "

    Public Event Fechou_Tela()

#End Region

#Region " Construtoras "

    Public Sub New(Ordem As Integer, Optional Habilita_Botoes As Boolean = True)

        ' Chamada obrigatória pelo designer.
        InitializeComponent()
        Grid_Foco.Focus()

        ' O código a ser adicionado após a chamada InitializeComponent() será colocado aqui.

        _Ordem = Ordem
        _Controlador.Habilita_Botoes = Habilita_Botoes

    End Sub

#End Region

#Region " Subs "

    Private Sub Tela_Carregada() Handles Me.Loaded
        _Controlador.Acha1(_Ordem)
        Grid_Foco.Focus()
        ' Binding happens after Acha1, so the bindings read the record that was just loaded rather
        ' than the controller's initial state.
        Me.DataContext = _Controlador
    End Sub

    Private Sub B_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Fechou_Tela(), False, Nothing)
    End Sub

    Private Sub Tela_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        e.Handled = True

        Select Case e.Key

            Case Key.Escape

                If B_Voltar.IsEnabled Then B_Voltar_Click(Nothing, Nothing)

            Case Else

                ' Only Escape stays handled; any other key goes back to unhandled so it keeps
                ' routing to parent elements.
                e.Handled = False

        End Select

    End Sub

#End Region

End Class
