' A closable sub-screen: the back button or Escape hides it through Ocultar_Tela. The lambda
' passed there raises Fechou_Tela, and focusing the back button on load lets Escape reach the
' KeyDown handler.
Imports S9_Funcoes.Modulo_Animacoes
Imports System.Windows.Input

Partial Public Class UC_Informacoes_Produto_Compras

    ''' <summary>
    ''' Raised only inside the callback given to Ocultar_Tela, so listeners hear of the close only
    ''' when that callback runs.
    ''' </summary>
    Public Event Fechou_Tela()

    Public Sub New()

        InitializeComponent()

    End Sub

    Private Sub B_Voltar_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Voltar.Click

        Call Ocultar_Tela(Me, 300, 0, True, Sub()
                                                RaiseEvent Fechou_Tela()
                                            End Sub, False, Nothing)

    End Sub

    Private Sub UC_Informacoes_Produto_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' Escape stays handled; any other key is released to keep routing.
        e.Handled = True

        Select Case e.Key

            Case Is = Key.Escape

                Call B_Voltar_Click(sender, e)

            Case Else

                e.Handled = False

        End Select

    End Sub

    Private Sub UC_Informacoes_Produto_Compras_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        B_Voltar.Focus()

    End Sub
End Class
