' Same close flow as the purchases screen. Back or Escape calls Ocultar_Tela with a lambda that
' raises Fechou_Tela, and the back button takes focus when loaded.
Imports S9_Funcoes.Modulo_Animacoes
Imports System.Windows.Input

Partial Public Class UC_Informacoes_Produto_Emprestado

    ''' <summary>
    ''' Fired from the Ocultar_Tela callback, not directly by the click.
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

        ' Only Escape is consumed here.
        e.Handled = True

        Select Case e.Key

            Case Is = Key.Escape

                Call B_Voltar_Click(sender, e)

            Case Else

                e.Handled = False

        End Select

    End Sub

    ''' <summary>
    ''' Its Handles clause binds it to this control's Loaded event, whatever its name says.
    ''' </summary>
    Private Sub UC_Informacoes_Produto_Compras_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        B_Voltar.Focus()

    End Sub


End Class
